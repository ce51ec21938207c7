/*
 * TreeOp members are distinct powers of two that can be OR-ed into one mask, and each
 * SortOrderEnum _DESC member equals its ascending counterpart plus four.
 */
using System.Security.Principal;
using System.Security.Cryptography;


namespace Ixnetra.News.Server
{
	public enum TreeOp
	{
		children = 1,
		siblings = 2,
		parent = 4,
		self = 8,
		descendants = 16,
		ancestors = 32
	}

	public enum SortOrderEnum
	{
		NAME = 1,
		AUTHOR = 2,
		CREATE_DATE = 3,
		MODIFY_DATE = 4,
		NAME_DESC = 5,
		AUTHOR_DESC = 6,
		CREATE_DATE_DESC = 7,
		MODIFY_DATE_DESC = 8
	}
}

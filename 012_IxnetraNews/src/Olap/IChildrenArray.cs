/*
 * Objects expose their children as an untyped ArrayList.
 */
using System.Collections;

namespace Ixnetra.News.Olap
{
	public interface IChildrenArray
	{
		ArrayList ChildrenArray
		{
			get;
		}
	}
}

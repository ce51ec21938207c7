/*
 * Function categories whose values are distinct powers of two, one bit each.
 */
using System;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Entities;

namespace Ixnetra.News.Olap.Helper.Functions
{
	public enum FunctionCategory
	{

		General=1, 
		Logical=2, 
		LogicalTest=4,
		Math=8,
		Statistical=16,
        Members = 32
    }
}

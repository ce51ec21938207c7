/*
 * Serializable page orientation values, including an undefined one.
 */
using System;

namespace Ixnetra.News.PageLayout
{
	[Serializable]
	public enum PageOrientationEnum
	{
		Landscape,
		Portrait,
		Undefined
	}
}

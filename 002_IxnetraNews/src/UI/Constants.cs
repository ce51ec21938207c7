/*
 * Holds application-wide settings as static fields: the application name, pivot table header,
 * filter panel and paging sizes, default page margins, limits for user-defined chart data and the
 * application icon.
 */
namespace Ixnetra.News.UI
{
	using System;
	
	/// <summary>
	/// Constants contains... well the constants
	/// </summary>
	public class Constants
	{
		public Constants()	{ }
	
		public static string APP_NAME = "NEWS";
	
		public static int PIVOT_TABLE_CELL_HEADER_WIDTH = 50;
		public static int PIVOT_TABLE_FILTER_PANEL_HEIGHT = 56;
		public static float PIVOT_TABLE_FILTER_TOP_MARGIN = 5;
		public static float PIVOT_TABLE_FILTER_LEFT_MARGIN = 8;
		public static int PIVOT_TABLE_FILTER_MAX_ROWS = 3;
		public static float PIVOT_TABLE_FILTER_MAX_WIDTH = 274;
		public static float PIVOT_TABLE_FILTER_MIN_WIDTH = 170;
		public static int PIVOT_TABLE_CELL_HEADER_HEIGHT = 15;

		public static int PIVOT_TABLE_ROWS_PER_PAGE = 70;
		public static int PIVOT_TABLE_COLUMNS_PER_PAGE = 20;
		public static int PIVOT_TABLE_ROWS_PER_PAGE_HEADERS = 100;
		public static int PIVOT_TABLE_COLUMNS_PER_PAGE_HEADERS = 100;

		/// <summary>
		/// Both margins are converted from inches into page-layout units when the class is first
		/// initialized: 1.25 inch horizontally and 1 inch vertically.
		/// </summary>
		public static Ixnetra.News.PageLayout.UnitX DEFAULT_PAGE_MARGINX = Ixnetra.News.PageLayout.Converter.InchToUnitX(1.25f);
		public static Ixnetra.News.PageLayout.UnitY DEFAULT_PAGE_MARGINY = Ixnetra.News.PageLayout.Converter.InchToUnitY(1.00f);
		// Max size of chart data (user defined data)
		public const int CHART_MAX_ROWS = 100;
		public const int CHART_MAX_COLUMNS = 100;
		/// <summary>
		/// The icon is read from a resource embedded in the assembly that holds ResourceLoader,
		/// during static initialization of the class.
		/// </summary>
		public static System.Drawing.Icon NewsIcon = new System.Drawing.Icon(typeof(Ixnetra.News.Client.ResourceLoader),"Ixnetra.News.UI.Resources.News_16x16.ico");
	}
}

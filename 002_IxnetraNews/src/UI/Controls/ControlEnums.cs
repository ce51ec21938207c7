namespace Ixnetra.News.UI.Controls
{
	public enum Direction
	{
		LeftToRight,
		RightToLeft
	}

	public enum EncabezadoEnum
	{
		Completo,
		Parcial,
		Ordenado,
		OrdenadoParcial
	}

	public enum ExportFormatEnum
	{
		BMP,
		EMF,
		JPG,
		JPEG,
		GIF,
		PNG,
		TXT
	}

	public enum FillDirection
	{
		COLUMNS,
		ROWS
	}

	public delegate void IntArrayDelegate(int[] i);

	public delegate void ItemHandler(object sender, int ListIndex);

	public delegate void ItemHandlerEdit(object sender, int ListIndex, string NewText);

	/// <summary>
	/// Custom is zero, so a default Layout value is Custom; the others equal their count. None is
	/// Custom: a free-form report is not rearranged.
	/// </summary>
	public enum Layout
	{
		One		= 1,
		Two		= 2,
		Four	= 4,
		Custom	= 0,
		None	= Custom
	}

	public enum LineTypes
	{
		NewObject,
		CloseObject,
		NewValue,
		Empty
	}

	public enum MarginsEnum
	{
		Top,
		Bottom,
		Left,
		Right
	}

	public enum MouseActionCornerEnum
	{
		BottomLeft,
		BottomRight,
		TopLeft,
		TopRight,
		Undefined
	}

	public enum MouseActionTypeEnum
	{
		None,
		Create,
		Move,
		Resize,
		ResizeH,
		ResizeV,
		Clone
	}

#if TWIN // NavigationActionType is built from Navigation.cs (the fuller copy)
	public enum NavigationActionType
	{
		Dummy,
		DrillDown,
		DrillDownMultiple,
		DrillUp,
		DrillUpMultiple,
		DrillUpClean,
		DrillDownClean
	}
#endif

	/// <summary>
	/// Views switch on these values, so renaming or removing members changes which notifications
	/// they handle.
	/// </summary>
	public enum NotifyEnum
	{
		CONTROL_CREATE,
		CONTROL_CREATING,
		CONTROL_LOAD,
		CONTROL_MOVE,
		CONTROL_RESIZE,
		CONTROL_CHANGED,
		CONTROL_DELETED,
		CONTROL_ZORDER_CHANGED,
		PAGE_VIEW_CHANGED,
		PAGE_MOVE,
		PAGE_RESIZE,
		PAGE_APPEND,
		PAGE_NEW_PAGES,
		PAGE_CHANGED,
		PAGE_CREATE,
		PAGE_REMOVED,
		SELECTION_CHANGED,
		SELECTION_CHANGING,
		PIVOT_DIMENSION_LAYOUT_CHANGED,
		PIVOT_DIMENSION_FILTERVALUE_CHANGED
	}

	/// <summary>
	/// Values start at one, so a default PageViewLayout of zero matches neither member.
	/// </summary>
	public enum PageViewLayout
	{
		TabLayout	= 1,
		PrintLayout	= 2
	}

	internal enum RectangleOrientationEnum
	{
		PORTRAIT,
		LANDSCAPE_TOP,
		LANDSCAPE_BOTTOM
	}

	public enum ViewStyleEnum
	{
		None,
		PageLayout,
		WebLayout,
		ControlLayout,
		Null
	}
}

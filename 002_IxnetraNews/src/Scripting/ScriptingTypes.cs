using System;

namespace Ixnetra.News.Scripting
{
#if TWIN // the delegates are built from Console.cs, beside the events that use them
	public delegate void ClearedDelegate(object Console);

	public delegate void MessageDelegate(object Console, string Message);
#endif

	/// <summary>
	/// Members are numbered by position, so inserting one shifts the values of all that follow.
	/// </summary>
	public enum CommandsEnum
	{
		NewReport,
		SaveReport,
		SaveReportAs,
		OpenReport,
		DeleteReport,
		ExportReport,
		ImportReport,
		Print,
		PrintPreview,
		Traffic,
		Merge,
		Explore,
		Sort,
		Add,
		Top,
		Bottom,
		RemoveDimension,
		RemoveMember,
		DrillUp,
		DrillDown,
		DrillThrough,
		Back,
		Forward,
		Filter,
		Calculus,
		ActivateView,
		ShowTable,
		ShowChart,
		HideTable,
		HideChart,
		User,
		InsertMergeOlapCube,
		InsertExploreOlapCube
	}

	/// <summary>
	/// Members are numbered by position, so new entries belong at the end to keep existing values.
	/// </summary>
	public enum RestrictionsEnum
	{
		New,
		Save,
		SaveAs,
		Open,
		Delete,
		Export,
		Print,
		Merge,
		Explore,
		SelectDimensions,
		SelectMembers,
		SelectFilters,
		DrillDown,
		DrillUp,
		SelectDimensionsRows,
		SelectMembersRows,
		DrillDownRows,
		DrillUpRows,
		DrillThrough,
		SelectDimensionsColumns,
		SelectMembersColumns,
		DrillDownColumns,
		DrillUpColumns,
		Modify,
		CalculusPanel,
		ExplorePanel,
		PrintPanel,
		FormatPanel,
		Panels,
		Toolbar,
		Title
	}

	public enum StackEventEnum
	{
		BeginRepeat,
		EndRepeat,
		EndExecution
	}
}

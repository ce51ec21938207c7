/*
 * Feature flags numbered from 1, each member taking the next value. Other code tests them with
 * Features.Current.Contains, for example SupportNewLineChars.
 */
namespace Ixnetra.News.Entities
{
    public enum FeaturesEnum
    {

        /// <summary>
        /// Later members take consecutive values from here, so inserting or reordering a member
        /// renumbers every member after it.
        /// </summary>
        Scripting = 1,
        Bound,
        SortMembers,
        CreateCutPasteMembers,
        GroupUngroupMembers,
        RenameMembers,
        StartUpPatch,
        DimensionPickerIcons,
        DeleteMembers,
        ImprovedResizerInRebuild,
        HidingQueriesOnDifferentThread,
        PackFullCube,
        ExportImportReports,
        ExportToPdf,
        ShowTotals,
        UseComForCatalogs,
        SupportNewLineChars,
        DisableMergedCubes,
        DisableCalculated,
        UseOWCPivot,
        NEWS_SOURCE_EDITABLE,
        CalculatedMembers,
        RecordAndPlayback,
        ReportBackup,
        AutoCommit,
        AsyncPivot,
        Layout,
        Designer,
        FullCubePackedTransfer,
        PDFLayout,
        DimensionHierarchyEdition,
        DimensionHierarchyNewMembers,
        DimensionHierarchyDeleteMembers,
        AllowDimensionEditing,
        AllowDimensionIconsInSelection,
        Pivotable,
        SingleChart,
        /// <summary>
        /// This alias shares ShowTotals' value of 15, so the two names compare equal.
        /// </summary>
        ShowTotal = ShowTotals
    }

}

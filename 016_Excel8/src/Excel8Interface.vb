Option Strict Off
Option Explicit On

''' <summary>
''' The interfaces Excel8 implements for its cells and its extern sheet table, and the cell types
''' the workbook's calculation looks for.
''' </summary>
Namespace Global.Excel8Interface

    Public Interface ICell
        ReadOnly Property ResolvedValue() As Object
        Property Value() As Object
        Property Style() As Excel8.ExcelCellStyle
        Function setStyle(ByRef vData As Excel8.ExcelCellStyle) As Object
    End Interface

    Public Interface IExternSheet
        Sub SheetNameToIndex(ByVal sSheetName As String, ByRef iSheetIndex As Short)
        Function AddEntry(ByVal fromSheet As String, ByVal toSheet As String) As Short
    End Interface

    ''' <summary>
    ''' Values as ExcelCell.CellType returns them: 4 is a string starting with "=". No cell of this
    ''' library reports xtUDF.
    ''' </summary>
    Public Enum eCellType
        xtFormula = 4
        xtUDF = 6
    End Enum

End Namespace

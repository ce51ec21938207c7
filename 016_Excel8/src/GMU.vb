''' <summary>
''' Factory functions. Each call returns a new object, and nothing is cached or shared between
''' calls.
''' </summary>
Public Module GMU

#Region "GMU Only"

    ''' <summary>
    ''' Assigning to the function name sets the return value, and no further setup follows, so the
    ''' workbook starts in whatever state its parameterless constructor leaves.
    ''' </summary>
    Public Function CreateExcelWorkbook() As ExcelWorkbook
        CreateExcelWorkbook = New ExcelWorkbook()
    End Function

    Public Function CreateExcelPrintSetup() As ExcelPrintSetup
        CreateExcelPrintSetup = New ExcelPrintSetup()
    End Function

    ''' <summary>
    ''' Header and footer come from separate calls with no arguments, so neither factory needs the
    ''' other to be called first.
    ''' </summary>
    Public Function CreateExcelHeader() As ExcelHeader
        CreateExcelHeader = New ExcelHeader()
    End Function

    Public Function CreateExcelFooter() As ExcelFooter
        CreateExcelFooter = New ExcelFooter()
    End Function

    Public Function CreateExcelCellStyle() As ExcelCellStyle
        CreateExcelCellStyle = New ExcelCellStyle()
    End Function

    Public Function CreateExcelFont() As ExcelFont
        CreateExcelFont = New ExcelFont()
    End Function

    Public Function CreateExcelFormat() As ExcelFormat
        CreateExcelFormat = New ExcelFormat()
    End Function

#End Region

End Module

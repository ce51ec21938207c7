Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

''' <summary>
''' A Workbook object to allow scripts to work with the 
''' primary Spreadsheet in an Excel worksheet manner
''' </summary>
<ProgId("ExcelHelper_NET.ExcelHelper")> Public Class ExcelHelper

	''' <summary>
	''' Set through ExcelWorkSheets. Any conversion given a sheet argument looks the sheet up here.
	''' </summary>
	Private m_workSheets As Worksheets		'pointer to the workbook's worksheets collection


	'***************************************    Excel Helper    *****************************************

	Friend WriteOnly Property ExcelWorkSheets() As Worksheets
		Set(ByVal oValue As Worksheets)
			m_workSheets = oValue
		End Set
	End Property

	Private Sub Class_Terminate_Renamed()
		m_workSheets = Nothing
	End Sub
	''' <summary>
	''' Converts a Column number and a row number to a Range string
	''' </summary>
	''' <param name="columnNumber">the column number to convert</param>
	''' <param name="rowNumber">the row number to convert</param>
	''' <param name="sheet">optional: a sheet name</param>
	Public Function ConvertColRowToRef(ByVal columnNumber As Short, ByVal rowNumber As Short, Optional ByRef sheet As Object = Nothing) As String
		Dim strRange As String
		Dim strSheetName As String
		Dim objWorksheet As ExcelWorksheet

		'	check if sheet name is passed
		If Not IsNothing(sheet) Then
			'	if the sheet parameter is passed but is blank then set it to 1 (first sheet)
            If sheet & "" = "0" Then sheet = 1

            '	check if sheet parameter is a name or number
            objWorksheet = m_workSheets.item(sheet)

            If objWorksheet Is Nothing Then
                ' An unknown sheet raises &H8004029D with the sheet value in the message.
                Err.Raise(&H8004029D, "{Excel8}.{ExcelHelper}.{ConvertColRowToRef}", sheet & " is not a valid Sheet Name")
                Exit Function
            End If

            '	set sheet name
            If Not objWorksheet Is Nothing Then strSheetName = objWorksheet.SheetName & "!"
		End If

        '	detach from sheet object
        objWorksheet = Nothing

		' The row is written as given, with no offset. A sheet named Data gives "Data!" before the
		' column letters and row; without a sheet there is no prefix.
		strRange = strSheetName & ConvertColNumToString(columnNumber) & CStr(rowNumber)

		ConvertColRowToRef = strRange
	End Function
	''' <summary>
	''' Converts a Column number and a row number to an Area Range string
	''' </summary>
	''' <param name="ColumnFrom">the starting column number</param>
	''' <param name="RowFrom">the starting row number</param>
	''' <param name="ColumnTo">the ending column number</param>
	''' <param name="RowTo">the ending row number</param>
	''' <param name="SheetFrom">the sheet from</param>
	''' <param name="SheetTo">the sheet to</param>
	Public Function ConvertColRowToAreaRef(ByVal columnFrom As Short, ByVal rowFrom As Short, ByVal columnTo As Short, ByVal rowTo As Short, Optional ByRef sheetFrom As Object = Nothing, Optional ByRef sheetTo As Object = Nothing) As String
		Dim strFromSheet As String
		Dim strRange As String
		Dim objWorksheet As ExcelWorksheet

		If Not IsNothing(sheetFrom) Then
			'	if the sheet parameter is passed but is blank then set it to 1 (first sheet)
            If sheetFrom & "" = "0" Then sheetFrom = 1

            '	check if sheet parameter is a name or number
            objWorksheet = m_workSheets.item(sheetFrom)

            If objWorksheet Is Nothing Then
                Err.Raise(&H8004029D, "{Excel8}.{ExcelHelper}.{ConvertColRowToAreaRef}", sheetFrom & " is not a valid Sheet Name")
                Exit Function
            End If

            '	set sheet name
            strFromSheet = objWorksheet.SheetName
        End If

		If Not IsNothing(sheetTo) Then
			'	if the sheet parameter is passed but is blank then set it to 1 (first sheet)
            If sheetTo & "" = "0" Then sheetTo = 1

            '	check if sheet parameter is a name or number
            objWorksheet = m_workSheets.item(sheetTo)

            If objWorksheet Is Nothing Then
                Err.Raise(&H8004029D, "{Excel8}.{ExcelHelper}.{ConvertColRowToAreaRef}", sheetTo & " is not a valid Sheet Name")
                Exit Function
            End If

            '	set sheet name
            If Len(strFromSheet) > 0 Then
                ' With both sheets, Jan and Mar give "Jan:Mar", and "!" is added below.
                strFromSheet = strFromSheet & ":" & objWorksheet.SheetName
            Else
                strFromSheet = objWorksheet.SheetName
            End If
        End If
        If Len(strFromSheet) > 0 Then strFromSheet = strFromSheet & "!"

		'	detach from sheet object
		objWorksheet = Nothing

		' Both cell references share the one sheet prefix, joined by ":".
		strRange = strFromSheet & ConvertColNumToString(columnFrom) & CStr(rowFrom) & ":" & ConvertColNumToString(columnTo) & CStr(rowTo)
		ConvertColRowToAreaRef = strRange
	End Function

End Class

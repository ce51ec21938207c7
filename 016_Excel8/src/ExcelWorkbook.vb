Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports Excel8Interface
Imports Excel8Records
Imports OleStorage = Edanmo.OleStorage
Imports Microsoft.Win32

Public Class ExcelWorkbook
	Private m_fname As String
	Private m_password As String
	Private m_WorkbookSizeOnDisk As Integer
	Private m_openExcel As Boolean

	Private bFontsCreated As Boolean
	Private bActiveSheetSet As Boolean

	Private mColBoundSheets As Collection
	Private mColSheets As Worksheets
	Private mColDefaultFonts As Collection
	Private mColFonts As Collection
	Private mColFormats As Collection
	Private mColCellStyles As Collection

	' UPGRADE_NOTE: Object recBOF may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
	Private recBOF As BOF
	' UPGRADE_NOTE: Object recWindow1 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
	Private recWindow1 As Window1
	' UPGRADE_NOTE: Object recSupBook may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
	Private recSupBook As SupBook
	Private recSST As SST
	Private recExternSheet As ExternSheet
	Private recHelper As ExcelHelper


	<DllImport("ole32", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True, EntryPoint:="StgCreateDocfile")> Private Shared Sub StgCreateDocfile(<MarshalAs(UnmanagedType.LPWStr)> ByVal cad As String, ByVal mode As Integer, ByVal reserved As Integer, <MarshalAs(UnmanagedType.IUnknown)> ByRef p As System.IntPtr)

	End Sub

	Private Sub Class_Initialize_Renamed()

		mColFonts = New Collection


		mColDefaultFonts = New Collection
		mColFormats = New Collection


		mColCellStyles = New Collection
		mColSheets = New Worksheets
		mColBoundSheets = New Collection

		recSST = New SST
		recSupBook = New SupBook
		recExternSheet = New ExternSheet

		recHelper = New ExcelHelper

		recWindow1 = New Window1
		recWindow1.ActivewWorksheet = 1
		recHelper.ExcelWorkSheets = mColSheets
		recExternSheet.Workbook = Me

		' The default styles must be added before any CreateNewStyle call, so that custom
		' style indexes start after them.
		CreateDefaultsCellStyles()

		g_sDefautlFontName = "Arial"
		g_iDefaultFontSize = 10

	End Sub

	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Private Sub Class_Terminate_Renamed()
		mColFonts = Nothing
		mColDefaultFonts = Nothing
		mColFormats = Nothing

		mColCellStyles = Nothing
		mColSheets = Nothing
		mColBoundSheets = Nothing

		recSST = Nothing
		recSupBook = Nothing
		recExternSheet = Nothing
		recHelper = Nothing
		recWindow1 = Nothing
	End Sub


	Friend Function Calculate() As Boolean
		'purpose:   calculate all cells with formulas
		'inputs:    none
		'output:    True/False indicates whether all calculations were resolved
		'errors:    raises

		On Error GoTo PROC_ERR

		Dim iPassCalcCount As Short
		Dim iLastPassCalcCount As Short

		Dim colCellsToCalc As New Collection
		Dim colCellsRefs As New Collection

		Dim xCell As ExcelCell
		Dim iRow As Short
		Dim iColumn As Short
		Dim rowCurrent As ExcelRow
		Dim xSheet As ExcelWorksheet
		Dim eRow() As ExcelRow
		Dim iFirstCol As Short
		Dim iLastCol As Short
		Dim bAllCellsCalculated As Boolean

		'put all cells to be calculated in a collection
		For Each xSheet In mColSheets

			If xSheet.TotalRows > 0 Then

				eRow = xSheet.Rows

				For iRow = 0 To xSheet.LastUsedRow

					rowCurrent = eRow(iRow)

					If Not rowCurrent Is Nothing Then
						iFirstCol = rowCurrent.FirstUsedCol
						iLastCol = rowCurrent.LastUsedCol

						For iColumn = iFirstCol To iLastCol
							xCell = rowCurrent(iColumn)

							If Not xCell Is Nothing Then
								'if it's a formula write it to the collection
								If xCell.CellType = eCellType.xtFormula Then
									' Keys are the zero-based sheet number padded to three
									' digits plus the cell reference, such as "000!A1". A
									' duplicate key makes Collection.Add raise an error.
									colCellsToCalc.Add(xCell, VB6.Format(xSheet.sheetNumber, "000") & "!" & xCell.CellReference)
									colCellsRefs.Add(xCell, VB6.Format(xSheet.sheetNumber, "000") & "!" & xCell.CellReference)
								ElseIf xCell.CellType = eCellType.xtUDF Then
									' UDF cells go only into the lookup collection. Formulas
									' can refer to them, but they are never calculated here.
									colCellsRefs.Add(xCell, VB6.Format(xSheet.sheetNumber, "000") & "!" & xCell.CellReference)
								End If
							End If
						Next iColumn
					End If
				Next
			End If
		Next


		'try to resolve all cell formulas as many time as necessary
		Do
			' The loop stops when a pass leaves as many formulas unresolved as the pass
			' before. Resolved cells are skipped, so the count can only fall, and an equal
			' count means no progress. For example, 5, 2, 2 stops and returns False. With no
			' formulas, the first pass gives 0 and the result is True.
			iLastPassCalcCount = iPassCalcCount
			iPassCalcCount = 0

			For Each xCell In colCellsToCalc

				If xCell.CalculationResolved = False Then
					xCell.Calculate(colCellsRefs)
					If xCell.CalculationResolved = False Then
						iPassCalcCount = iPassCalcCount + 1
					End If
				End If
			Next
		Loop Until iLastPassCalcCount = iPassCalcCount

		'if any formulas could not be resolved, return new error number
		bAllCellsCalculated = iPassCalcCount = 0

PROC_EXIT:
		xSheet = Nothing
		rowCurrent = Nothing
		xCell = Nothing
		colCellsToCalc = Nothing
		colCellsRefs = Nothing

		Return bAllCellsCalculated

PROC_ERR:
		' The error is re-raised with this method as its source, so the Resume lines below are
		' never reached.
		Err.Raise(Number:=Err.Number, Source:="{Excel8}.{ExcelWorkbook}.{Calculate}", Description:=Err.Description)

		Resume PROC_EXIT
		Resume
		Return bAllCellsCalculated
	End Function

	Friend Function SheetIndexFromName(ByVal sSheetName As String) As Short
		Dim bFoundIt As Boolean
		Dim xBoundSheet As Boundsheet
		Dim iIndex As Short
		Dim iReturnIndex As Short

		If mColBoundSheets.Count = 0 Then

		Else
			iIndex = 0

			For Each xBoundSheet In mColBoundSheets

				' Names are compared without regard to case. The result is the zero-based
				' position, or -1 if no sheet has that name.
				If UCase(xBoundSheet.SheetName) = UCase(sSheetName) Then
					bFoundIt = True
					Exit For
				Else
					iIndex = iIndex + 1
				End If
			Next
			If bFoundIt Then
				iReturnIndex = iIndex
			Else
				iReturnIndex = -1
			End If
		End If
		Return iReturnIndex
	End Function

	Friend Function CreateNewStyle(ByRef cs As ExcelCellStyle) As Integer
		'purpose:   adds a new cell style to the collection of styles
		'inputs:    cell style class
		'output:    index of new style
		'errors:    none
		'notes;     called by ExcelCell4.SetStyleProperties

		mColCellStyles.Add(cs)
		' The index is zero-based. After the 21 default styles, the first new style returns
		' 21.
		CreateNewStyle = mColCellStyles.Count - 1
	End Function

	Friend Function CreateNewFont(ByRef fnt As ExcelFont) As Integer
		'purpose:   adds a new font to the collection of fonts
		'inputs:    ExcelFont class
		'output:    index of new font
		'errors:    none
		'notes:     called by ExcelCellStyle.FontObject
		'           font indexes start at 0 and there is no font with an index of 4

		If fnt.Name = "" Then Exit Function

		mColFonts.Add(fnt)
		' The four default fonts fill indexes 0 to 3 and index 4 is skipped, so the first
		' custom font returns 5 and the second returns 6.
		CreateNewFont = mColFonts.Count + 4
	End Function

	Friend Function CreateNewFormat(ByRef fmt As ExcelFormat) As Integer
		'purpose:   adds a format to the collection
		'inputs:    ExcelFormat class
		'output:    index of new formt
		'errors:    raises
		'notes:     called by ExcelCellStyle.Format

		If fmt.FormatString = "" Then Exit Function

		mColFormats.Add(fmt)
		'the first un-built-in format is 164
		fmt.Index = mColFormats.Count + 163
		CreateNewFormat = fmt.Index
	End Function

	Friend ReadOnly Property Styles() As Collection
		'purpose:   returns all styles
		'inputs:
		'output:    collection of styles
		'errors:

		Get
			Styles = mColCellStyles
		End Get
	End Property

	Friend ReadOnly Property Fonts() As Collection
		'purpose:   returns all fonts
		'inputs:    none
		'output:    Collection of fonts
		'errors:    none

		Get
			Fonts = mColFonts
		End Get
	End Property

	Friend ReadOnly Property DefaultFonts() As Collection
		'purpose:   returns all fonts
		'inputs:    none
		'output:    Collection of fonts
		'errors:    none

		Get
			DefaultFonts = mColDefaultFonts
		End Get
	End Property

	Friend ReadOnly Property SharedStringTable() As SST
		'purpose:   returns SST record
		'inputs:    none
		'output:    SST record
		'errors:    none

		Get
			SharedStringTable = recSST
		End Get
	End Property

	Friend ReadOnly Property Formats() As Collection
		'purpose:   returns all formats
		'inputs:    none
		'output:    Collection if formats
		'errors:    none

		Get
			Formats = mColFormats
		End Get
	End Property

	Friend ReadOnly Property ExternSheet() As IExternSheet
		'purpose:   passes the extern sheet record
		'inputs:    none
		'output:    extern sheet record
		'errors:    none

		Get
			ExternSheet = recExternSheet
		End Get
	End Property

	Friend ReadOnly Property WorkbookSizeOnDisk() As Integer
		'purpose:   do we really need this now ?
		'inputs:
		'output:    integer
		'errors:

		Get
			WorkbookSizeOnDisk = m_WorkbookSizeOnDisk
		End Get
	End Property

	Friend ReadOnly Property SheetNames() As String()
		'purpose:   returns an array of sheetname
		'inputs:    none
		'output:    string array
		'errors:    none

		Get
			Dim eBuff() As String
			Dim xSheet As ExcelWorksheet
			Dim iIndex As Short

			' When there are no sheets the property returns Nothing, not an empty array.
			If mColSheets.Count = 0 Then

			Else
				ReDim eBuff(mColSheets.Count - 1)

				For Each xSheet In mColSheets
					eBuff(iIndex) = xSheet.SheetName
					iIndex = iIndex + 1
				Next
				SheetNames = eBuff
			End If
		End Get
	End Property

	Default Public ReadOnly Property GetSheet(ByVal sheet As Object) As ExcelWorksheet
		Get
			'purpose:   return an ExcelWorksheet reference based on it's number or name
			'inputs:    sheet can be either a number or a name
			'ouputs:    ExcelWorksheet class
			'errors:

			If sheet & "" = "0" Then sheet = 1
			' 0 or "0" is treated as 1, so both select the first sheet of the 1-based
			' collection.
			GetSheet = mColSheets(sheet)
		End Get
	End Property

	Public ReadOnly Property helper() As ExcelHelper
		Get
			'purpose:   returns wrapped up Excel stuff
			'inputs:    none
			'output:    ExcelHelper class
			'errors:    none

			helper = recHelper
		End Get
	End Property

	''' <summary>
	''' These styles fill the first 21 style slots. Entry 16 is the only one of cell type; the
	''' others are style records.
	''' </summary>
	Private Sub CreateDefaultsCellStyles()
		'purpose:   adds the standard 21 styles
		'inputs:
		'output:
		'errors:
		Dim i As Integer
		Dim csCurrentStyle As ExcelCellStyle

		For i = 1 To 21

			csCurrentStyle = New ExcelCellStyle
			csCurrentStyle.VerticalAlignment = Enums.enum_V_Alignment.xfvaBottom
			csCurrentStyle.PatternForeColour = Enums.enumColours.cSystemBorder
			csCurrentStyle.PatternBackColour = Enums.enumColours.cSystemBackground
			csCurrentStyle.CellIsLocked = True

			Select Case i
				Case 1
					csCurrentStyle.StyleType = Enums.enumType.xftStyle
				Case 2, 3
					csCurrentStyle.StyleType = Enums.enumType.xftStyle
					csCurrentStyle.FontIndex = 1 'unknown
					'indentlevel ?
					csCurrentStyle.UseParentStyleOptions = &HF4
				Case 4, 5
					csCurrentStyle.StyleType = Enums.enumType.xftStyle
					csCurrentStyle.FontIndex = 2
					csCurrentStyle.UseParentStyleOptions = &HF4
				Case 6, 7, 8, 9, 10, 11, 12, 13, 14, 15
					csCurrentStyle.StyleType = Enums.enumType.xftStyle
					csCurrentStyle.UseParentStyleOptions = &HF4
				Case 16
					csCurrentStyle.StyleType = Enums.enumType.xftCell
				Case 17, 18, 19, 20, 21
					csCurrentStyle.StyleType = Enums.enumType.xftStyle
					csCurrentStyle.FontIndex = 1
					csCurrentStyle.UseParentStyleOptions = &HF8
					If i = 17 Then
						csCurrentStyle.FormatIndex = 43
					ElseIf i = 18 Then
						csCurrentStyle.FormatIndex = 41
					ElseIf i = 19 Then
						csCurrentStyle.FormatIndex = 44
					ElseIf i = 20 Then
						csCurrentStyle.FormatIndex = 42
					ElseIf i = 21 Then
						csCurrentStyle.FormatIndex = 9
					End If
			End Select

			mColCellStyles.Add(csCurrentStyle)

		Next

	End Sub

	Public WriteOnly Property OpenExcelInstance() As Boolean
		Set(ByVal Value As Boolean)
			'purpose:   if true, open the workbook as nice as soon as it has been created - requires Excel or Excel Viewer.
			'notes;     default false
			'inputs:
			'output:    boolean
			'errors:
			m_openExcel = Value
		End Set
	End Property

	Public WriteOnly Property password() As String
		Set(ByVal Value As String)
			'purpose:   provides passsword for opening a pwd protected workbook
			'inputs:    workbook password
			'output:
			'errors:

			m_password = Value

		End Set
	End Property

	Private Function OpenExcel() As Boolean
		'purpose:   attempts to locate Excel within HKCR and run it.
		'inputs:    none
		'output:    boolean
		'errors:    none

		Dim regKeyBase As Microsoft.Win32.RegistryKey
		Dim regKeyValue As Object
		Dim regKey As Microsoft.Win32.RegistryKey
		Dim regKeyPath As Microsoft.Win32.RegistryKey

		regKey = Registry.ClassesRoot
		' The lookup runs from the Excel.Application\CurVer default value, which is a
		' versioned ProgID, to that ProgID's CLSID, and then to the LocalServer command under
		' CLSID.
		regKeyBase = regKey.OpenSubKey("Excel.Application\CurVer")
		' Without the CurVer key, False is returned and nothing is started.
		If regKeyBase Is Nothing Then Return False

		regKeyValue = regKeyBase.GetValue("")

		If Not IsNothing(regKeyValue) Then

			Dim regKeyCLSID As Microsoft.Win32.RegistryKey
			regKeyCLSID = regKey.OpenSubKey((regKeyValue & "\CLSID"))
			regKeyValue = regKeyCLSID.GetValue("")

			If Not IsNothing(regKeyValue) Then

				regKeyPath = regKey.OpenSubKey("CLSID\" & (regKeyValue + "\LocalServer"))

				regKeyValue = regKeyPath.GetValue("")

				If Not IsNothing(regKeyValue) Then
					' The file name is quoted so that paths containing spaces reach the
					' program as one argument.
					Shell(regKeyValue & " """ & m_fname & """", AppWinStyle.MaximizedFocus)
					OpenExcel = True
				End If

				regKeyPath.Close()
			End If
			regKeyCLSID.Close()
		End If

		regKeyBase.Close()

	End Function

	Private Sub WriteDefaultStyles(ByRef bw As System.IO.BinaryWriter)
		'purpose:   write default styles
		'inputs:
		'output:
		'errors:    raises
		Dim s As String

		s &= "93020400108003FF"
		s &= "93020400118006FF"
		s &= "93020400128004FF"
		s &= "93020400138007FF"
		s &= "93020400008000FF"
		s &= "93020400148005FF"

		bw.Write(WriteBytes(s))

	End Sub

	Private Sub WriteDefaultFormats(ByVal bw As System.IO.BinaryWriter)
		Dim eBuff() As Byte
		Dim s As String

		'write built-in formats
		Try

			'exclude strings e.g. 0"-"
			s = "1E041800050013000022A322232C2323303B5C2D22A322232C232330"
			s &= "1E041D00060018000022A322232C2323303B5B5265645D5C2D22A322232C232330"
			s &= "1E041E00070019000022A322232C2323302E30303B5C2D22A322232C2323302E3030"
			s &= "1E04230008001E000022A322232C2323302E30303B5B5265645D5C2D22A322232C2323302E3030"
			s &= "1E0435002A003000005F2D22A3222A20232C2323305F2D3B5C2D22A3222A20232C2323305F2D3B5F2D22A3222A20222D225F2D3B5F2D405F2D"
			s &= "1E042C0029002700005F2D2A20232C2323305F2D3B5C2D2A20232C2323305F2D3B5F2D2A20222D225F2D3B5F2D405F2D"
			s &= "1E043D002C003800005F2D22A3222A20232C2323302E30305F2D3B5C2D22A3222A20232C2323302E30305F2D3B5F2D22A3222A20222D223F3F5F2D3B5F2D405F2D"

			'exclude scientific - could write the whole thing as an ExcelCell and Format accordingly

			'exclude fraction - this format doesn't work - could write the whole thing as an ExcelCell and Format accordingly

			'exclude 26 eg. 00:00:00 AM - ditto
			'exclude 29 eg. 12-Dec-1997 - ditto
			'exclude 30 eg. 12-Dec-1997 12:59 AM - ditto

			'includes all contiguous numeric formats
			'different from Excel which has: #,##0;[Red]#,##0;#,##0.00;[Red]#,##0.00;0.00E+00;0.00%;0%;0;mm/dd/yy
			s = s & s & "1E0434002B002F00005F2D2A20232C2323302E30305F2D3B5C2D2A20232C2323302E30305F2D3B5F2D2A20222D223F3F5F2D3B5F2D405F2D"
			eBuff = WriteBytes(s)
			bw.Write(eBuff)

		Catch e As Exception
			Throw e
		End Try

	End Sub

	Public Function CreateSheet(Optional ByVal sSheetName As String = "", Optional ByRef bVisible As Boolean = True) As ExcelWorksheet
		'purpose:   factory function to add a worksheet
		'inputs:    optional name and visibility
		'output:    ExcelWorksheet class
		'errors:    none
		'notes      none
		'returns

		Dim xSheet As New ExcelWorksheet
		Dim rbs As Boundsheet

		'give default name if not provided
		xSheet.Workbook = Me
		' The default name is based on the count, so the third sheet is called "Sheet3".
		If sSheetName = "" Then sSheetName = "Sheet" & mColSheets.Count + 1

		xSheet.SheetName = sSheetName
		' sheetNumber is zero-based because it is assigned before the sheet is added.
		xSheet.sheetNumber = mColSheets.Count
		'return to caller
		mColSheets.Add(xSheet)

		'create record
		rbs = New Boundsheet
		rbs.SheetName = sSheetName
		rbs.Visible = bVisible
		'save reference
		mColBoundSheets.Add(rbs)

		CreateSheet = xSheet

	End Function

	Public Sub SetActiveSheet(ByVal sheet As Object)
		'purpose:   utility function that can be called after all the sheets have been created
		'inputs:    sheet can be either a number or a name
		'output:
		'errors:

		Dim xSheet As ExcelWorksheet
		Dim iIndex As Short

		' Only the first call takes effect.
		If bActiveSheetSet Then Exit Sub

		bActiveSheetSet = True

		If IsNumeric(sheet) Then
			xSheet = mColSheets(sheet)
			If xSheet Is Nothing Then
				Err.Raise(vbObjectError + 669, "{Excel8}.{ExcelWorkbook}.{SetActiveSheet}", sheet & " is not a valid Sheet Number")
				Exit Sub
			Else
				' Sheet numbers are 1-based, while the stored value is zero-based, so sheet 2
				' becomes 1.
				recWindow1.ActivewWorksheet = sheet - 1
				xSheet.Selected = True
			End If
		Else
			For i As Integer = 1 To mColSheets.Count

				xSheet = mColSheets(i)
				' Names are matched here with case-sensitive string comparison.
				If xSheet.SheetName = sheet Then
					recWindow1.ActivewWorksheet = iIndex
					xSheet.Selected = True
					Exit Sub
				Else
					iIndex += 1
				End If
			Next
			Err.Raise(vbObjectError + 669, "{Excel8}.{ExcelWorkbook}.{SetActiveSheet}", sheet & " is not a valid Sheet Name")
		End If
	End Sub

	Public Sub SetDefaultFont(ByVal Name As String, ByVal Size As Integer)
		'purpose:   provides a default font used through workbook - must be called before any worksheets are created
		'inputs:
		'output:
		'errors:
		'notes:     default font name and size set in general

		Dim i As Short
		Dim fnt As ExcelFont

		' Only the first call takes effect. It adds four identical fonts that take indexes 0
		' to 3, which CreateNewFont counts on.
		If bFontsCreated Then Exit Sub

		bFontsCreated = True

		For i = 1 To 4

			fnt = New ExcelFont
			With fnt
				.Name = Name
				.Size = CType(Size, Short)
				.Colour = Enums.enumColours.cSystemText
			End With
			mColDefaultFonts.Add(fnt)

		Next


		' These globals hold whichever default font was set last, replacing the Arial 10 set
		' at initialisation.
		g_sDefautlFontName = Name
		g_iDefaultFontSize = CType(Size, Short)
		g_iDefaultFontColour = 32767

	End Sub

	Public Sub Save(ByVal fname As String)
		'purpose:   builds the new workbook in several stages and then save to disk
		'inputs:    full workbook path
		'outputs:   none
		'errors:    returns +ve xls8 or handled ole error

		On Error GoTo PROC_ERR

		m_fname = fname
		If mColSheets.Count > 0 Then
			' SetActiveSheet applies only once. A caller who wants a different active sheet
			' must call it before Save, or this call fixes it on sheet 1.
			SetActiveSheet(1)
		End If

		Dim md As System.IO.MemoryStream
		' UPGRADE_NOTE: Object cfs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		Dim cfs As OleStorage.Storage
		' UPGRADE_NOTE: Object os may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		Dim os As System.IO.FileStream

		Dim bNewbuff() As Byte
		Dim bw As System.IO.BinaryWriter
		Dim rbs As Boundsheet
		Dim xfmtCurrentFormat As ExcelFormat
		Dim xcs As ExcelCellStyle
		Dim fnt As ExcelFont
		' UPGRADE_NOTE: Object rbsCurrent may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		Dim rbsCurrent As OleStorage.Stream
		Dim iCurrentBoundSheet As Integer
		Dim iCurrentBoundSheetPos As Integer
		Dim currentWorksheet As ExcelWorksheet
		Dim sByteString As String
		Dim iOffset As Integer
		Dim iIndex As Integer

		' Sheet buffers are built before the globals stream so that each sheet's size is
		' available when the offsets are patched.
		For iCurrentBoundSheet = 1 To mColSheets.Count

			currentWorksheet = mColSheets(iCurrentBoundSheet)

			If Len(m_password) > 0 Then
				' set password for worksheet
				currentWorksheet.password = m_password
			End If

			'calls to CreateBuffer cause Absolute offsets to be calculated for columns and rows
			currentWorksheet.CreateSheetBuffer()


		Next

		md = New System.IO.MemoryStream
		bw = New System.IO.BinaryWriter(md)

		' The global records begin with a workbook-globals BOF and end with the EOF written
		' below. Font, format and style records come before the boundsheet records.
		recBOF = New BOF
		recBOF.DataType = BOF.eBOFTypes.bofWorkbook
		bNewbuff = recBOF.Serialize
		If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)

		With recWindow1
			.Width = 15360
			.Height = 11520
			.VerticalScrollBar = True
			.HorizontalScrollBar = True
			.DisplayTabsAtBottom = True
			.SelectedWorksheets = 1
			.TabWidth = 600
		End With

		bNewbuff = recWindow1.Serialize
		If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)

		' This only takes effect if the caller has not already called SetDefaultFont, because
		' only the first call is applied.
		Me.SetDefaultFont("Tahoma", 10)
		For Each fnt In mColDefaultFonts
			bNewbuff = fnt.WriteRecord
			If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)
		Next

		'custom fonts
		For Each fnt In mColFonts
			bNewbuff = fnt.WriteRecord
			If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)
		Next

		WriteDefaultFormats(bw)
		For Each xfmtCurrentFormat In mColFormats
			bNewbuff = xfmtCurrentFormat.WriteRecord
			If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)
		Next

		For Each xcs In mColCellStyles
			bNewbuff = xcs.WriteRecord
			If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)
		Next

		WriteDefaultStyles(bw)

		'Loop through the BoundSheets and write the boundsheet record
		'once for each sheet in the workbook. At this point the offset
		'is not calculated and there's no buffer for each sheet.
		For iCurrentBoundSheet = 1 To mColBoundSheets.Count
			rbs = mColBoundSheets.Item(iCurrentBoundSheet)
			' Remember where this sheet's record starts. Its sheet offset is not known until
			' the whole globals stream is written, so the record is rewritten at this position
			' later.
			rbs.StreamOffset = bw.BaseStream.Position
			bNewbuff = rbs.WriteRecord
			If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)
		Next

		recSupBook.TotalSheets = mColBoundSheets.Count
		bNewbuff = recSupBook.Serialize
		If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)

		bNewbuff = recExternSheet.WriteRecord()
		If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)

		bNewbuff = recSST.WriteRecord
		If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)

		'write EOF

		sByteString = "0A000000"
		bw.Write(WriteBytes(sByteString))

		' The first worksheet starts right after the globals EOF record.
		iOffset = bw.BaseStream.Position
		iCurrentBoundSheetPos = iOffset

		iIndex = 1
		' Loop through the bound sheet positions written above.
		' Each time we find a boundsheet position come back and write
		' the actual offset for that sheet.
		For Each rbs In mColBoundSheets

			' The record is rewritten over the one written earlier. The second write must be
			' the same length as the first, or it would overwrite the record that follows.
			bw.BaseStream.Position = rbs.StreamOffset
			rbs.SheetOffset = iOffset
			bNewbuff = rbs.WriteRecord()
			If Not bNewbuff Is Nothing Then bw.Write(bNewbuff)

			' Sheet offsets add up in collection order. For example, if the globals end at
			' 2000 and sheet 1 has a SizeOnDisk of 500, sheet 2 starts at 2500. SizeOnDisk
			' must equal the length of the DiskBuffer written below.
			iOffset += mColSheets(iIndex).SizeOnDisk
			iIndex += 1

		Next

		' Now write the worksheet data: move the stream pointer
		'   back to the offset that is now known for the first worksheet.
		bw.BaseStream.Position = iCurrentBoundSheetPos

		' Sheets are written in the same order as the boundsheet offsets above. CreateSheet
		' adds to both collections together, so index i refers to the same sheet in each.
		For iCurrentBoundSheet = 1 To mColSheets.Count
			currentWorksheet = mColSheets(iCurrentBoundSheet)
			' The sheet is told its real stream position before its buffer is written, so its
			' internal absolute offsets match where it lands.
			currentWorksheet.UpdateAbsoluteOffsets(CInt(bw.BaseStream.Position))
			bw.Write(currentWorksheet.DiskBuffer)
		Next

		' Any existing file is deleted before the compound file is created at the same path.
		If Len(Dir(fname)) > 0 Then Kill(fname)

		'create stream and write in-memory stream to ole server
		cfs = New OleStorage.Storage(m_fname)
		' The binary workbook data goes into a stream named "Workbook" inside the compound
		' file.
		rbsCurrent = cfs.CreateStream("Workbook", OleStorage.Storage.Modes.ReadWrite Or OleStorage.Storage.Modes.ShareExclusive Or OleStorage.Storage.Modes.Create)

		rbsCurrent.Write(md.ToArray, 0, md.Length)

		Dim mVBMem As System.IO.MemoryStream
		mVBMem = New System.IO.MemoryStream


		'write the memory stream to a disk copy
		os = New System.IO.FileStream(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "xlsnet.buf"), System.IO.FileMode.Create)
		os.Write(md.ToArray, 0, md.Length)
		os.Close()

		cfs.Close()
		If m_openExcel Then
			If OpenExcel() = False Then
				Err.Raise(-23123, "{Excel8}.{Workbook}.{OpenExcel}", "Could not locate a copy of Microsoft Excel or Excel Viewer on your system.")
			End If
		End If

PROC_EXIT:
		bw = Nothing
		currentWorksheet = Nothing

		Exit Sub

PROC_ERR:

		' VB error 70 is "Permission denied". Here it is reported as a failure to create the
		' file.
		If Err.Number = 70 Then
			Err.Raise(-65876, "{Excel8}.{Workbook}.{WriteWorkbook}", "Could not Create File")
			Resume PROC_EXIT
		End If

		Err.Raise(Err.Number, "{Excel8}.{Workbook}.{WriteWorkbook}", Err.Description)

		Resume PROC_EXIT
		Resume


	End Sub
End Class

' Builds one worksheet in memory and serializes it into a byte buffer of binary sheet records.
' Callers fill the sheet through AddCell, GetCell, AddTable, the summary-row helpers, MergeCells,
' AddBorder and SetColumnStyle; these grow a sparse zero-based row array and keep first and last
' used row and column bounds. CreateSheetBuffer then writes the records in a fixed order: it
' groups rows into blocks of 32 with CalculateRowBlocks and emits them with WriteRowBlocks, and it
' resolves style indexes through the workbook's shared font, format and style lists. Once the
' sheet's place in the workbook stream is known, UpdateAbsoluteOffsets rewrites the index record
' in place with absolute positions.
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports MemoryManagement

Public Class ExcelWorksheet

    ''' <summary>
    ''' Owning workbook; its font, format, style and shared string lists are used when resolving
    ''' indexes, so it must be set before any cells are written.
    ''' </summary>
    Private _Workbook As Excel8.ExcelWorkbook
    ''' <summary>
    ''' Backing stream for the writer bw; CreateSheetBuffer and UpdateAbsoluteOffsets copy its whole
    ''' contents into m_diskbuffer.
    ''' </summary>
    Private ms As System.IO.MemoryStream
    Private m_diskbuffer As Byte()
    Private m_diskBufferSize As Integer

    ''' <summary>
    ''' Rows grouped for output as (slot 0..31, block index); CalculateRowBlocks fills it, and slots
    ''' for rows that were never created stay Nothing.
    ''' </summary>
    Private marrRowBlocks(,) As ExcelRow
    ''' <summary>
    ''' Sparse row storage indexed by zero-based row number; GetRow grows it on demand, so unused
    ''' entries are Nothing.
    ''' </summary>
    Private marrRows() As ExcelRow

    ''' <summary>
    ''' Number of distinct rows GetRow has created, which is not the span between the first and last
    ''' used row.
    ''' </summary>
    Private mTotalRows As Integer
    ''' <summary>
    ''' Block count from the last CalculateRowBlocks call; WriteRowBlocks writes nothing while it is
    ''' 0.
    ''' </summary>
    Private mTotalRowBlocks As Short
    ''' <summary>
    ''' The four bounds below are zero-based and hold -1 until the first row or cell is added; they
    ''' only ever widen.
    ''' </summary>
    Private mFirstUsedRow As Integer
    Private mFirstUsedCol As Short
    Private mLastUsedRow As Integer
    Private mLastUsedCol As Short
    ''' <summary>
    ''' Zoom as a percentage; 100 means no SCL record is written.
    ''' </summary>
    Private mScalefactor As Short

    Private recPrintSetup As ExcelPrintSetup
    Private recHeader As ExcelHeader
    Private recFooter As ExcelFooter
    Private recDimensions As Excel8Records.Dimensions
    Private recWindow2 As Excel8Records.Window2
    Private recCalcmode As Excel8Records.Calcmode
    ''' <summary>
    ''' Only created by CreateSheetBuffer when rows exist; UpdateAbsoluteOffsets does nothing while
    ''' it is Nothing.
    ''' </summary>
    Private recIndex As Index
    ''' <summary>
    ''' Its StreamOffset is relative to the start of this sheet's buffer until UpdateAbsoluteOffsets
    ''' adds the sheet's base position.
    ''' </summary>
    Private recDefCol As DefColWidth
    ''' <summary>
    ''' One entry per row block, written in block order by WriteRowBlocks; UpdateAbsoluteOffsets
    ''' indexes it in parallel with the index record's offset list.
    ''' </summary>
    Private recDBCells() As DBCell
    Private recMergedCells As MergedCell
    ''' <summary>
    ''' Column definitions in the order SetColumnStyle added them; GetColumnStyleIndex returns the
    ''' first entry whose range matches.
    ''' </summary>
    Private recColumns() As ColInfo
    Private recPassword As SheetProtection

    Private mSheetNumber As Short
    Private mSheetName As String
    ''' <summary>
    ''' Window option bits that the visibility setters toggle; they are copied into recWindow2 only
    ''' when CreateSheetBuffer runs.
    ''' </summary>
    Private rec2WindowOptions As Enums.enumWindow2Options
    Private mGridlineColour As Enums.enumColours

    ''' <summary>
    ''' A non-empty value makes CreateSheetBuffer emit a sheet protection record.
    ''' </summary>
    Private m_password As String
    '-----------------------------


    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Sets the -1 "nothing used yet" sentinels, starts the row array with 50 slots, creates the
    ''' record objects and opens the writer over the memory stream. It then ORs the gridline, header
    ''' and visible bits into the starting option value of 22.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ReDim marrRows(49)
        mFirstUsedRow = -1
        mFirstUsedCol = -1

        mLastUsedRow = -1
        mLastUsedCol = -1
        mScalefactor = 100

        recWindow2 = New Excel8Records.Window2
        recDimensions = New Excel8Records.Dimensions
        recCalcmode = New Excel8Records.Calcmode

        recMergedCells = New MergedCell
        recPrintSetup = New ExcelPrintSetup
        recHeader = New ExcelHeader

        recFooter = New ExcelFooter
        recPassword = New SheetProtection
        ms = New System.IO.MemoryStream
        ' bw is the field declared at the end of the class; every record of the sheet is written
        ' through it.
        bw = New System.IO.BinaryWriter(ms)

        GridLines = True
        SheetHeaders = True
        Visible = True

        mGridlineColour = Enums.enumColours.cSystemBorder
        rec2WindowOptions = 22
        ' Gridline colour goes straight into recWindow2, while the option flags are copied again
        ' at serialization time, after any later setter calls.
        recWindow2.OptionFlags = rec2WindowOptions

        recWindow2.GridLineColour = mGridlineColour
    End Sub

    Private Sub Class_Terminate_Renamed()
        recIndex = Nothing


        recWindow2 = Nothing
        recCalcmode = Nothing

        recDimensions = Nothing
        recMergedCells = Nothing

        recPrintSetup = Nothing
        recPassword = Nothing
        recHeader = Nothing
        recFooter = Nothing

        bw = Nothing
        marrRows = Nothing
    End Sub

    ''' <summary>
    ''' Counts created rows only; empty rows inside the used span are not included.
    ''' </summary>
    Friend ReadOnly Property TotalRows() As Integer
        Get
            TotalRows = mTotalRows
        End Get
    End Property
    Friend ReadOnly Property LastUsedRow() As Integer
        Get
            LastUsedRow = mLastUsedRow
        End Get
    End Property
    ''' <summary>
    ''' Exposes the live array rather than a copy, so changes made by the caller affect the sheet.
    ''' </summary>
    Friend ReadOnly Property Rows() As ExcelRow()
        Get
            Rows = marrRows
        End Get
    End Property

    Friend WriteOnly Property password() As String
        Set(ByVal Value As String)
            m_password = Value
        End Set
    End Property
    ''' <summary>
    ''' Byte length of m_diskbuffer from the last CreateSheetBuffer call; it is 0 before that call.
    ''' </summary>
    Friend ReadOnly Property SizeOnDisk() As Integer
        Get
            Return m_diskBufferSize
        End Get
    End Property
    Friend ReadOnly Property DiskBuffer() As Byte()
        Get
            Return m_diskbuffer
        End Get
    End Property
    Friend Property sheetNumber() As Short
        Get
            Return mSheetNumber
        End Get
        Set(ByVal Value As Short)
            mSheetNumber = Value
        End Set
    End Property
    Friend Property Workbook() As ExcelWorkbook
        Get
            Return _Workbook
        End Get
        Set(ByVal Value As ExcelWorkbook)
            _Workbook = Value
        End Set
    End Property

    Public Property Footer() As ExcelFooter
        Get
            Return recFooter
        End Get
        Set(ByVal Value As ExcelFooter)
            recFooter = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other window setters, this one writes to recWindow2 at once as well as keeping
    ''' its own copy.
    ''' </summary>
    Public WriteOnly Property GridlineColour() As Enums.enumColours
        Set(ByVal Value As Enums.enumColours)
            mGridlineColour = Value
            recWindow2.GridLineColour = Value
        End Set
    End Property
    ''' <summary>
    ''' Each of these Boolean setters sets or clears a single bit in rec2WindowOptions and leaves
    ''' the other bits alone; the bits only reach the output through CreateSheetBuffer.
    ''' </summary>
    Public WriteOnly Property GridLines() As Boolean
        Set(ByVal Value As Boolean)
            If Value = True Then
                rec2WindowOptions = rec2WindowOptions Or Enums.enumWindow2Options.eShowGridLines
            Else
                rec2WindowOptions = rec2WindowOptions And Not Enums.enumWindow2Options.eShowGridLines
            End If
        End Set
    End Property
    Public Property Header() As ExcelHeader
        Get
            Return recHeader
        End Get
        Set(ByVal Value As ExcelHeader)
            recHeader = Value
        End Set
    End Property
    Public Property PrintSetup() As ExcelPrintSetup
        Get
            Return recPrintSetup
        End Get
        Set(ByVal Value As ExcelPrintSetup)
            recPrintSetup = Value
        End Set
    End Property
    Public WriteOnly Property SheetHeaders() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                rec2WindowOptions = rec2WindowOptions Or Enums.enumWindow2Options.eShowSheetHeader
            Else
                rec2WindowOptions = rec2WindowOptions And Not Enums.enumWindow2Options.eShowSheetHeader
            End If
        End Set
    End Property
    Public Property SheetName() As String
        Get
            Return mSheetName
        End Get
        Set(ByVal Value As String)
            mSheetName = Value
        End Set
    End Property
    Public WriteOnly Property ShowFormulas() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                rec2WindowOptions = rec2WindowOptions Or Enums.enumWindow2Options.eShowFormulas
            Else
                rec2WindowOptions = rec2WindowOptions And Not Enums.enumWindow2Options.eShowFormulas
            End If
        End Set
    End Property
    Public WriteOnly Property ShowZeroValues() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                rec2WindowOptions = rec2WindowOptions Or Enums.enumWindow2Options.eShowZeroValues
            Else
                rec2WindowOptions = rec2WindowOptions And Not Enums.enumWindow2Options.eShowZeroValues
            End If
        End Set
    End Property
    ''' <summary>
    ''' Percentage zoom. Any value other than 100 is turned into a fraction for an SCL record when
    ''' the buffer is built.
    ''' </summary>
    Public WriteOnly Property ScaleFactor() As Short
        Set(ByVal Value As Short)
            mScalefactor = Value
        End Set
    End Property
    Public WriteOnly Property Selected() As Boolean
        Set(ByVal Value As Boolean)
            If Value = True Then
                rec2WindowOptions = rec2WindowOptions Or Enums.enumWindow2Options.eSheetSelected
            Else
                rec2WindowOptions = rec2WindowOptions And Not Enums.enumWindow2Options.eSheetSelected
            End If
        End Set
    End Property
    Public WriteOnly Property Visible() As Boolean
        Set(ByVal Value As Boolean)
            If Value = True Then
                rec2WindowOptions = rec2WindowOptions Or Enums.enumWindow2Options.eSheetVisible
            Else
                rec2WindowOptions = rec2WindowOptions And Not Enums.enumWindow2Options.eSheetVisible
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes the sheet's records in order: BOF, INDEX, CALCMODE, print and page-setup records,
    ''' optional protection, DEFCOLWIDTH, column info, DIMENSIONS, row blocks, WINDOW2, optional
    ''' SCL, merged cells and EOF. The result is snapshotted into m_diskbuffer. Errors before
    ''' DIMENSIONS are re-raised with this method's name as the source.
    ''' </summary>
    Friend Sub CreateSheetBuffer()
        On Error GoTo ErrorHandler

        Dim bOffset As Byte()
        Dim cBuffer As Byte()
        Dim lOffset() As Integer
        Dim sCount As Integer
        Dim sNumerator As Short
        Dim sDenominator As Short
        Dim recSCL As Excel8Records.SCL
        Dim sData As String
        Dim i As Integer
        Dim lNumBlocks As Integer

        Dim recBOF As Object = New Excel8Records.BOF
        With recBOF
            .DataType = Excel8Records.BOF.eBOFTypes.bofWorkSheet
        End With
        ' recBOF is typed Object, so Serialize is resolved by late binding at run time.
        bOffset = recBOF.Serialize

        bw.Write(bOffset)

        'Using dbcell & calculated rowblocks , create the index record
        'We will know the number of calculated rowblocks prior to calculating them
        lNumBlocks = CalculateRowBlocks()
        If lNumBlocks > 0 Then

            ' The offsets start as zeros as placeholders, since DBCell positions are only known
            ' after WriteRowBlocks; UpdateAbsoluteOffsets overwrites this same record later using
            ' the saved StreamOffset.
            ReDim lOffset(lNumBlocks - 1)
            recIndex = New Index
            With recIndex
                ' Position relative to this sheet's buffer, saved so the record can be rewritten
                ' in place. The rewrite keeps the same number of offsets, so the record length
                ' stays the same.
                .StreamOffset = bw.BaseStream.Position
                .FirstRowUsed = mFirstUsedRow
                .LastRowUsed = mLastUsedRow
                ' The default-column-width position is not known yet, because that record is
                ' written further down; it is patched later.
                .DefColumnRecordOffset = 0
                .DBCellOffsets = lOffset
            End With
            cBuffer = recIndex.WriteRecord()
            If Not cBuffer Is Nothing Then _
                bw.Write(cBuffer)
        End If

        cBuffer = recCalcmode.Serialize
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        'Write record PrintHeaders
        cBuffer = recPrintSetup.WriteRecord_PRINTHEADER
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        'Write record PrintGrid
        cBuffer = recPrintSetup.WriteRecord_PRINTGRID()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        cBuffer = recPrintSetup.WriteRecord_WSBOOL()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)
        'Write Record Header
        cBuffer = recHeader.WriteRecord
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        'Write Record Footer
        cBuffer = recFooter.WriteRecord
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        cBuffer = recPrintSetup.WriteRecord_HCENTER()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        cBuffer = recPrintSetup.Writerecord_VCENTER()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        cBuffer = recPrintSetup.Writerecord_LMARGIN()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        cBuffer = recPrintSetup.Writerecord_RMARGIN()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        cBuffer = recPrintSetup.Writerecord_TMARGIN()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        cBuffer = recPrintSetup.Writerecord_BMARGIN()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)


        cBuffer = recPrintSetup.WriteRecord_SETUP()
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)


        ' Len of Nothing is 0, so an unset password and an empty one both skip protection.
        If Len(m_password) > 0 Then
            recPassword.ProtectSheet(m_password)
            cBuffer = recPassword.WriteRecord
            If Not cBuffer Is Nothing Then bw.Write(cBuffer)
        End If

        'Write default column width record
        recDefCol = New DefColWidth
        ' Saving the offset before writing is what allows UpdateAbsoluteOffsets to point the index
        ' at this record.
        recDefCol.StreamOffset = bw.BaseStream.Position
        cBuffer = recDefCol.WriteRecord
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        'Write Column Definitions
        If Not VarPtr.IsArrayEmpty(recColumns) Then
            sCount = UBound(recColumns)
            For i = 0 To sCount
                cBuffer = recColumns(i).WriteRecord()
                If Not cBuffer Is Nothing Then
                    bw.Write(cBuffer)
                End If
            Next i
        End If

        ' From here on, errors are no longer routed to the handler that re-raises with this
        ' method's name.
        On Error GoTo 0

        ' The bounds are zero-based, and the last row and column are stored one past the end.
        ' Example: cells in rows 0..9 and columns 0..3 give FirstRow 0, LastRow 10, FirstColumn 0,
        ' LastColumn 4. An empty sheet gives 0 for all four.
        recDimensions.FirstRow = IIf(mFirstUsedRow = -1, 0, mFirstUsedRow)
        recDimensions.FirstColumn = IIf(mFirstUsedCol = -1, 0, mFirstUsedCol)
        recDimensions.LastRow = mLastUsedRow + 1
        recDimensions.LastColumn = mLastUsedCol + 1
        cBuffer = recDimensions.Serialize
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        'At this point, write the rowblocks.  We can create them after the height width record
        'Get a count of the rowblocks
        WriteRowBlocks(bw)

        ' The flags are copied here so that every setter call made before serialization is
        ' reflected.
        recWindow2.OptionFlags = rec2WindowOptions
        cBuffer = recWindow2.Serialize
        If Not cBuffer Is Nothing Then _
         bw.Write(cBuffer)

        recSCL = New Excel8Records.SCL
        If mScalefactor <> 100 Then
            ' Example: a ScaleFactor of 150 passes 1.5, and MakeFraction returns the numerator and
            ' denominator, with 64 passed as its limit argument.
            MakeFraction(mScalefactor / 100, sNumerator, sDenominator, 64)
            recSCL.Numerator = sNumerator
            recSCL.Denominator = sDenominator
            cBuffer = recSCL.Serialize()
            If Not cBuffer Is Nothing Then _
             bw.Write(cBuffer)
        End If

        If recMergedCells.Total > 0 Then
            cBuffer = recMergedCells.WriteRecord()
            If Not cBuffer Is Nothing Then _
             bw.Write(cBuffer)
        End If

        'finally write the EOF record
        sData = "0A000000"
        bw.Write(WriteBytes(sData))

        ' Takes a snapshot of everything written so far; the size is the array's upper bound plus
        ' one.
        m_diskbuffer = ms.ToArray()
        m_diskBufferSize = UBound(m_diskbuffer) + 1
ExitHere:
        Exit Sub

ErrorHandler:
        Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{CreateSheetBuffer}", Err.Description)
        Resume ExitHere
        Resume
    End Sub

    ''' <summary>
    ''' Adds lOffset, the sheet's base position in the enclosing stream, to the positions recorded
    ''' while this sheet was buffered. It then re-serializes the index record over its original
    ''' bytes and refreshes the snapshot. It must run after CreateSheetBuffer, because it relies on
    ''' recDefCol and recDBCells having been filled there.
    ''' </summary>
    Friend Sub UpdateAbsoluteOffsets(ByVal lOffset As Integer)

        If recIndex Is Nothing Then Exit Sub

        Dim cBuffer As Byte()
        Dim j As Short

        With recIndex
            .DefColumnRecordOffset = recDefCol.StreamOffset + lOffset

            Dim lDBCell() As Integer
            ' The new offset list has the same length as the placeholder list, which keeps the
            ' index record the same size, so overwriting it in place does not shift later records.
            ReDim lDBCell(UBound(.DBCellOffsets))


            For j = 0 To UBound(lDBCell)
                ' Example: a DBCell at buffer position 400 in a sheet that starts at 2048 becomes
                ' 2448.
                lDBCell(j) = recDBCells(j).StreamOffset + lOffset
            Next
            .DBCellOffsets = lDBCell

            cBuffer = .WriteRecord()
            ' Moves the writer back to the index record's saved position, so the rewrite replaces
            ' the placeholder rather than appending.
            bw.BaseStream.Position = .StreamOffset
            If Not cBuffer Is Nothing Then _
             bw.Write(cBuffer)
        End With

        m_diskbuffer = ms.ToArray()

    End Sub

    ''' <summary>
    ''' Takes a zero-based column index and compares iColumn + 1 against each ColInfo range.
    ''' Example: index 2 becomes 3, so it matches an entry covering 1..3. Where ranges overlap, the
    ''' first entry added wins; with no match or no columns the result stays 15.
    ''' </summary>
    Friend Function GetColumnStyleIndex(ByVal iColumn As Short) As Short

        'Returns the style index (XF Index) assigned to the column
        'If a column style is not assigned to iColumn, then
        'Excel uses the default of 15

        GetColumnStyleIndex = 15

        If VarPtr.IsArrayEmpty(recColumns) Then
            Exit Function
        End If

        Dim sCount As Short
        Dim j As Short

        sCount = UBound(recColumns)
        iColumn = iColumn + 1
        For j = 0 To UBound(recColumns)
            If iColumn >= recColumns(j).FromColumn And _
               iColumn <= recColumns(j).ToColumn Then
                GetColumnStyleIndex = recColumns(j).StyleIndex
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Adds one formula cell per column in columnFrom..columnTo, each applying sType to rows
    ''' sumFrom..sumTo of its own column. Example: "SUM" with rows 2 and 10 gives "=SUM(" + column
    ''' letters + "2:" + column letters + "10)". Row numbers go into the formula exactly as passed.
    ''' </summary>
    Private Sub AddSummaryRow(ByVal sType As String, ByVal columnFrom As Short, ByVal columnTo As Short, ByVal sumFrom As Short, ByVal sumTo As Short, ByVal rowNumber As Integer, Optional ByRef oCellStyle As ExcelCellStyle = Nothing)
        Dim j As Short
        Dim oCell As ExcelCell
        Dim s_column As String
        Dim s_formula As String

        For j = columnFrom To columnTo
            s_column = ConvertColNumToString(j)
            s_formula = "=" & sType & "(" & s_column & CType(sumFrom, String) & ":" & s_column & CType(sumTo, String) & ")"
            oCell = AddCell(j, rowNumber, s_formula, oCellStyle)
            ' The workbook is assigned again after AddCell has already set it.
            oCell.Workbook = Workbook
        Next j
        oCell = Nothing
    End Sub
    ''' <summary>
    ''' Packs the span from the first to the last used row into blocks of 32 consecutive row
    ''' numbers, counting empty rows in the span. Rows receive a one-based RowBlock number, while
    ''' marrRowBlocks uses zero-based block indexes. Example: rows 0..39 give 2 blocks, with rows
    ''' 32..39 in slots 0..7 of block 1. Returns 0, and leaves the block count at 0, when no rows
    ''' exist.
    ''' </summary>
    Private Function CalculateRowBlocks() As Short
        'Calculates the rowblocks.  The number of blocks tells us how many DBCells to write
        Dim rc As Integer
        Dim j As Integer
        Dim k As Short

        Dim oRow As ExcelRow

        Try
            mTotalRowBlocks = 0

            If mTotalRows = 0 Then Exit Function


            ' rc starts at 1 and a new block begins once it passes 32, so the 33rd row number in
            ' the span opens block 2.
            rc = 1
            mTotalRowBlocks = 1

            For j = mFirstUsedRow To mLastUsedRow

                If rc > 32 Then
                    mTotalRowBlocks = mTotalRowBlocks + 1
                    rc = 1
                End If

                ' Add RowBlock to rowobject record
                If Not marrRows(j) Is Nothing Then
                    oRow = marrRows(j)
                    oRow.RowBlock = mTotalRowBlocks
                End If

                rc = rc + 1
            Next


            ' Slots are filled straight from marrRows, so row numbers with no row leave a Nothing
            ' slot, which WriteRowBlocks skips.
            ReDim marrRowBlocks(31, mTotalRowBlocks - 1)
            rc = 0
            k = 0
            For j = mFirstUsedRow To mLastUsedRow
                marrRowBlocks(rc, k) = marrRows(j)
                rc = rc + 1
                If rc > 31 Then
                    rc = 0
                    k = k + 1
                End If
            Next
            CalculateRowBlocks = mTotalRowBlocks
        Catch
            Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{CalculateRowBlocks}", Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' Registers the cell's resolved value in the workbook's shared string table and returns the
    ''' index that AddString gives for it.
    ''' </summary>
    Private Function GetSSTIndex(ByRef newCell As Excel8Interface.ICell) As Integer
        Dim oSST As SST

        oSST = Workbook.SharedStringTable
        GetSSTIndex = oSST.AddString(newCell.ResolvedValue)
        oSST = Nothing

    End Function
    ''' <summary>
    ''' Resolves a style to an XF index by scanning the workbook's lists. It fills
    ''' newStyle.FontIndex and FormatIndex first, so the later style comparison can see them, and it
    ''' adds any missing font, format or style to the workbook.
    ''' </summary>
    Private Function GetXFIndex(ByRef newStyle As Excel8.ExcelCellStyle) As Short
        On Error GoTo ErrorHandler

        Dim sStyleCount As Short
        Dim bFound As Boolean

        Dim oFont As ExcelFont
        Dim oFmt As ExcelFormat
        Dim oCellStyle As ExcelCellStyle

        GetXFIndex = -1
        sStyleCount = 0


        'Check the workbooks default fonts
        For Each oFont In Workbook.DefaultFonts
            'Compare fonts
            If oFont.Match(newStyle.Font) Then
                newStyle.FontIndex = sStyleCount
                bFound = True
                Exit For
            End If
            sStyleCount = sStyleCount + 1
        Next

        'Check the workbooks workbook fonts
        If Not bFound Then
            ' Workbook fonts are numbered from 5, whatever number of default fonts was scanned.
            sStyleCount = 5
            For Each oFont In Workbook.Fonts
                'Compare fonts
                If oFont.Match(newStyle.Font) Then
                    newStyle.FontIndex = sStyleCount
                    bFound = True
                    Exit For
                End If
                sStyleCount = sStyleCount + 1
            Next
        End If

        If Not bFound Then
            newStyle.FontIndex = Workbook.CreateNewFont(newStyle.Font)
        End If

        'Check to see of the format exists
        bFound = False
        For Each oFmt In Workbook.Formats
            'Compare formats
            If oFmt.Match(newStyle.Format_Renamed) Then
                ' Formats take their stored Index rather than their position in the list.
                newStyle.FormatIndex = oFmt.Index
                bFound = True
                Exit For
            End If
        Next

        If Not bFound Then
            newStyle.FormatIndex = Workbook.CreateNewFormat(newStyle.Format_Renamed)
        End If


        sStyleCount = 0
        bFound = False
        ' Styles are numbered by position, so the returned XF index relies on Workbook.Styles
        ' keeping its order.
        For Each oCellStyle In Workbook.Styles
            'Compare Style
            If oCellStyle.Match(newStyle) Then
                GetXFIndex = sStyleCount
                bFound = True
                Exit For
            End If
            sStyleCount = sStyleCount + 1
        Next

        If Not bFound Then
            GetXFIndex = Workbook.CreateNewStyle(newStyle)
        End If

        oFmt = Nothing
        oFont = Nothing
        oCellStyle = Nothing
ExitHere:
        Exit Function

ErrorHandler:
        Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{GetXFIndex}", Err.Description)
        Resume ExitHere
        Resume
    End Function
    ''' <summary>
    ''' For each block it writes the row records first, then every row's cell records, then a DBCell
    ''' whose RowOffset is the distance from the block's first row record to the DBCell itself. Row
    ''' and cell style indexes are resolved here, just before output.
    ''' </summary>
    Private Sub WriteRowBlocks(ByRef bw As System.IO.BinaryWriter)
        'dont write anything if no rows present
        Dim offset As Byte()
        Dim j As Integer
        Dim k As Integer
        Dim lOffset As Integer

        Dim oDBCell As DBCell
        Dim oCell As ExcelCell
        Dim oBR As ExcelRow

        Dim cc As Short
        Dim sCount As Integer
        Dim sCellData() As Short

        Try
            If mTotalRowBlocks = 0 Then Exit Sub

            cc = 1
            ReDim recDBCells(mTotalRowBlocks - 1)

            For j = 0 To mTotalRowBlocks - 1
                ' Start of this block's first row record, used for the DBCell's RowOffset.
                lOffset = bw.BaseStream.Position
                'Write out the rows for this rowblock
                sCount = 0
                For k = 0 To 31
                    oBR = marrRowBlocks(k, j)

                    If Not oBR Is Nothing Then
                        'add space above and below rows with double and thick line
                        If oBR.Style.TopLineStyle = Enums.enumLineStyle.xfbtDouble Or _
                            oBR.Style.TopLineStyle = Enums.enumLineStyle.xfbtThick Then _
                        oBR.AdditionalSpaceAbove = True

                        If oBR.Style.BottomLineStyle = Enums.enumLineStyle.xfbtDouble Or _
                            oBR.Style.BottomLineStyle = Enums.enumLineStyle.xfbtThick Then _
                        oBR.AdditionalSpaceBelow = True

                        ' Only styles marked as updated are resolved against the workbook;
                        ' otherwise the row keeps the index it already has.
                        If oBR.Style.StyleUpdated Then oBR.StyleIndex = GetXFIndex(oBR.Style)
                        oBR.StreamPosition = bw.BaseStream.Position
                        For n As Short = oBR.FirstUsedCol To oBR.LastUsedCol
                            oCell = oBR.Cell(n)
                            If Not oCell Is Nothing Then
                                'add space above and below rows with double and thick line
                                If oCell.HasThickBorderAbove Then oBR.AdditionalSpaceAbove = True
                                If oCell.HasThickBorderBelow Then oBR.AdditionalSpaceBelow = True
                            End If
                        Next
                        offset = oBR.WriteRecord()
                        If Not offset Is Nothing Then _
                            bw.Write(offset)
                        sCount = sCount + 1
                    End If
                Next


                ' Cells are written only after all row records of the block have been written.
                If sCount > 0 Then
                    ReDim sCellData(sCount - 1)
                    cc = 0
                    For k = 0 To 31
                        oBR = marrRowBlocks(k, j)
                        If Not oBR Is Nothing Then
                            For m As Short = oBR.FirstUsedCol To oBR.LastUsedCol
                                oCell = oBR.Cell(m)
                                If Not oCell Is Nothing Then
                                    'add space above and below rows with double and thick line
                                    If oCell.HasThickBorderAbove Then oBR.AdditionalSpaceAbove = True
                                    If oCell.HasThickBorderBelow Then oBR.AdditionalSpaceBelow = True

                                    ' Cell style precedence: an updated cell style is resolved
                                    ' explicitly. Otherwise a row at the default index 15 defers
                                    ' to the column's style, and any other row index is inherited
                                    ' by the cell.
                                    If oCell.Style.StyleUpdated Then
                                        oCell.StyleIndex = GetXFIndex(oCell.Style)
                                    Else
                                        If oBR.StyleIndex = 15 Then
                                            'set default style to column style
                                            oCell.StyleIndex = GetColumnStyleIndex(m)
                                        Else
                                            oCell.StyleIndex = oBR.StyleIndex
                                        End If
                                    End If

                                    offset = oCell.WriteCell
                                    If Not offset Is Nothing Then _
                                        bw.Write(offset)
                                End If
                            Next
                            cc = cc + 1
                        End If
                    Next
                End If

                oDBCell = New DBCell
                ' Position is relative to this sheet's buffer; UpdateAbsoluteOffsets later
                ' converts StreamOffset to an absolute position.
                oDBCell.RowOffset = bw.BaseStream.Position - lOffset
                oDBCell.StreamOffset = bw.BaseStream.Position

                If sCount > 0 Then
                    oDBCell.CellOffsets = sCellData
                End If

                offset = oDBCell.WriteRecord()
                If Not offset Is Nothing Then _
                    bw.Write(offset)
                recDBCells(j) = oDBCell
            Next
        Catch
            Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{WriteRowBlocks}", Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Writes vValues by position across columnFrom..columnTo on one row. Missing entries, or a
    ''' Nothing array, become empty strings. Example: columns 3..5 with two values leave column 5 as
    ''' "".
    ''' </summary>
    Public Overloads Sub AddCells(ByVal columnFrom As Short, ByVal columnTo As Short, ByVal rowNumber As Integer, ByRef oCellStyle As ExcelCellStyle, ByVal vValues() As Object)
        Dim j As Short
        Dim z As Short
        Dim oCell As ExcelCell
        Dim vValue As Object

        For j = columnFrom To columnTo
            vValue = ""
            If Not vValues Is Nothing Then
                If vValues.Length > z Then
                    vValue = vValues(z)
                End If
            End If
            oCell = AddCell(j, rowNumber, vValue, oCellStyle)
            z = z + 1
        Next
        oCell = Nothing

    End Sub
    ''' <summary>
    ''' Takes one-based row and column numbers and stores zero-based ones; values below 1 are
    ''' clamped to the first row or column. It also widens the sheet's used-column bounds and hands
    ''' the new cell to the row, which is created on demand through GetRow.
    ''' </summary>
    Public Function AddCell(ByVal columnNumber As Integer, ByVal rowNumber As Integer, Optional ByRef vValue As Object = Nothing, Optional ByRef oCellStyle As Excel8.ExcelCellStyle = Nothing) As ExcelCell
        ' The limits are checked on the one-based input before conversion, so column 255 is
        ' allowed and stored as index 254.
        If columnNumber > 255 Then Err.Raise(&H800001C9, Description:="The column cannot be grater than 255")
        If rowNumber > 65356 Then Err.Raise(&H800001C8, Description:="The row cannot be grater than 65356")

        Try


            Dim oRow As ExcelRow
            Dim oCell As ExcelCell

            rowNumber = rowNumber - 1
            columnNumber = columnNumber - 1
            If rowNumber < 0 Then rowNumber = 0
            If columnNumber < 0 Then columnNumber = 0


            ' GetRow expects a one-based number, hence the + 1 after the conversion above.
            oRow = GetRow(rowNumber + 1)
            oRow.SetFirstLastCol(columnNumber)

            If mFirstUsedCol = -1 Then
                mFirstUsedCol = columnNumber
            Else
                If columnNumber < mFirstUsedCol Then mFirstUsedCol = columnNumber
            End If

            If mLastUsedCol = -1 Then
                mLastUsedCol = columnNumber
            Else
                If columnNumber > mLastUsedCol Then mLastUsedCol = columnNumber
            End If

            oCell = New ExcelCell
            oCell.Workbook = Workbook
            oCell.sheetNumber = mSheetNumber
            oCell.row = rowNumber
            oCell.Column = CShort(columnNumber)


            ' Value and style are only assigned when supplied, so a cell created without them
            ' keeps the cell's own defaults.
            If Not IsNothing(vValue) And Not IsNothing(vValue) Then
                oCell.Value = vValue
            End If

            If Not IsNothing(oCellStyle) And Not IsNothing(oCellStyle) And Not oCellStyle Is Nothing Then
                oCell.Style = oCellStyle
            End If

            oRow.AddCell(columnNumber, oCell)


            AddCell = oCell
        Catch
            Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{AddCell}", Err.Description)
        End Try

    End Function
    ''' <summary>
    ''' A one-dimensional array runs down a single column, starting at rowNumber. In a
    ''' two-dimensional array, the first index selects the column and the second the row. Example: a
    ''' 2x3 array at (1,1) fills rows 1..3 of columns 1 and 2. Arrays with any other number of
    ''' dimensions are ignored.
    ''' </summary>
    Public Sub AddTable(ByVal columnNumber As Short, ByVal rowNumber As Integer, Optional ByRef oCellStyle As ExcelCellStyle = Nothing, Optional ByRef vArray As Object = Nothing)

        On Error GoTo ErrorHandler

        Dim j As Integer        'Index 1
        Dim k As Integer        'Index 2
        Dim oColumn As Short
        Dim oRow As Integer
        Dim oSA As SAFEARRAY
        Dim vValue As Object

        If (VarType(vArray) And 0) <> 0 Then Exit Sub

        ' Fills oSA with the array's descriptor so the number of dimensions can be checked.
        GetArrayInfo(vArray, oSA)

        If oSA.cDims < 1 Or oSA.cDims > 2 Then Exit Sub

        If oSA.cDims = 1 Then
            oColumn = columnNumber
            oRow = rowNumber
            For j = 0 To UBound(vArray)
                vValue = vArray(j)
                AddCell(oColumn, oRow, vValue, oCellStyle)
                ' vValue was passed ByRef to AddCell, so whatever value it holds afterwards is
                ' stored back into the caller's array.
                vArray(j) = vValue
                oRow = oRow + 1
            Next
        Else
            oColumn = columnNumber
            For j = 0 To UBound(vArray, 1)
                oRow = rowNumber
                For k = 0 To UBound(vArray, 2)
                    vValue = vArray(j, k)
                    AddCell(oColumn, oRow, vValue, oCellStyle)
                    vArray(j, k) = vValue
                    oRow = oRow + 1
                Next k
                oColumn = oColumn + 1
            Next
        End If

ExitHere:
        Exit Sub

ErrorHandler:
        Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{AddTable}", Err.Description)
        Resume ExitHere
        Resume
    End Sub
    Public Sub AverageRows(ByVal columnFrom As Short, ByVal columnTo As Short, ByVal sumFrom As Short, ByVal sumTo As Short, ByVal rowNumber As Integer, Optional ByRef oCellStyle As ExcelCellStyle = Nothing)
        AddSummaryRow("AVERAGE", columnFrom, columnTo, sumFrom, sumTo, rowNumber, oCellStyle)
    End Sub
    Public Sub CountRows(ByVal columnFrom As Short, ByVal columnTo As Short, ByVal sumFrom As Short, ByVal sumTo As Short, ByVal rowNumber As Integer, Optional ByRef oCellStyle As ExcelCellStyle = Nothing)
        AddSummaryRow("COUNT", columnFrom, columnTo, sumFrom, sumTo, rowNumber, oCellStyle)
    End Sub
    Public Sub SumRows(ByVal columnFrom As Short, ByVal columnTo As Short, ByVal sumFrom As Short, ByVal sumTo As Short, ByVal rowNumber As Integer, Optional ByRef oCellStyle As ExcelCellStyle = Nothing)
        AddSummaryRow("SUM", columnFrom, columnTo, sumFrom, sumTo, rowNumber, oCellStyle)
    End Sub
    ''' <summary>
    ''' Arguments are one-based. Rows in the range are fetched through GetRow, so any row that did
    ''' not exist is created and counted as used even though it ends up with no cells.
    ''' </summary>
    Public Sub DeleteCells(ByVal firstColumn As Short, ByVal firstRow As Integer, ByVal lastColumn As Short, ByVal lastRow As Integer)
        Dim j As Integer
        Dim k As Short
        Dim oRow As ExcelRow

        For j = firstRow To lastRow
            oRow = GetRow(j)
            For k = firstColumn To lastColumn
                oRow.DeleteCell(k)
            Next
        Next

    End Sub
    ''' <summary>
    ''' Returns the row for a one-based number, creating it if needed; values below 1 map to the
    ''' first row. A new row updates the first and last used row bounds and the row count, while an
    ''' existing row is returned unchanged.
    ''' </summary>
    Public Function GetRow(ByVal rowNumber As Integer) As ExcelRow

        Try


            rowNumber = rowNumber - 1
            If rowNumber < 0 Then rowNumber = 0

            'ReDim Preserve
            If rowNumber > UBound(marrRows) Then
                ' Grows past the requested index with 10 spare slots. Example: with 50 slots, row
                ' 61 (index 60) resizes the upper bound to 70.
                ReDim Preserve marrRows(rowNumber + 10)
            End If

            If Not marrRows(rowNumber) Is Nothing Then
                GetRow = marrRows(rowNumber)
                Exit Function
            End If

            GetRow = New ExcelRow
            marrRows(rowNumber) = GetRow
            GetRow.sheetNumber = mSheetNumber
            GetRow.rowNumber = rowNumber

            If mFirstUsedRow = -1 Then
                mFirstUsedRow = rowNumber
            Else
                If rowNumber < mFirstUsedRow Then mFirstUsedRow = rowNumber
            End If

            If mLastUsedRow = -1 Then
                mLastUsedRow = rowNumber
            Else
                If rowNumber > mLastUsedRow Then mLastUsedRow = rowNumber
            End If

            mTotalRows = mTotalRows + 1
        Catch
            Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{GetRow}", Err.Description)
        End Try

    End Function
    ''' <summary>
    ''' Takes one-based coordinates and returns the existing cell, or creates an empty one through
    ''' AddCell. Even a lookup calls SetFirstLastCol, so it can widen the row's column range.
    ''' </summary>
    Public Function GetCell(ByVal columnNumber As Short, ByVal rowNumber As Integer) As ExcelCell

        Try


            Dim oRow As ExcelRow
            Dim oCell As ExcelCell

            rowNumber = rowNumber - 1
            columnNumber = columnNumber - 1
            If rowNumber < 0 Then rowNumber = 0
            If columnNumber < 0 Then columnNumber = 0

            oRow = GetRow(rowNumber + 1)
            oRow.SetFirstLastCol(columnNumber)

            oCell = oRow.Cell(columnNumber)

            If oCell Is Nothing Then
                oCell = AddCell(columnNumber + 1, rowNumber + 1)
                oRow.AddCell(columnNumber, oCell)
            End If


            GetCell = oCell
        Catch
            Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{GetCell}", Err.Description)
        End Try

    End Function
    ''' <summary>
    ''' Arguments are one-based. The range is recorded as merged, then every cell except the
    ''' top-left anchor is created fresh. Each new cell receives the anchor's left, right, top or
    ''' bottom line style only where it lies on that edge of the range, so the outline matches the
    ''' anchor.
    ''' </summary>
    Public Sub MergeCells(ByVal firstColumn As Short, ByVal firstRow As Integer, ByVal lastColumn As Short, ByVal lastRow As Integer)
        Dim oStyle As ExcelCellStyle
        Dim oCell As ExcelCell
        Dim j As Integer
        Dim k As Integer
        Dim eBottomStyle As Enums.enumLineStyle
        Dim eTopStyle As Enums.enumLineStyle
        Dim eLeftStyle As Enums.enumLineStyle
        Dim eRightStyle As Enums.enumLineStyle


        Try


            recMergedCells.AddMergedCells(firstRow, lastRow, firstColumn, lastColumn)

            oCell = GetCell(firstColumn, firstRow)
            If oCell Is Nothing Then Exit Sub

            oStyle = oCell.Style
            eTopStyle = oStyle.TopLineStyle
            eLeftStyle = oStyle.LeftLineStyle

            eBottomStyle = oStyle.BottomLineStyle
            eRightStyle = oStyle.RightLineStyle


            For j = firstColumn To lastColumn
                For k = firstRow To lastRow
                    ' Skips only the anchor cell, which keeps its value and style.
                    If j <> firstColumn Or k <> firstRow Then
                        oCell = AddCell(j, k)

                        If j = firstColumn Then oCell.Style.LeftLineStyle = eLeftStyle
                        If j = lastColumn Then oCell.Style.RightLineStyle = eRightStyle

                        If k = firstRow Then oCell.Style.TopLineStyle = eTopStyle
                        If k = lastRow Then oCell.Style.BottomLineStyle = eBottomStyle
                    End If
                Next
            Next
        Catch
            Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{WriteRowBlocks}", Err.Description)
        End Try

    End Sub
    ''' <summary>
    ''' Draws an outline around a one-based range. Each cell gets a clone of its style with the
    ''' general border cleared, plus only the sides that lie on the range's edges. Example: for
    ''' columns 1..3 and rows 1..2, cell (2,1) gets only a top line and cell (1,2) gets left and
    ''' bottom lines.
    ''' </summary>
    Public Sub AddBorder(ByVal columnFrom As Short, ByVal rowFrom As Integer, ByVal columnTo As Short, ByVal rowTo As Integer, ByVal borderStyle As Enums.enumLineStyle, Optional ByRef BorderColour As Enums.enumColours = Enums.enumColours.cSystemBorder)
        On Error GoTo ErrorHandler

        Dim j As Short
        Dim k As Integer
        Dim oCell As ExcelCell
        Dim oStyle As ExcelCellStyle

        For j = columnFrom To columnTo
            For k = rowFrom To rowTo
                'if the cell doesn't exist, create it
                oCell = GetCell(j, k)
                ' Cloning keeps the change from reaching other cells that share the same style
                ' object.
                oStyle = oCell.Style.Clone()
                oStyle.BorderColour = 0
                oStyle.BorderLineStyle = Enums.enumLineStyle.xfbtNone
                If j = columnFrom Then
                    oStyle.LeftLineStyle = borderStyle
                    oStyle.LeftLineColour = BorderColour
                End If
                If k = rowFrom Then
                    oStyle.TopLineStyle = borderStyle
                    oStyle.TopLineColour = BorderColour
                End If
                If j = columnTo Then
                    oStyle.RightLineStyle = borderStyle
                    oStyle.RightLineColour = BorderColour
                End If

                If k = rowTo Then
                    oStyle.BottomLineStyle = borderStyle
                    oStyle.BottomLineColour = BorderColour
                End If

                oCell.Style = oStyle
            Next
        Next
ExitHere:
        oCell = Nothing
        oStyle = Nothing
        Exit Sub

ErrorHandler:
        Err.Raise(Err.Number, "{Excel8}.{WorkSheet}.{WriteRowBlocks}", Err.Description)
        Resume ExitHere
        Resume
    End Sub
    ''' <summary>
    ''' Appends one column definition, so later calls covering the same columns are shadowed by
    ''' earlier ones when GetColumnStyleIndex looks them up. Without a style, index 10 is used; with
    ''' a style, the XF index is resolved through the workbook.
    ''' </summary>
    Public Sub SetColumnStyle(ByVal iFromColumn As Short, ByVal iToColumn As Short, Optional ByVal characterWidth As Short = 8, Optional ByRef oStyle As ExcelCellStyle = Nothing, Optional ByVal Hidden As Boolean = False)
        Dim oColumn As ColInfo
        Dim sStyleIndex As Short
        If Not VarPtr.IsArrayEmpty(recColumns) Then
            Dim sCount As Short
            sCount = UBound(recColumns)
            sCount = sCount + 1
            ReDim Preserve recColumns(sCount)
        Else
            ReDim recColumns(0)
        End If

        Err.Clear()

        If oStyle Is Nothing Or IsNothing(oStyle) Then
            sStyleIndex = 10  'we using it on the header
        Else
            sStyleIndex = GetXFIndex(oStyle)
        End If

        oColumn = New ColInfo
        oColumn.SetColumnStyle(iFromColumn, iToColumn, characterWidth, sStyleIndex, Hidden)
        recColumns(UBound(recColumns)) = oColumn

    End Sub
    ''' <summary>
    ''' Assigns the same style object to every cell in the one-based range, creating missing cells
    ''' through GetCell; a later change to that object affects all of these cells.
    ''' </summary>
    Public Sub setStyle(ByVal columnFrom As Short, ByVal rowFrom As Integer, ByVal columnTo As Short, ByVal rowTo As Integer, ByRef oCellStyle As ExcelCellStyle)
        Dim j As Short
        Dim oCell As ExcelCell
        Dim k As Integer

        For j = columnFrom To columnTo
            For k = rowFrom To rowTo
                oCell = GetCell(j, k)
                oCell.Style = oCellStyle
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writer over ms, created in the initializer; CreateSheetBuffer passes it to WriteRowBlocks,
    ''' and UpdateAbsoluteOffsets repositions it to rewrite the index.
    ''' </summary>
    Dim bw As System.IO.BinaryWriter

End Class

Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports Excel8
Imports Xunit

' One class: every Save also writes the workbook stream to xlsnet.buf in the temp folder, so saves
' must not run at the same time.
Public Class WorkbookTests

    ''' <summary>
    ''' The workbook stream of a saved file as (record id, stream offset, data) in stream order.
    ''' </summary>
    Private Shared Function ReadRecords(ByVal path As String) As List(Of Tuple(Of Integer, Integer, Byte()))
        Dim bytes() As Byte
        ' The stream is read whole into memory so that records can be walked by offset and each
        ' record's stream position kept for the sheet-offset check further on.
        Using root = OpenMcdf.RootStorage.OpenRead(path, OpenMcdf.StorageModeFlags.None), s = root.OpenStream("Workbook"), ms As New MemoryStream()
            s.CopyTo(ms)
            bytes = ms.ToArray()
        End Using
        Dim records As New List(Of Tuple(Of Integer, Integer, Byte()))
        Dim pos As Integer = 0
        ' Every record is a 4-byte header, a 2-byte id then a 2-byte data length, followed by that
        ' many data bytes, so pos always lands on the next header.
        While pos < bytes.Length
            ' A record of length 0 gives a bound of -1, which declares an empty array, so such
            ' records are kept with no data.
            Dim data(BitConverter.ToUInt16(bytes, pos + 2) - 1) As Byte
            Array.Copy(bytes, pos + 4, data, 0, data.Length)
            ' Keeping pos, the record's own stream offset, lets a sheet record's stored offset be
            ' matched to the record found there.
            records.Add(Tuple.Create(CInt(BitConverter.ToUInt16(bytes, pos)), pos, data))
            pos += 4 + data.Length
        End While
        Return records
    End Function

    ''' <summary>
    ''' All records with the given id, data only, in stream order, so index 0 is the first one
    ''' written.
    ''' </summary>
    Private Shared Function Find(ByVal records As List(Of Tuple(Of Integer, Integer, Byte())), ByVal id As Integer) As List(Of Byte())
        Return records.FindAll(Function(r) r.Item1 = id).ConvertAll(Function(r) r.Item3)
    End Function

    <Fact>
    Public Sub SavedWorkbookHoldsSheetsCellsStylesAndPageSetup()
        Dim wb As New ExcelWorkbook()
        Dim sales As ExcelWorksheet = wb.CreateSheet("Ventas")
        Dim other As ExcelWorksheet = wb.CreateSheet("Año 2024")
        Dim head As New ExcelCellStyle()
        head.Font.Name = "Arial"
        head.Font.Size = 12
        head.Font.Bold = True
        head.BorderColour = Enums.enumColours.cBlack
        head.BorderLineStyle = Enums.enumLineStyle.xfbtThin
        head.Pattern = Enums.enumFill.xffSolid
        head.PatternForeColour = Enums.enumColours.cGrey_25
        head.HorizontalAlignment = Enums.enum_H_Alignment.xfhaCenter
        sales.AddCell(1, 1, "Product", head)
        sales.AddCell(1, 2, "Tea")
        sales.AddCell(2, 2, 42)
        sales.AddCell(3, 2, 3.5)
        sales.AddCell(2, 3, "")
        sales.MergeCells(1, 5, 3, 5)
        sales.SetColumnStyle(1, 1, 30)
        sales.Header.AddText("Sales")
        sales.Footer.AddPageNumber()
        sales.PrintSetup.Orientation = Enums.enumPaperOrientation.oLandscape
        sales.PrintSetup.StartPage = 3
        other.GetCell(2, 3).Value = "second"
        wb.password = "secret"
        ' Each test saves under its own file name in the temp folder, and a second run overwrites
        ' it.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "Excel8.Tests.job.xls")
        wb.Save(path)

        Dim recs = ReadRecords(path)
        Assert.Equal(&H809, recs(0).Item1)
        ' The stream's first BOF carries type 5, while each sheet's BOF checked below carries
        ' &H10.
        Assert.Equal(5, BitConverter.ToUInt16(recs(0).Item3, 2))
        Dim sheets = recs.FindAll(Function(r) r.Item1 = &H85)
        ' The sheet name's character count sits in byte 6 and its UTF-16 text starts at byte 8, so
        ' "Año 2024" is read back with its ñ intact.
        Assert.Equal({"Ventas", "Año 2024"}, sheets.ConvertAll(Function(r) Encoding.Unicode.GetString(r.Item3, 8, r.Item3(6) * 2)).ToArray())
        For Each bs In sheets
            ' The first 4 bytes of a sheet record give the stream offset of that sheet's BOF, so
            ' this finds the record that starts exactly there.
            Dim bof = recs.Find(Function(r) r.Item2 = BitConverter.ToInt32(bs.Item3, 0))
            Assert.Equal(&H809, bof.Item1)
            Assert.Equal(&H10, BitConverter.ToUInt16(bof.Item3, 2))
        Next
        ' The text length is the word at offset 6 and the UTF-16 text starts at byte 9; the empty
        ' string added at (2, 3) does not show up among these labels.
        Dim labels = Find(recs, &H204).ConvertAll(Function(d) Encoding.Unicode.GetString(d, 9, BitConverter.ToUInt16(d, 6) * 2))
        Assert.Equal({"Product", "Tea", "second"}, labels.ToArray())
        ' 42 is expected as 42 * 4 Or 2 = 170, the integer form checked in the RK theory below.
        Assert.Equal(42 * 4 Or 2, BitConverter.ToInt32(Find(recs, &H27E)(0), 6))
        Assert.Equal(3.5, BitConverter.ToDouble(Find(recs, &H203)(0), 6))
        ' The empty cell at (2, 3) is expected as zero-based 2 and 1, each of its row and column
        ' less one.
        Assert.Equal({2, 1}, {BitConverter.ToUInt16(Find(recs, &H201)(0), 0), BitConverter.ToUInt16(Find(recs, &H201)(0), 2)})
        ' MergeCells(1, 5, 3, 5) gives one range covering zero-based rows 4 to 4 and columns 0 to
        ' 2.
        Assert.Equal({1, 4, 4, 0, 2}, {Find(recs, &HE5)(0)(0), Find(recs, &HE5)(0)(2), Find(recs, &HE5)(0)(4), Find(recs, &HE5)(0)(6), Find(recs, &HE5)(0)(8)})
        Assert.Equal(30, Find(recs, &H7D)(0)(5))
        ' Length 7 is exactly the length of "&LSales", the &L prefix being the left-section code
        ' that AddText writes before the text.
        Assert.Equal("&LSales", Encoding.ASCII.GetString(Find(recs, &H14)(0), 3, 7))
        Assert.Equal("&L&P", Encoding.ASCII.GetString(Find(recs, &H15)(0), 3, 4))
        Assert.Equal(0, BitConverter.ToUInt16(Find(recs, &HA1)(0), 10) And 2)
        ' StartPage 3 is read from offset 4, and bit 128 of the flags word must be set alongside
        ' it.
        Assert.Equal({3, 128}, {BitConverter.ToUInt16(Find(recs, &HA1)(0), 4), BitConverter.ToUInt16(Find(recs, &HA1)(0), 10) And 128})
        Assert.Equal(1, Find(recs, &H12)(0)(0))

        ' The style of A1: its XF record names the bold 12 point Arial font, thin borders on all
        ' four sides, a solid fill and centred text.
        Dim xfs = Find(recs, &HE0)
        Dim fonts = Find(recs, &H31)
        ' The first label record is A1's "Product", and its word at offset 4 indexes the XF list.
        Dim xf = xfs(BitConverter.ToUInt16(Find(recs, &H204)(0), 4))
        ' Font index 4 has no record in the font list, so any index past 4 is one ahead of its
        ' list position.
        Dim font = fonts(BitConverter.ToUInt16(xf, 0) - If(BitConverter.ToUInt16(xf, 0) > 4, 1, 0))
        ' The size is in twentieths of a point, 12 * 20 = 240, and 700 is the bold weight.
        Assert.Equal({240, 700}, {BitConverter.ToUInt16(font, 0), BitConverter.ToUInt16(font, 6)})
        Assert.Equal("Arial", Encoding.Unicode.GetString(font, 16, font(14) * 2))
        ' Each of the four low nibbles holds 1, one per side, for thin borders all round.
        Assert.Equal(&H1111, BitConverter.ToInt32(xf, 10) And &HFFFF)
        ' The pattern is held in bits 26 to 31 of the word at offset 14.
        Assert.Equal(1, BitConverter.ToInt32(xf, 14) >> 26 And &H3F)
        Assert.Equal(2, xf(6) And 7)
    End Sub

    <Fact>
    Public Sub CellsAreDeletedPastRow32767()
        Dim sheet As ExcelWorksheet = New ExcelWorkbook().CreateSheet("Rows")
        ' Row 32768 lies one past the largest Short value, 32767, so the deletion has to reach
        ' rows beyond that range.
        sheet.AddCell(1, 32768, "last")
        sheet.DeleteCells(1, 32767, 1, 32768)
        Assert.Null(sheet.GetCell(1, 32768).Value)
    End Sub

    <Theory>
    <InlineData(1, 1, "A1")>
    <InlineData(26, 7, "Z7")>
    <InlineData(27, 10, "AA10")>
    <InlineData(52, 3, "AZ3")>
    <InlineData(53, 3, "BA3")>
    Public Sub CellReferencesFromColumnAndRow(ByVal column As Short, ByVal row As Short, ByVal expected As String)
        ' The columns run like base 26 with letters: 53 = 2 * 26 + 1 gives "BA", while 52 gives
        ' "AZ".
        Assert.Equal(expected, New ExcelHelper().ConvertColRowToRef(column, row))
    End Sub

    <Theory>
    <InlineData(5, 22)>
    <InlineData(0, 2)>
    <InlineData(-3, -10)>
    <InlineData(536870911, 2147483646)>
    Public Sub IntegersAreWrittenAsRkShiftedTwoBitsWithTheIntegerFlag(ByVal value As Integer, ByVal expected As Integer)
        Dim rk As New Excel8Records.RK()
        rk.Value = value
        Assert.Equal(expected, BitConverter.ToInt32(rk.Serialize(), 10))
    End Sub

    ' STYLE records: bit 15 of the XF index word says built-in, as the record's layout does.
    <Fact>
    Public Sub StyleRecordsFlagBuiltInStylesOnly()
        Dim builtIn As New Excel8Records.Style()
        builtIn.XFIndex = 5
        Dim user As New Excel8Records.Style()
        user.StyleType = Excel8Records.Style.sStyleType.sUserDefined
        user.XFIndex = 6
        user.UserStyleName = "Mine"
        ' &H8005 is index 5 with bit 15 set, whereas the user-defined style keeps its plain 6.
        Assert.Equal(New Integer() {&H8005, 6}, New Integer() {BitConverter.ToUInt16(builtIn.Serialize(), 4), BitConverter.ToUInt16(user.Serialize(), 4)})
        ' The user style's name follows from offset 8 as ASCII bytes.
        Assert.Equal("Mine", Encoding.ASCII.GetString(user.Serialize(), 8, 4))
    End Sub

    ' The editor's export passes Doubles and ASCII formats; the workbook takes any number and any
    ' format text.
    <Fact>
    Public Sub LongNumbersAndEuroFormatsAreWritten()
        Dim wb As New ExcelWorkbook()
        Dim euro As New ExcelCellStyle()
        Dim fmt As New ExcelFormat()
        fmt.FormatString = "#,##0.00 €"
        euro.Format_Renamed = fmt
        ' A Long is passed in here, yet it is expected back as the Double 42.0.
        wb.CreateSheet("Data").AddCell(1, 1, 42L, euro)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "Excel8.Tests.values.xls")
        wb.Save(path)

        Dim recs = ReadRecords(path)
        Assert.Equal(42.0, BitConverter.ToDouble(Find(recs, &H203)(0), 6))
        ' Only format records whose byte 4 is 1 are decoded, as UTF-16 text with its character
        ' count at offset 2, so that the € survives.
        Dim formats = Find(recs, &H41E).FindAll(Function(d) d(4) = 1).ConvertAll(Function(d) Encoding.Unicode.GetString(d, 5, BitConverter.ToUInt16(d, 2) * 2))
        Assert.Contains("#,##0.00 €", formats)
    End Sub

    <Fact>
    Public Sub CellReferencesDoNotDependOnTheDecimalSeparator()
        Dim before As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The es-ES culture uses a comma as its decimal separator, and the reference must still
        ' come out as "AA10".
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            Assert.Equal("AA10", New ExcelHelper().ConvertColRowToRef(27, 10))
        Finally
            ' The thread's culture is restored here so that it cannot leak into any later test on
            ' the same thread.
            Threading.Thread.CurrentThread.CurrentCulture = before
        End Try
    End Sub

    ' Expected hashes from the password verifier algorithm of the BIFF8 specification.
    <Theory>
    <InlineData("A", &HCEC8)>
    <InlineData("abcdefghij", &HFEF1)>
    <InlineData("ThisIsALongPassword", &H8896)>
    Public Sub SheetPasswordIsStoredAsItsHash(ByVal password As String, ByVal expected As Integer)
        Dim wb As New ExcelWorkbook()
        wb.CreateSheet().AddCell(1, 1, "x")
        wb.password = password
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "Excel8.Tests.password.xls")
        wb.Save(path)
        ' The 16-bit hash is the first word of the first such record in the saved stream.
        Assert.Equal(expected, CInt(BitConverter.ToUInt16(Find(ReadRecords(path), &H13)(0), 0)))
    End Sub

End Class

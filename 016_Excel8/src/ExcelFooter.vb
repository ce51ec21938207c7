' Builds a page footer as a single string of ampersand codes. AddText appends literal text with
' every & doubled, and the other public methods append codes for sections, fields such as page
' number or date, and font changes in the order they are called. WriteRecord makes sure the string
' opens with a section code, encodes it as UTF-8 into the Excel8Records.Footer record and returns
' the serialized bytes.
Imports System.Runtime.InteropServices
Imports System.Text

<ProgIdAttribute("ExcelFooter_NET.ExcelFooter")> Public Class ExcelFooter

#Region "Variables"

    Private m_footer As Excel8Records.Footer
    ''' <summary>
    ''' Accumulates everything appended so far; nothing here removes text from it.
    ''' </summary>
    Private m_footerString As String

#End Region

#Region "Constructor & Destructor"

    Private Sub Class_Initialize_Renamed()
        Me.m_footer = New Excel8Records.Footer()
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        Me.m_footer = Nothing
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns Nothing when no text has been added. A string that does not start with &amp;L,
    ''' &amp;C or &amp;R gets &amp;L in front, and that prefixed string is stored back, so a later
    ''' call finds &amp;L and adds nothing more. Example: "Page &amp;P" becomes "&amp;LPage &amp;P".
    ''' </summary>
    Friend Function WriteRecord() As Byte()

        Dim FooterBuffer() As Byte
        Dim sFirst2 As String

        If Len(Me.m_footerString) = 0 Then Exit Function

        sFirst2 = Left(Me.m_footerString, 2)
        If sFirst2 = "&L" OrElse sFirst2 = "&C" Then
        ElseIf sFirst2 = "&R" Then
        Else
            Me.m_footerString = "&L" + Me.m_footerString
        End If

        FooterBuffer = Encoding.UTF8.GetBytes(Me.m_footerString)
        Me.m_footer.Header = FooterBuffer

        WriteRecord = Me.m_footer.Serialize()

    End Function

    Public Sub AddText(ByVal sText As String)

        Dim iLoop As Short

        ' Doubles every ampersand so it prints as a literal instead of starting a code. Left keeps
        ' the text up to and including the & found, Mid repeats that &, and the search resumes two
        ' characters on, past the pair. Example: "A&B" becomes "A&&B".
        If sText = "" Then Exit Sub

        iLoop = 1
        Do
            iLoop = CType(InStr(iLoop, sText, "&"), Int16)
            If iLoop = 0 Then Exit Do
            sText = Left(sText, iLoop) & Mid(sText, iLoop)
            iLoop = CType(iLoop + 2, Int16)
        Loop

        Me.m_footerString = Me.m_footerString & sText

    End Sub

    Public Sub SetFont(ByVal fontName As String, Optional ByRef fontStyle As Enums.enumFontStyle = Enums.enumFontStyle.fsRegular)

        Dim sStyle As String

        ' Appends a quoted font name and style; Arial with fsBold appends &"Arial,Bold".
        Me.m_footerString = Me.m_footerString & "&" & Chr(34)
        Me.m_footerString = Me.m_footerString & fontName & ","

        Select Case fontStyle
            Case Enums.enumFontStyle.fsRegular
                sStyle = "Regular"
            Case Enums.enumFontStyle.fsBold
                sStyle = "Bold"
            Case Enums.enumFontStyle.fsItalic
                sStyle = "Italic"
            Case Enums.enumFontStyle.fsBoldItalic
                sStyle = "Bold Italic"
        End Select

        Me.m_footerString = Me.m_footerString & sStyle & Chr(34)

    End Sub

    Public Sub SetFontSize(ByVal fontSize As Short)
        ' The size follows the & as plain digits, so 12 appends &12.
        Me.m_footerString = Me.m_footerString & "&" & fontSize
    End Sub

    Public Sub StartLeftSection()
        Me.m_footerString = Me.m_footerString & "&L"
    End Sub

    Public Sub StartCenterSection()
        Me.m_footerString = Me.m_footerString & "&C"
    End Sub

    Public Sub StartRightSection()
        Me.m_footerString = Me.m_footerString & "&R"
    End Sub

    Public Sub AddPageNumber()
        Me.m_footerString = Me.m_footerString & "&P"
    End Sub

    Public Sub AddPageCount()
        Me.m_footerString = Me.m_footerString & "&N"
    End Sub

    Public Sub AddCurrentDate()
        Me.m_footerString = Me.m_footerString & "&D"
    End Sub

    Public Sub AddCurrentTime()
        Me.m_footerString = Me.m_footerString & "&T"
    End Sub

    Public Sub AddSheetName()
        Me.m_footerString = Me.m_footerString & "&A"
    End Sub

    Public Sub AddFileNameNoPath()
        Me.m_footerString = Me.m_footerString & "&F"
    End Sub

    Public Sub AddPathNoName()
        Me.m_footerString = Me.m_footerString & "&Z"
    End Sub

    Public Sub SetBoldOnOff()
        Me.m_footerString = Me.m_footerString & "&B"
    End Sub

    Public Sub SetItalicOnOff()
        Me.m_footerString = Me.m_footerString & "&I"
    End Sub

    Public Sub SetUnderlineOnOff()
        Me.m_footerString = Me.m_footerString & "&U"
    End Sub

    Public Sub SetDoubleUnderlineOnOff()
        Me.m_footerString = Me.m_footerString & "&E"
    End Sub

    Public Sub SetStrikeOutOnOff()
        Me.m_footerString = Me.m_footerString & "&S"
    End Sub

    Public Sub SetSuperScriptOutOnOff()
        Me.m_footerString = Me.m_footerString & "&X"
    End Sub

    Public Sub SetSubScriptOutOnOff()
        Me.m_footerString = Me.m_footerString & "&Y"
    End Sub

#End Region

End Class

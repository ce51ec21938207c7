' Builds a page header as one string of ampersand codes. Literal text goes in through AddText with
' its & characters doubled; section, field and font codes are appended by the other public methods
' in call order. WriteRecord puts a left-section code in front when the string lacks a section
' code, stores the UTF-8 bytes in the Excel8Records.Header record and serializes it.
Imports System.Runtime.InteropServices
Imports System.Text

<ProgIdAttribute("ExcelHeader_NET.ExcelHeader")> Public Class ExcelHeader

#Region "Variables"

    Private m_header As Excel8Records.Header
    ''' <summary>
    ''' Grows with each call; no method here shortens or resets it.
    ''' </summary>
    Private m_headerString As String

#End Region

#Region "Constructor & Destructor"

    Private Sub Class_Initialize_Renamed()
        Me.m_header = New Excel8Records.Header()
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        Me.m_header = Nothing
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Gives Nothing if nothing was ever appended. If the first two characters are not &amp;L,
    ''' &amp;C or &amp;R, &amp;L is prepended and kept in the field, so repeated calls do not stack
    ''' prefixes: "Total &amp;N" turns into "&amp;LTotal &amp;N".
    ''' </summary>
    Friend Function WriteRecord() As Byte()

        If Len(Me.m_headerString) = 0 Then Exit Function

        Dim sFirst2 As String
        sFirst2 = Left(Me.m_headerString, 2)

        If sFirst2 = "&L" OrElse sFirst2 = "&C" Then
        ElseIf sFirst2 = "&R" Then
        Else
            Me.m_headerString = "&L" + Me.m_headerString
        End If

        Dim HeaderBuffer() As Byte

        HeaderBuffer = Encoding.UTF8.GetBytes(Me.m_headerString)

        Me.m_header.Header_Renamed = HeaderBuffer

        WriteRecord = Me.m_header.Serialize()

    End Function

    Public Sub AddText(ByVal sText As String)

        Dim iLoop As Short

        ' Each & found is written twice: Left ends on the &, Mid starts on it again, and the next
        ' search starts two positions later so the new pair is skipped. "X&Y&Z" ends up as
        ' "X&&Y&&Z".
        If sText = "" Then Exit Sub

        iLoop = 1
        Do
            iLoop = CType(InStr(iLoop, sText, "&"), Int16)
            If iLoop = 0 Then Exit Do
            sText = Left(sText, iLoop) & Mid(sText, iLoop)
            iLoop = CType(iLoop + 2, Int16)
        Loop

        Me.m_headerString = Me.m_headerString & sText

    End Sub

    Public Sub SetFont(ByVal fontName As String, Optional ByRef fontStyle As Enums.enumFontStyle = Enums.enumFontStyle.fsRegular)

        Dim sStyle As String

        ' The font name and style go inside double quotes after &, separated by a comma; Times
        ' with fsItalic gives &"Times,Italic".
        Me.m_headerString = Me.m_headerString & "&" & Chr(34)
        Me.m_headerString = Me.m_headerString & fontName & ","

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

        Me.m_headerString = Me.m_headerString & sStyle & Chr(34)

    End Sub

    Public Sub SetFontSize(ByVal fontSize As Short)
        ' The number is appended right after &, so a size of 10 adds &10.
        Me.m_headerString = Me.m_headerString & "&" & fontSize
    End Sub

    Public Sub StartLeftSection()
        Me.m_headerString = Me.m_headerString & "&L"
    End Sub

    Public Sub StartCenterSection()
        Me.m_headerString = Me.m_headerString & "&C"
    End Sub

    Public Sub StartRightSection()
        Me.m_headerString = Me.m_headerString & "&R"
    End Sub

    Public Sub AddPageNumber()
        Me.m_headerString = Me.m_headerString & "&P"
    End Sub

    Public Sub AddPageCount()
        Me.m_headerString = Me.m_headerString & "&N"
    End Sub

    Public Sub AddCurrentDate()
        Me.m_headerString = Me.m_headerString & "&D"
    End Sub

    Public Sub AddCurrentTime()
        Me.m_headerString = Me.m_headerString & "&T"
    End Sub

    Public Sub AddSheetName()
        Me.m_headerString = Me.m_headerString & "&A"
    End Sub

    Public Sub AddFileNameNoPath()
        Me.m_headerString = Me.m_headerString & "&F"
    End Sub

    Public Sub AddPathNoName()
        Me.m_headerString = Me.m_headerString & "&Z"
    End Sub

    Public Sub SetBoldOnOff()
        Me.m_headerString = Me.m_headerString & "&B"
    End Sub

    Public Sub SetItalicOnOff()
        Me.m_headerString = Me.m_headerString & "&I"
    End Sub

    Public Sub SetUnderlineOnOff()
        Me.m_headerString = Me.m_headerString & "&U"
    End Sub

    Public Sub SetDoubleUnderlineOnOff()
        Me.m_headerString = Me.m_headerString & "&E"
    End Sub

    Public Sub SetStrikeOutOnOff()
        Me.m_headerString = Me.m_headerString & "&S"
    End Sub

    Public Sub SetSuperScriptOutOnOff()
        Me.m_headerString = Me.m_headerString & "&X"
    End Sub

    Public Sub SetSubScriptOutOnOff()
        Me.m_headerString = Me.m_headerString & "&Y"
    End Sub

#End Region

End Class

' Holds one font's settings and mirrors each change into an Excel8Records.Font record, which
' WriteRecord serializes to bytes. Each property keeps its own field for reading back. Its setter
' also writes the matching record field and sets m_fontUpdated, so a caller can tell a font that
' was changed from one left at the module defaults. Clone and Match work from those fields, so a
' caller can copy a font or find one with identical settings.
Imports System.Runtime.InteropServices

<ProgIdAttribute("ExcelFont_NET.ExcelFont")> Public Class ExcelFont

#Region "Variables"

    ''' <summary>
    ''' The record that gets serialized; the m_ fields below are the readable copies of what has
    ''' been written into it.
    ''' </summary>
    Private m_font As Excel8Records.Font
    Private m_fontname As String
    Private m_size As Short
    Private m_underline As Enums.enumFontUnderlineType
    Private m_colour As Enums.enumColours
    Private m_esc As Enums.enumFontEscapement
    Private m_family As Enums.enumFontFamily
    Private m_charset As Enums.enumFontCharacterSet
    Private m_bold As Boolean
    Private m_italic As Boolean
    Private m_struckout As Boolean
    ''' <summary>
    ''' Every public setter sets this and nothing here clears it; the constructor leaves it False
    ''' even though it fills in defaults.
    ''' </summary>
    Private m_fontUpdated As Boolean

#End Region

#Region "Constructor & Destructor"

    ''' <summary>
    ''' Seeds the record and the name, size and colour fields from the module-wide defaults. Weight
    ''' 400 keeps the record in step with m_bold, which starts False; the other fields keep their
    ''' type defaults.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        Me.m_font = New Excel8Records.Font()

        With Me.m_font
            .Bold_Weight = 400S
            .FontName = g_sDefautlFontName
            .Size = g_iDefaultFontSize
            .ColourIndex = g_iDefaultFontColour
        End With

        m_fontname = g_sDefautlFontName
        Me.m_size = g_iDefaultFontSize
        Me.m_colour = CType(g_iDefaultFontColour, Enums.enumColours)

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()

        Me.m_font = Nothing

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns the record as it stands after the latest setter calls.
    ''' </summary>
    Friend Function WriteRecord() As Byte()
        WriteRecord = Me.m_font.Serialize()
    End Function

    Friend ReadOnly Property FontUpdated() As Boolean
        Get
            FontUpdated = Me.m_fontUpdated
        End Get
    End Property

    Public Property CharacterSet() As Enums.enumFontCharacterSet
        Get
            CharacterSet = Me.m_charset
        End Get
        Set(ByVal Value As Enums.enumFontCharacterSet)
            Me.m_charset = Value
            m_font.Charset = CByte(Me.m_charset)
            Me.m_fontUpdated = True
        End Set
    End Property

    Public Property Bold() As Boolean
        Get
            Bold = Me.m_bold
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bold = Value

            ' Only two weights are used: 700 for bold and 400 for normal.
            If Me.m_bold Then
                m_font.Bold_Weight = 700S
            Else
                m_font.Bold_Weight = 400S
            End If

            Me.m_fontUpdated = True

        End Set
    End Property

    Public Property Colour() As Enums.enumColours
        Get
            Colour = Me.m_colour
        End Get
        Set(ByVal Value As Enums.enumColours)
            Me.m_colour = Value
            m_font.ColourIndex = CShort(Me.m_colour)
            Me.m_fontUpdated = True
        End Set
    End Property

    Public Property Escapement() As Enums.enumFontEscapement
        Get
            Escapement = Me.m_esc
        End Get
        Set(ByVal Value As Enums.enumFontEscapement)
            Me.m_esc = Value
            m_font.Escapement = CShort(Me.m_esc)
            Me.m_fontUpdated = True
        End Set
    End Property

    Public Property Family() As Enums.enumFontFamily
        Get
            Family = Me.m_family
        End Get
        Set(ByVal Value As Enums.enumFontFamily)
            Me.m_family = Value
            m_font.Family = CByte(Me.m_family)
            Me.m_fontUpdated = True
        End Set
    End Property

    Public Property Italic() As Boolean
        Get
            Italic = Me.m_italic
        End Get
        Set(ByVal Value As Boolean)
            Me.m_italic = Value

            ' Attributes is one value built from both flags: 2 for italic, 8 for struck out, 10
            ' for both, 0 for neither. Each setter reads the other flag, so setting one never
            ' clears the other; for example Struckout True then Italic True gives 10.
            If Value Then
                If Me.m_struckout Then
                    m_font.Attributes = 10S
                Else
                    m_font.Attributes = 2S
                End If
            Else
                'Plain
                If (Me.m_struckout) Then
                    m_font.Attributes = 8S
                Else
                    m_font.Attributes = 0S
                End If
            End If

            Me.m_fontUpdated = True
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = Me.m_fontname
        End Get
        Set(ByVal Value As String)
            Me.m_fontname = Value
            m_font.FontName = m_fontname
            Me.m_fontUpdated = True
        End Set
    End Property

    Public Property Size() As Short
        Get
            Size = Me.m_size
        End Get
        Set(ByVal Value As Short)
            Me.m_size = Value
            m_font.Size = Value
            Me.m_fontUpdated = True
        End Set
    End Property

    Public Property Struckout() As Boolean
        Get
            Struckout = Me.m_struckout
        End Get
        Set(ByVal Value As Boolean)
            Me.m_struckout = Value
            ' Mirrors the Italic setter with the roles swapped, so the two flags combine the same
            ' way whichever is set last.
            If Value Then
                If Me.m_italic Then
                    m_font.Attributes = 10S
                Else
                    m_font.Attributes = 8S
                End If
            Else
                If Me.m_italic Then
                    m_font.Attributes = 2S
                Else
                    m_font.Attributes = 0S
                End If
            End If
            Me.m_fontUpdated = True
        End Set
    End Property

    Public Property Underline() As Enums.enumFontUnderlineType
        Get
            Underline = Me.m_underline
        End Get
        Set(ByVal Value As Enums.enumFontUnderlineType)
            Me.m_underline = Value
            m_font.Underline = CByte(Me.m_underline)
            Me.m_fontUpdated = True
        End Set
    End Property

#End Region

#Region "Internal Methods"

    ''' <summary>
    ''' Copies through the public setters, so the new font's record is rebuilt field by field and
    ''' its FontUpdated is True. Setting Italic before Struckout still yields 10 for both, because
    ''' the Struckout setter reads the italic flag already set.
    ''' </summary>
    Friend Function Clone() As ExcelFont

        Dim NewFont As New ExcelFont()

        With NewFont
            .Bold = Me.m_bold
            .CharacterSet = Me.m_charset
            .Colour = Me.m_colour
            .Escapement = Me.m_esc
            .Family = Me.m_family
            .Italic = Me.m_italic
            .Name = Me.m_fontname
            .Size = Me.m_size
            .Struckout = Me.m_struckout
            .Underline = Me.m_underline
        End With

        Return NewFont

    End Function

    ''' <summary>
    ''' Returns at the first differing property with the Boolean default False, and reaches True
    ''' only when all ten properties match. The record itself and m_fontUpdated are not compared.
    ''' </summary>
    Friend Function Match(ByRef RHS As ExcelFont) As Boolean
        If Me.m_fontname <> RHS.Name Then Exit Function
        If Me.m_italic <> RHS.Italic Then Exit Function
        If Me.m_underline <> RHS.Underline Then Exit Function
        If Me.m_bold <> RHS.Bold Then Exit Function
        If Me.m_charset <> RHS.CharacterSet Then Exit Function
        If Me.m_colour <> RHS.Colour Then Exit Function
        If Me.m_esc <> RHS.Escapement Then Exit Function
        If Me.m_family <> RHS.Family Then Exit Function
        If Me.m_size <> RHS.Size Then Exit Function
        If Me.m_struckout <> RHS.Struckout Then Exit Function
        Match = True
    End Function

#End Region

End Class

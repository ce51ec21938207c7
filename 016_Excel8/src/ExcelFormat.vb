' Wraps one number-format string in an Excel8Records.Format_Renamed record. Setting the string or
' its index copies it into the record, so WriteRecord can serialize it. Match and Clone let a
' caller reuse an existing format that has the same string.
Imports System.Runtime.InteropServices

<ProgIdAttribute("ExcelFormat_NET.ExcelFormat")> Public Class ExcelFormat

#Region "Variables"

    Private m_format As Excel8Records.Format_Renamed
    Private m_formatString As String
    Private m_index As Short
    Private m_formatUpdated As Boolean

#End Region

#Region "Constructor & Destructor"

    Private Sub Class_Initialize_Renamed()
        Me.m_format = New Excel8Records.Format_Renamed()
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        Me.m_format = Nothing
    End Sub

#End Region

#Region "Methods"

    Friend Function Clone() As ExcelFormat

        Dim NewFormat As New ExcelFormat()

        With NewFormat
            .FormatString = Me.m_formatString
            .Index = Me.m_index
        End With

        Return NewFormat

    End Function

    Friend Function WriteRecord() As Byte()
        WriteRecord = Me.m_format.Serialize()
    End Function

    ''' <summary>
    ''' Compares only the format string, so formats with different indexes but equal strings match;
    ''' the early exit returns the Boolean default False.
    ''' </summary>
    Friend Function Match(ByRef RHS As ExcelFormat) As Boolean
        If Me.m_formatString <> RHS.FormatString Then Exit Function
        Match = True
    End Function

    ''' <summary>
    ''' Changing the index updates the record but does not set m_formatUpdated; only FormatString
    ''' does that.
    ''' </summary>
    Friend Property Index() As Short
        Get
            Index = Me.m_index
        End Get
        Set(ByVal Value As Short)
            Me.m_index = Value
            m_format.Index = Me.m_index
        End Set
    End Property

    Friend ReadOnly Property FormatUpdated() As Boolean
        Get
            FormatUpdated = Me.m_formatUpdated
        End Get
    End Property

    Property FormatString() As String
        Get
            FormatString = Me.m_formatString
        End Get
        Set(ByVal Value As String)
            Me.m_formatString = Value
            m_format.FormatString = Me.m_formatString
            Me.m_formatUpdated = True
        End Set
    End Property

#End Region

End Class

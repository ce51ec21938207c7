' Holds one column range's settings and turns them into a serialized column-info record.
' SetColumnStyle keeps the caller's 1-based range and style index for the read-only properties. It
' also copies them, with the width and hidden flag, into the inner record that WriteRecord
' serializes, so it must run before WriteRecord.
Imports Excel8Records

Friend Class ColInfo
    Private m_styleIdx As Short
    Private m_from As Short
    Private m_to As Short

    Private m_hidden As Boolean

    Private m_colInfo As Excel8Records.ColInfo
    Friend Function WriteRecord() As Byte()
        WriteRecord = Me.m_colInfo.Serialize
    End Function
    Friend ReadOnly Property FromColumn() As Short
        Get
            Return Me.m_from
        End Get
    End Property
    Friend ReadOnly Property ToColumn() As Short
        Get
            Return Me.m_to
        End Get
    End Property
    Friend ReadOnly Property StyleIndex() As Short
        Get
            Return Me.m_styleIdx
        End Get
    End Property

    Friend Sub SetColumnStyle(ByVal vFrom As Short, ByVal vTo As Short, ByVal vWidth As Short, ByVal iStyleIndex As Short, Optional ByVal hidden As Boolean = False)
        Me.m_from = vFrom
        Me.m_to = vTo
        Me.m_styleIdx = iStyleIndex
        With Me.m_colInfo
            .Hidden = hidden
            ' Callers pass 1-based column numbers while the record takes 0-based ones, so a range
            ' of 1 to 3 is stored as 0 to 2.
            .FirstColumn = vFrom - 1
            .LastColumn = vTo - 1
            .Width = vWidth
            .CellStyle = iStyleIndex
        End With
    End Sub
    Private Sub Class_Initialize_Renamed()
        Me.m_colInfo = New Excel8Records.ColInfo
    End Sub
    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        Me.m_colInfo = Nothing
    End Sub
End Class

' Wraps a DBCell record so that WriteRecord serializes the row offset and cell offsets last
' assigned. Those two setters write to both this object and the record. StreamOffset is kept only
' on the wrapper for callers to set and read back, and is not written into the record.
Imports Excel8Records

Friend Class DBCell
    Private m_dbcell As Excel8Records.DBCell
    Private m_rowOffset As Integer
    Private m_cellOffsets As Object
    Private m_streamOffset As Integer
    Public Function WriteRecord() As Byte()
        WriteRecord = Me.m_dbcell.Serialize
    End Function
    Public Property RowOffset() As Integer
        Get
            Return Me.m_rowOffset
        End Get
        Set(ByVal Value As Integer)
            Me.m_rowOffset = Value
            Me.m_dbcell.RowOffset = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object, so whatever is assigned goes to the record unchanged, with no checks here.
    ''' </summary>
    Public Property CellOffsets() As Object
        Get
            Return Me.m_cellOffsets
        End Get
        Set(ByVal Value As Object)
            Me.m_cellOffsets = Value
            Me.m_dbcell.CellOffsets = Value
        End Set
    End Property
    Public Property StreamOffset() As Integer
        Get
            Return Me.m_streamOffset
        End Get
        Set(ByVal Value As Integer)
            Me.m_streamOffset = Value
        End Set
    End Property
    Private Sub Class_Initialize_Renamed()
        Me.m_dbcell = New Excel8Records.DBCell
    End Sub
    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        Me.m_dbcell = Nothing
    End Sub
End Class

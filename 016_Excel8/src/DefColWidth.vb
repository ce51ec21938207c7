''' <summary>
''' Serializes a default-column-width record created in the constructor, and carries a StreamOffset
''' that callers set and read back but that is not written into the record.
''' </summary>
Friend Class DefColWidth
    Private m_def As Excel8Records.DefaultColWidth
    Private m_streamOffset As Integer
    Public Function WriteRecord() As Byte()
        WriteRecord = Me.m_def.Serialize
    End Function
    Public Property StreamOffset() As Integer
        Get
            Return Me.m_streamOffset
        End Get
        Set(ByVal Value As Integer)
            Me.m_streamOffset = Value
        End Set
    End Property
    Private Sub Class_Initialize_Renamed()
        Me.m_def = New Excel8Records.DefaultColWidth
    End Sub
    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        Me.m_def = Nothing
    End Sub
End Class

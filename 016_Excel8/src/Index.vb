''' <summary>
''' Wraps an Excel8Records.INdex record created in the constructor. Setters pass the first and last
''' used rows, the default-column record offset and the DB cell offsets into it, and WriteRecord
''' returns its bytes. LastRowUsed stores its input plus one, so a last used row of 9 is written as
''' 10. DBCellOffsets must be given an Integer array, because the setter casts it. StreamOffset
''' stays only in this object.
''' </summary>
Friend Class Index
	Private m_index As Excel8Records.INdex
	Private m_streamOffset As Integer
	Private m_DefColumnRecordOffset As Integer

	Private m_DBOffsets() As Integer

	Public Function WriteRecord() As Byte()
		WriteRecord = m_index.Serialize
	End Function

	Public Property StreamOffset() As Integer
		Get
			Return m_streamOffset
		End Get
		Set(ByVal oValue As Integer)
			m_streamOffset = oValue
		End Set
	End Property
	Public WriteOnly Property FirstRowUsed() As Integer
		Set(ByVal oValue As Integer)
			m_index.FirstRowIndex = oValue
		End Set
	End Property

	Public WriteOnly Property LastRowUsed() As Integer
		Set(ByVal oValue As Integer)
			m_index.LastRowIndex = oValue + 1
		End Set
	End Property
	Public Property DefColumnRecordOffset() As Integer
		Get
			Return m_DefColumnRecordOffset
		End Get
		Set(ByVal oValue As Integer)
			m_DefColumnRecordOffset = oValue
			m_index.DefColumnRecordOffset = oValue
		End Set
	End Property
	Public Property DBCellOffsets() As Object
		Get
			Return m_DBOffsets
		End Get
		Set(ByVal oValue As Object)
			m_DBOffsets = CType(oValue, Integer())
			m_index.DBCellOffsets = oValue
		End Set
	End Property

	Private Sub Class_Initialize_Renamed()
		m_index = New Excel8Records.INdex
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Private Sub Class_Terminate_Renamed()
		m_index = Nothing
	End Sub

End Class

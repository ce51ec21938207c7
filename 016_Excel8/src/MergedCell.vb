''' <summary>
''' Collects merged-cell ranges for an Excel8Records.MergedCells record. AddMergedCells takes
''' one-based bounds, subtracts one from each and clamps negatives to 0. For example, rows 1–3 and
''' columns 0–2 are stored as rows 0–2 and columns 0–1. The array starts with ten slots and grows by
''' ten when full. WriteRecord trims the array to the count, gives it to the record and returns the
''' bytes; if no range was added, it returns Nothing.
''' </summary>
Friend Class MergedCell
	Private m_merged As Excel8Records.MergedCells
	Private m_arrMergedCells() As Excel8Records.MergedCells.tMergedCells
	Private m_total As Short

	Friend Function WriteRecord() As Byte()
		If m_total > 0 Then
			ReDim Preserve m_arrMergedCells(m_total - 1)
			m_merged.MergedCells_Renamed = m_arrMergedCells
			WriteRecord = m_merged.Serialize
		End If
	End Function
	Friend Sub AddMergedCells(ByVal firstRow As Integer, ByVal lastRow As Integer, ByVal firstColumn As Short, ByVal lastColumn As Short)

		'	put the row/column 1 lower so that base 0 is used
		firstRow -= 1
		firstColumn -= 1
		lastRow -= 1
		lastColumn -= 1

		'	throws correct error in class cell
		If (firstRow < 0) Then firstRow = 0
		If (firstColumn < 0) Then firstColumn = 0
		If (lastRow < 0) Then lastRow = 0
		If (lastColumn < 0) Then lastColumn = 0

		If m_total >= UBound(m_arrMergedCells) + 1 Then ReDim Preserve m_arrMergedCells(UBound(m_arrMergedCells) + 10)

		m_total = CShort(m_total + 1)
		With m_arrMergedCells(m_total - 1)
			.mcFirstCol = firstColumn
			.mcFirstRow = firstRow
			.mcLastCol = lastColumn
			.mcLastRow = lastRow
		End With
	End Sub
	Friend ReadOnly Property Total() As Short
		Get
			Total = m_total
		End Get
	End Property

	Private Sub Class_Initialize_Renamed()
		m_merged = New Excel8Records.MergedCells
		ReDim m_arrMergedCells(9)
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Private Sub Class_Terminate_Renamed()
		m_merged = Nothing
		Erase m_arrMergedCells
	End Sub

End Class

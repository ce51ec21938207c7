' Holds a list of merged cell ranges and writes them as one or more records of up to 512 ranges
' each, concatenated into one byte array. Serialize computes the block count and total size, then
' SerializeBlock writes each block's header and 8-byte entries. The ranges, and the count
' Serialize relies on, come only through the MergedCells_Renamed setter.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("MergedCells_NET.MergedCells")> Public Class MergedCells
	
    Private Const ID As Short = &HE5s
    Private field_1_total As Short
	
	Private m_mergedCells() As tMergedCells
	
    Public Structure tMergedCells
        Dim mcFirstRow As Integer
        Dim mcLastRow As Integer
        Dim mcFirstCol As Short
        Dim mcLastCol As Short
    End Structure
    Public Function Serialize() As Byte()
        Dim a() As Byte = Nothing
        Dim i As Integer, j As Integer, L As Integer, k As Integer
        Dim Data() As Byte
		
		' With no ranges set, Serialize returns Nothing.
		If field_1_total = 0 Then Exit Function
		
        'Determine how many blocks
        i = Math.Ceiling(field_1_total / 512)
        ' Each block costs a 6-byte header plus 8 bytes per range. For example, 1030 ranges give 3
        ' blocks and 18 + 8240 = 8258 bytes, split as indexes 0–511, 512–1023 and 1024–1029.
        Dim lData As Integer = (6 * i) + (8 * field_1_total)
        ReDim Data(lData - 1)
		
		j = 0
		For k = 0 To (i - 1)
            L = Math.Min(((k + 1) * 512) - 1, field_1_total - 1)
            a = SerializeBlock(k * 512, L)
			a.CopyTo(Data, j)
			j = j + a.Length
		Next 
		Serialize = Data
    End Function
    Private Function SerializeBlock(ByVal iFrom As Integer, ByVal iTo As Integer) As Byte()
        Dim Data() As Byte
        Dim i As Integer
        Dim Length As Integer, lengthTotal As Integer
        Dim z As Integer
        Dim count As Integer = iTo - iFrom + 1

        If count = 0 Then Exit Function
        Length = 6 + (8 * count)
        ReDim Data(Length - 1)

        CopyMemoryArr(Data, 0, &HE5s, 2) ' ID
        lengthTotal = Length - 4
        CopyMemoryArr(Data, 2, lengthTotal, 2) ' Length
        CopyMemoryArr(Data, 4, count, 2) ' Count of MergedCells units in record

        i = 6
        For z = iFrom To iTo
            ' Rows are Integer fields but only two bytes of each are written.
            CopyMemoryArr(Data, i, m_mergedCells(z).mcFirstRow, 2)
            i = i + 2
            CopyMemoryArr(Data, i, m_mergedCells(z).mcLastRow, 2)
            i = i + 2
            CopyMemoryArr(Data, i, m_mergedCells(z).mcFirstCol, 2)
            i = i + 2
            CopyMemoryArr(Data, i, m_mergedCells(z).mcLastCol, 2)
            i = i + 2
        Next

        SerializeBlock = Data
    End Function

    Public Property MergedCells_Renamed() As tMergedCells()
        Get
            MergedCells_Renamed = m_mergedCells
        End Get
        Set(ByVal Value() As tMergedCells)
            ' An empty array is ignored, so the earlier ranges and count stay in place.
            If IsArrayEmpty(Value) Then Exit Property
            field_1_total = UBound(Value) + 1
            m_mergedCells = Value
        End Set
    End Property
End Class

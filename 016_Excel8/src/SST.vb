''' <summary>
''' Builds the shared-string table. AddString counts every call as one label cell, then searches the
''' stored strings in order. If an equal string is found, it returns that string's index; otherwise
''' it appends the string and returns its new index, growing the array by 100 when full. Adding "a",
''' "b", "a" returns 0, 1, 0, giving three label cells and two strings. WriteRecord passes the label
''' count, and the trimmed array when there is at least one string, to the Excel8Records.SST record
''' and returns its bytes.
''' </summary>
Friend Class SST
    Private m_sst As Excel8Records.SST
    Private m_LabelCells As Integer

    Private m_totalStrings As Integer
    Private m_arrStrings() As String

    Friend Function WriteRecord() As Byte()
        'write the length of every string added
        m_sst.TotalStringCells = m_LabelCells

        'write the strings themselves
        If m_totalStrings > 0 Then
            ReDim Preserve m_arrStrings(m_totalStrings - 1)
            m_sst.SharedStrings = m_arrStrings
        End If
        WriteRecord = m_sst.Serialize
    End Function

    Friend Function AddString(ByVal st As String) As Integer
        Dim i As Integer

        m_LabelCells = m_LabelCells + 1

        'find a return an existing string
        For i = 0 To m_totalStrings - 1
            If m_arrStrings(i) = st Then
                AddString = i
                'already exists
                Exit Function
            End If
        Next

        'else add the new string and return the number
        If m_totalStrings >= UBound(m_arrStrings) + 1 Then
            ReDim Preserve m_arrStrings(UBound(m_arrStrings) + 100)
        End If

        m_totalStrings = m_totalStrings + 1
        m_arrStrings(m_totalStrings - 1) = st
        AddString = m_totalStrings - 1
    End Function

    Private Sub Class_Initialize_Renamed()
        m_sst = New Excel8Records.SST
        ReDim m_arrStrings(99)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        m_sst = Nothing
    End Sub
End Class

''' <summary>
''' Keeps the workbook's ExcelWorksheet objects in a Visual Basic Collection keyed by each sheet's
''' SheetName. Item and Remove therefore accept either a one-based position or the sheet name, and
''' enumeration yields sheets in the order they were added. Because the name is the key, adding a
''' second sheet whose name is already present makes Collection.Add throw.
''' </summary>
Friend Class Worksheets
    Implements System.Collections.IEnumerable

    Private mCol As Collection

    Public Function Add(ByRef oWorksheet As ExcelWorksheet) As Object

        mCol.Add(oWorksheet, oWorksheet.SheetName, Nothing, Nothing)

    End Function

    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As ExcelWorksheet
        Get
            Item = CType(mCol.Item(vntIndexKey), ExcelWorksheet)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property

    Public Function [GetEnumerator]() As System.Collections.IEnumerator Implements _
                     System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator()
    End Function

    Public Sub Remove(ByRef vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Private Sub Class_Initialize_Renamed()
        'creates the collection when this class is created
        mCol = New Collection()
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'destroys collection when this class is terminated
        mCol = Nothing
    End Sub

End Class

' Keeps the list of sheet-range references, each a pair of first and last sheet indexes looked up
' by name through the owning ExcelWorkbook. WriteRecord serializes that list as an
' Excel8Records.ExternSheet record. AddEntry reuses a matching pair or appends a new one, and
' returns the pair's position as the index for that range. Workbook must be set before either
' interface method is called, since both look sheets up through it.
Imports MemoryManagement

Friend Class ExternSheet
    Implements Excel8Interface.IExternSheet

    Private m_extern As Excel8Records.ExternSheet

    ''' <summary>
    ''' Count of used entries in marrRefs; entries 0 to numRefs - 1 are valid.
    ''' </summary>
    Private numRefs As Short
    Private marrRefs() As Excel8Records.ExternSheet.tExternSheet

    Private pWorkbook As ExcelWorkbook

    Private Sub Class_Initialize_Renamed()
        Me.m_extern = New Excel8Records.ExternSheet()
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        Erase marrRefs
        Me.m_extern = Nothing
    End Sub

    Friend Function WriteRecord() As Byte()

        Me.m_extern.ExternSheets = Me.marrRefs

        Return Me.m_extern.Serialize()

    End Function

    Friend Property Workbook() As ExcelWorkbook
        Get
            Workbook = pWorkbook
        End Get
        Set(ByVal Value As ExcelWorkbook)
            pWorkbook = Value
        End Set
    End Property

    Private Sub Excel8Interface_IExternSheet_SheetNameToIndex(ByVal sSheetName As String, ByRef iSheetIndex As Short) Implements Excel8Interface.IExternSheet.SheetNameToIndex

        iSheetIndex = Me.Workbook.SheetIndexFromName(sSheetName)

    End Sub

    Private Function Excel8Interface_IExternSheet_AddEntry(ByVal fromSheet As String, ByVal toSheet As String) As Short Implements Excel8Interface.IExternSheet.AddEntry

        Dim firstSheetIdx As Short
        Dim lastSheetIdx As Short
        Dim Index As Short
        Dim idx As Integer

        firstSheetIdx = Me.Workbook.SheetIndexFromName(fromSheet)

        ' A lookup result of -1 means no sheet has that name; the user sees an error box and no
        ' entry is added.
        If firstSheetIdx = -1 Then
            MsgBox("Invalid Sheet Name", MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical, "Error")
            Exit Function
        End If

        ' An empty toSheet makes a one-sheet reference whose first and last index are the same.
        If toSheet = "" Then
            toSheet = fromSheet
            lastSheetIdx = firstSheetIdx
        Else
            lastSheetIdx = Me.Workbook.SheetIndexFromName(toSheet)
            If lastSheetIdx = -1 Then
                MsgBox("Invalid Sheet Name", MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical, "Error")
                Exit Function
            End If
        End If

        ' The array grows before the search so that slot numRefs is ready for a new pair. When a
        ' match is found, the array is trimmed back so no spare slot is left.
        If Me.numRefs = 0 Then
            ReDim Me.marrRefs(0)
        Else
            ReDim Preserve Me.marrRefs(Me.numRefs)
        End If

        ' Example: with entries (0,0) and (1,2), a request for sheets 1 to 2 returns 1, while a
        ' request for 0 to 1 is stored in slot 2 and returns 2.
        For idx = 0 To Me.numRefs - 1
            If Me.marrRefs(idx).tFirstSheet = firstSheetIdx And Me.marrRefs(idx).tLastSheet = lastSheetIdx Then
                ReDim Preserve Me.marrRefs(Me.numRefs - 1)
                Excel8Interface_IExternSheet_AddEntry = CShort(idx)
                Exit Function
            End If
        Next

        idx = Me.numRefs
        'make a new one
        Me.marrRefs(idx).tIndex = 0
        Me.marrRefs(idx).tFirstSheet = firstSheetIdx
        Me.marrRefs(idx).tLastSheet = lastSheetIdx
        Index = Me.numRefs
        Me.numRefs = CType(Me.numRefs + 1, Int16)

        Excel8Interface_IExternSheet_AddEntry = Index

    End Function

End Class

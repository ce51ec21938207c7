''' <summary>
''' Wraps an Excel8Records.BoundSheet record created in the constructor. SheetName, SheetOffset and
''' Visible pass their values into it, and WriteRecord returns its serialized bytes. SheetName also
''' keeps a local copy so it can be read back. StreamOffset is stored only in this object and never
''' reaches the record, so the record's stream position changes only through SheetOffset.
''' </summary>
Friend Class Boundsheet
Enum bsVisibility
bsVisible = 0
        bsHidden = 1
    End Enum

Private m_byteOffset As Integer
Private m_boundSheet As Excel8Records.BoundSheet
Private m_sheetname As String

Public Function WriteRecord() As Byte()
WriteRecord = m_boundSheet.Serialize
End Function

Public WriteOnly Property SheetOffset() As Integer
Set(ByVal oValue As Integer)
m_boundSheet.StreamPosition = oValue
End Set
End Property

Public Property SheetName() As String
Get
SheetName = m_sheetname
End Get
Set(ByVal oValue As String)
m_sheetname = oValue
m_boundSheet.SheetName = m_sheetname
End Set
End Property

Public WriteOnly Property Visible() As Boundsheet.bsVisibility
Set(ByVal Value As Boundsheet.bsVisibility)
If Value Then
	m_boundSheet.Visible = 0
Else
	m_boundSheet.Visible = 1
End If
End Set
End Property

Public Property StreamOffset() As Integer
Get
Return m_byteOffset
End Get
Set(ByVal oValue As Integer)
m_byteOffset = oValue
End Set
End Property
Private Sub Class_Initialize_Renamed()
m_boundSheet = New Excel8Records.BoundSheet
End Sub
Public Sub New()
MyBase.New()
Class_Initialize_Renamed()
End Sub

Private Sub Class_Terminate_Renamed()
m_boundSheet = Nothing

End Sub

End Class

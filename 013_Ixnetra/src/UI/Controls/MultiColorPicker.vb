Imports System.ComponentModel
Imports Ixnetra.UI

Namespace UI.Controls
''' <summary>
''' Shows one label and one ColorPicker for each ListDictionary entry. The key text becomes the
''' label, and the value must be a Color.
''' </summary>
Public Class MultiColorPicker

  Private _title As String = String.Empty

#Region "Title"

  <BrowsableAttribute(True)> _
  Overrides Property Text() As String
    Get
      Return _title
    End Get
    Set(ByVal Value As String)
      _title = Value
    End Set
  End Property

#End Region

  ''' <summary>
  ''' The getter builds a new dictionary from the pickers, keyed by picker name. It falls back to
  ''' the stored list when there are no pickers. The setter replaces the list and rebuilds the rows.
  ''' </summary>
  Public Property List() As System.Collections.Specialized.ListDictionary
    Get
      Return GetChanges()
    End Get
    Set(ByVal Value As System.Collections.Specialized.ListDictionary)
      _List = Value
      Generate()
    End Set
  End Property

  ''' <summary>
  ''' This empties the referenced dictionary, which may belong to the caller, and does not rebuild
  ''' the rows.
  ''' </summary>
  Public Sub Clear()
    _List.Clear()
  End Sub

  Dim _List As New System.Collections.Specialized.ListDictionary

  Public Sub New()
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub
  Public Sub New(ByVal List As System.Collections.Specialized.ListDictionary)
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    _List = List

  End Sub

  Public Sub Generate()
    If _List Is Nothing Then Throw New Exception("No list loaded")
    lblName1.Visible = False
    pck1.Visible = False
    Dim i As Integer = 0
    ' This also removes the template lblName1 and pck1. After this they only supply positions and
    ' widths.
    Dim old(panel1.Controls.Count - 1) As System.Windows.Forms.Control
    panel1.Controls.CopyTo(old, 0)
    panel1.Controls.Clear()
    For Each c As System.Windows.Forms.Control In old
      If c IsNot lblName1 AndAlso c IsNot pck1 Then c.Dispose()
    Next
    For Each k As System.Collections.DictionaryEntry In _List
      Dim lbl As New Label
      lbl.Top = lblName1.Top + 20 * i
      lbl.Left = lblName1.Left
      lbl.Width = lblName1.Width
      lbl.Height = 15
      lbl.Text = k.Key.ToString
      lbl.Name = "l" & i.ToString
      lbl.Visible = True

      Dim g As Graphics = Me.CreateGraphics
      Dim s As SizeF = g.MeasureString(lbl.Text, lbl.Font)
      g.Dispose()

      ' r is the number of lines the key needs at the label width. The label grows to r × 15 px
      ' and the next row moves down r × 20 px. Example: text measuring 250 px in a 100 px label
      ' gives r = 3, a height of 45 and an offset of 60. An empty key or a zero-width label still
      ' takes one row.
      Dim r As Integer = 1
      If lbl.Width > 0 Then r = System.Math.Max(1, CInt(System.Math.Ceiling(s.Width / lbl.Width)))
      If r > 1 Then
        lbl.Height = lbl.Height * r
      End If

      panel1.Controls.Add(lbl)

      Dim cp As New ColorPicker
      cp.Top = pck1.Top + 20 * i
      cp.Left = pck1.Left
      cp.Color = CType(k.Value, System.Drawing.Color)
      ' GetChanges reads keys from picker names. Keys with the same text keep only the first
      ' picker.
      cp.Name = lbl.Text
      cp.Visible = True
      panel1.Controls.Add(cp)

      i += r
    Next
    Invalidate()
  End Sub

  Private Function GetChanges() As System.Collections.Specialized.ListDictionary
    Dim ld As New System.Collections.Specialized.ListDictionary
    For Each c As System.Windows.Forms.Control In panel1.Controls
      If TypeOf c Is ColorPicker AndAlso c.Name <> "pck1" AndAlso Not ld.Contains(c.Name) Then
        ld.Add(c.Name, CType(c, ColorPicker).Color)
      End If
    Next
    ' A nonzero Count is treated as True.
    If ld.Count Then Return ld Else Return _List
  End Function

  Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
    Reposition()
    MyBase.OnResize(e)
  End Sub

  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    Reposition()
    MyBase.OnLoad(e)
  End Sub

  ''' <summary>
  ''' Every resize and the load rebuild all rows, so a list must already be set.
  ''' </summary>
  Private Sub Reposition()
    lblName1.Width = Width - pck1.Width - 40
    pck1.Left = lblName1.Width + lblName1.Left
    Generate()
  End Sub
End Class
End Namespace

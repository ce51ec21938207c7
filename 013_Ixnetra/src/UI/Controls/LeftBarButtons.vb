' A user control with one event, ButtonClicked, which hands the clicked Button to listeners.
' button3_Click raises it.
Imports System.Drawing
Imports System.Windows.Forms


Namespace UI.Controls
Public Class LeftBarButtons

#Region "Deleg y Eventos"
  Public Event ButtonClicked As ButtonClickedDelegate
#End Region

  Public Sub New()
    MyBase.New()

    'Llamada requerida por el Diseñador de Windows Forms.
    InitializeComponent()

  End Sub

    Private Sub treeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)

    End Sub

    Private Sub panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    Delegate Sub ButtonClickedDelegate(ByVal b As System.Windows.Forms.Button)
    ''' <summary>
    ''' The sender is cast to Button, so this handler raises InvalidCastException if it is wired to
    ''' any other control.
    ''' </summary>
    Private Sub button3_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ButtonClicked(CType(sender, Button))
    End Sub
End Class
End Namespace

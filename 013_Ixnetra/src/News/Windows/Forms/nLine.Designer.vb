Imports System.Drawing
Imports System.Windows.Forms

Namespace News.Windows.Forms
Partial Class nLine
    Inherits System.Windows.Forms.Control

    Private Sub InitializeComponent()
        SuspendLayout()
        BackColor = SystemColors.Window
        Name = "nTextbox"
        Size = New Size(150, 60)
        ResumeLayout(False)
    End Sub
End Class
End Namespace

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace News.Windows.Forms
Partial Class nButton
    Inherits System.Windows.Forms.Control

    '<!-- Controls -->
    Private A1 As PictureBox
    Private B1 As PictureBox
    Private C1 As PictureBox
    Private A2 As PictureBox
    Private A3 As PictureBox
    Private C3 As PictureBox
    Private B3 As PictureBox
    Private C2 As PictureBox

    '<!-- Components -->
    Private Components As Container = Nothing

    '<!-- Dispose -->
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Components IsNot Nothing Then
                Components.Dispose()
            End If
        End If

        MyBase.Dispose(Disposing)
    End Sub

    '<!-- Initialize/Insert Components -->
    Private Sub InitializeComponent()
        A1 = New PictureBox() : B1 = New PictureBox() : A3 = New PictureBox()
        C1 = New PictureBox() : C3 = New PictureBox() : B3 = New PictureBox()
        C2 = New PictureBox() : A2 = New PictureBox()
        SuspendLayout()

        '
        'A1
        '
        A1.Location = New Point(0, 0)
        A1.Name = "A1"
        A1.Size = New Size(4, 4)
        A1.TabIndex = 0
        A1.TabStop = False
        '
        'B1
        '
        B1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        B1.Location = New Point(-50, 0)
        B1.Name = "B1"
        B1.Size = New Size(216, 4)
        B1.SizeMode = PictureBoxSizeMode.StretchImage
        B1.TabIndex = 1
        B1.TabStop = False
        '
        'A3
        '
        A3.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        A3.Location = New Point(0, 18)
        A3.Name = "A3"
        A3.Size = New Size(4, 4)
        A3.TabIndex = 2
        A3.TabStop = False
        '
        'C1
        '
        C1.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        C1.Location = New Point(66, 0)
        C1.Name = "C1"
        C1.Size = New Size(4, 4)
        C1.TabIndex = 3
        C1.TabStop = False
        '
        'C3
        '
        C3.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        C3.Location = New Point(66, 18)
        C3.Name = "C3"
        C3.Size = New Size(4, 4)
        C3.TabIndex = 4
        C3.TabStop = False
        '
        'B3
        '
        B3.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        B3.Location = New Point(-50, 18)
        B3.Name = "B3"
        B3.Size = New Size(216, 4)
        B3.SizeMode = PictureBoxSizeMode.StretchImage
        B3.TabIndex = 5
        B3.TabStop = False
        '
        'C2
        '
        C2.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
        C2.Location = New Point(66, -50)
        C2.Name = "C2"
        C2.Size = New Size(4, 1482)
        C2.SizeMode = PictureBoxSizeMode.StretchImage
        C2.TabIndex = 6
        C2.TabStop = False
        '
        'A2
        '
        A2.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        A2.Location = New Point(0, -50)
        A2.Name = "A2"
        A2.Size = New Size(4, 132)
        A2.SizeMode = PictureBoxSizeMode.StretchImage
        A2.TabIndex = 7
        A2.TabStop = False
        '
        'nButton
        '
        BackColor = Paleta.CaraBoton
        Controls.Add(C3)
        Controls.Add(C1)
        Controls.Add(A3)
        Controls.Add(A1)
        Controls.Add(B1)
        Controls.Add(A2)
        Controls.Add(B3)
        Controls.Add(C2)
        Name = "nButton"
        Size = New Size(70, 22)
        Pushed = False
        ResumeLayout(False)
    End Sub
End Class
End Namespace

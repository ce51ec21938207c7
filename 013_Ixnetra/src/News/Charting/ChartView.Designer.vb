Namespace News.Charting
    Partial Public Class ChartView

        ''' <summary>
        ''' Required designer variable.
        ''' </summary>
        Private components As System.ComponentModel.Container = Nothing

        ''' <summary>
        ''' Clean up any resources being used
        ''' </summary>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If (components IsNot Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub


        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        Private Sub InitializeComponent()
            SuspendLayout()
            ' 
            ' ChartView
            ' 
            Name = "ChartView"
            Size = New System.Drawing.Size(536, 376)
            AddHandler Resize, AddressOf ChartView_Resize
            AddHandler Load, AddressOf ChartView_Load
            ResumeLayout(False)

        End Sub

    End Class
End Namespace

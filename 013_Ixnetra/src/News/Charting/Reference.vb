' Wraps one Hashtable of references; the setter replaces the whole table object instead of merging
' entries.
Namespace News.Charting
Public Class Reference

    Private _references As New Hashtable

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property References() As Hashtable
        Get
            Return _references
        End Get
        Set(ByVal Value As Hashtable)
            _references = Value

        End Set
    End Property

End Class
End Namespace

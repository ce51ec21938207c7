' Gives a data point the extra IsExplode flag. Each shorter constructor fills in one missing part
' (name Nothing, value 0, color Black, IsExplode False) and forwards to the next, ending at the
' full constructor. The full constructor passes name, value and color to DataPoint.
Namespace News.Charting
Public Class PieDataPoint
    Inherits DataPoint
    Public Sub New(ByVal name As String)
        Me.New(name, 0.0F)
    End Sub

    Public Sub New(ByVal value As Single)
        Me.New(Nothing, value)
    End Sub

    Public Sub New(ByVal name As String, ByVal value As Single)
        Me.New(name, value, Color.Black)
    End Sub

    Public Sub New(ByVal name As String, ByVal value As Single, ByVal color As Color)
        Me.New(name, value, color, False)
    End Sub

    Public Sub New(ByVal name As String, ByVal value As Single, ByVal color As Color, ByVal isExplode As Boolean)
        MyBase.New(name, value, color)
        m_isExplode = isExplode
    End Sub

    Private m_isExplode As Boolean
    Public Property IsExplode() As Boolean
        Get
            Return m_isExplode
        End Get
        Set(ByVal Value As Boolean)
            m_isExplode = Value
        End Set
    End Property
End Class
End Namespace

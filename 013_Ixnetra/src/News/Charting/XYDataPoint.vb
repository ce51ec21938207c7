' An XY point with coordinates fixed at construction and readable but not writable; the base
' DataPoint gets an empty name.
Option Strict On
Namespace News.Charting
Public Class XYDataPoint
    Inherits DataPoint

    Private m_y As Single
    Private m_x As Single
    Public Sub New(ByVal x As Single, ByVal y As Single)
        MyBase.New("")
        m_x = x
        m_y = y
    End Sub

    Public ReadOnly Property X() As Single
        Get
            Return m_x
        End Get
    End Property

    Public ReadOnly Property Y() As Single
        Get
            Return m_y
        End Get
    End Property
End Class
End Namespace

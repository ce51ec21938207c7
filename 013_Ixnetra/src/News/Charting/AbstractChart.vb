' Defines a chart data point record and a simple four-sided margin holder. A DataPoint carries a
' name, a numeric value and either a fill color or a brush. Each shorter constructor funnels into
' the brush constructor, so those points get a null brush and, unless a color is passed, black.
Imports Ixnetra.UI.Controls

Namespace News.Charting


#Region "DataSource"


    Public Class DataPoint
#Region "Member Variables"
        Private m_name As String
        Private m_value As Single
        Private m_brush As Brush
        Private m_color As Color
        Private m_outlineColor As Color
#End Region

#Region "Constructors"
        ''' <summary>
        ''' A name-only point ends up with value 0 and color black through the constructor chain.
        ''' </summary>
        Public Sub New(ByVal name As String)
            Me.New(name, 0F)
        End Sub

        Public Sub New(ByVal value As Single)
            Me.New(Nothing, value)
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Single)
            Me.New(name, value, Color.Black)
        End Sub

        ''' <summary>
        ''' Delegates with a null brush, then replaces the black set there with the given color.
        ''' Only this path sets the outline to Transparent; the brush constructor leaves it as the
        ''' default empty Color.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal value As Single, ByVal color As Color)
            Me.New(name, value, CType(Nothing, Brush))
            m_color = color
            m_outlineColor = Color.Transparent
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Single, ByVal brush As Brush)
            m_name = name
            m_value = value
            m_brush = brush
            m_color = Color.Black
        End Sub
#End Region

#Region "Properties"
        Public Property Color() As Color
            Get
                Return m_color
            End Get
            Set(ByVal Value As Color)
                m_color = Value
            End Set
        End Property

        Public ReadOnly Property OutlineColor() As Color
            Get
                Return m_outlineColor
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_name
            End Get
        End Property

        Public Property Value() As Single
            Get
                Return m_value
            End Get
            Set(ByVal value As Single)
                m_value = value
            End Set
        End Property

        Public ReadOnly Property Brush() As Brush
            Get
                Return m_brush
            End Get
        End Property
#End Region
    End Class
#End Region

#Region "Misc"
    Public Class Insets
        Public Top As Integer
        Public Bottom As Integer
        Public Left As Integer
        Public Right As Integer

        ''' <summary>
        ''' Parameter order is top, left, bottom, right, which differs from the field order. For
        ''' example, New Insets(5, 10, 15, 20) gives Top=5, Left=10, Bottom=15, Right=20.
        ''' </summary>
        Public Sub New(ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer)
            Me.Top = top
            Me.Bottom = bottom
            Me.Left = left
            Me.Right = right
        End Sub
    End Class
#End Region
End Namespace

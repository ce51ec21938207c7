' Abstract base for pie-style charts. It passes the width and height to the base chart as a Size
' and keeps front and top color styles for subclasses to use when they draw.
Namespace News.Charting

	Public MustInherit Class PieStyle
		Inherits AbstractChart

		Private m_FrontSide As ColorStyle
		Private m_TopBarStyle As ColorStyle

		Protected MustOverride Overrides Sub drawChart(ByVal g As Graphics, ByVal bound As Rectangle)

		Public Property FrontStyle() As ColorStyle
			Get
				Return m_FrontSide
			End Get
			Set(ByVal value As ColorStyle)
				m_FrontSide = value
			End Set
		End Property

		Public Property TopStyle() As ColorStyle
			Get
				Return m_TopBarStyle
			End Get
			Set(ByVal value As ColorStyle)
				m_TopBarStyle = value
			End Set
		End Property

		Public Sub New(ByVal width As Integer, ByVal height As Integer)
			MyBase.New(New Size(width, height))
		End Sub

	End Class
End Namespace

Namespace UI.Controls.Grid

    ''' <summary>
    ''' How a cell looks: its Format (font, colours, alignment, number settings, border, traffic
    ''' lights). A cell without visual properties paints with the grid's font and plain colours.
    ''' </summary>
    <Serializable()> _
    Public Class CellVisualProperties
        Implements ICloneable

        Private m_Format As Format = New Format

        Public Property Format() As Format
            Get
                Return m_Format
            End Get
            Set(ByVal Value As Format)
                m_Format = Value
            End Set
        End Property

        ''' <summary>
        ''' The copy gets its own Format clone, so changing it leaves the original alone.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim p As New CellVisualProperties
            If Not m_Format Is Nothing Then
                p.m_Format = m_Format.Clone()
            Else
                p.m_Format = Nothing
            End If
            Return p
        End Function
    End Class

    ''' <summary>
    ''' Visual properties by position (a tuple index of a pivot axis). Only the positions that were
    ''' given one are stored, so a long axis costs nothing until it is formatted; any other
    ''' position reads as Nothing.
    ''' </summary>
    <Serializable()> _
    Public Class VirtualCellVisualPropertiesArray
        Private m_Items As Hashtable = New Hashtable
        Private m_Length As Integer

        Public Sub New(ByVal p_Length As Integer)
            m_Length = p_Length
        End Sub

        Public ReadOnly Property Length() As Integer
            Get
                Return m_Length
            End Get
        End Property

        ''' <summary>
        ''' A position outside 0 to Length - 1 throws, like an array.
        ''' </summary>
        Default Public Property Item(ByVal p_Index As Integer) As CellVisualProperties
            Get
                CheckIndex(p_Index)
                Return CType(m_Items(p_Index), CellVisualProperties)
            End Get
            Set(ByVal Value As CellVisualProperties)
                CheckIndex(p_Index)
                If Value Is Nothing Then
                    m_Items.Remove(p_Index)
                Else
                    m_Items(p_Index) = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Changes the length; positions past the new end are dropped, the others are kept.
        ''' </summary>
        Public Sub [Redim](ByVal p_Length As Integer)
            Dim keys As New ArrayList(m_Items.Keys)
            For Each k As Integer In keys
                If k >= p_Length Then m_Items.Remove(k)
            Next
            m_Length = p_Length
        End Sub

        Private Sub CheckIndex(ByVal p_Index As Integer)
            If p_Index < 0 OrElse p_Index >= m_Length Then
                Throw New IndexOutOfRangeException
            End If
        End Sub
    End Class

End Namespace

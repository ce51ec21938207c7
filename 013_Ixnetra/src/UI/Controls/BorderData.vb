' Border settings kept in the Values and IsNull arrays from PropertyBasedObject: a color, four
' Integer and four DashStyle values for top, bottom, left and right, and a use-same flag. Each
' BorderProperties member is one array slot. Every setter stores its value and clears that slot's
' null flag, and each IsNull property reads the flag, so callers can tell a default from an
' explicit choice. Initialize writes the defaults and marks every slot null; the constructor and
' Clear both call it.
Imports Ixnetra.UI.Controls
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace UI.Controls
  ''' <summary>
  ''' Container class for the border data
  ''' </summary>
  <Serializable()> _
  Public Class BorderData
    Inherits PropertyBasedObject
    ''' <summary>
    ''' Ten slots, one per BorderProperties member. A new member needs this raised as well, or its
    ''' index falls outside the arrays.
    ''' </summary>
    Protected Const MAX_ITEMS As Integer = 10

#Region "Control Logic Properties"

    'Properties declaration
    Public Sub New()
      ' MAX_ITEMS - 1 gives arrays of indexes 0 to 9. They must exist before Initialize writes
      ' into them.
      ReDim Values(MAX_ITEMS - 1)
      ReDim IsNull(MAX_ITEMS - 1)
      Initialize()
    End Sub

    Public ReadOnly Property ColorToString() As String
      Get
        ' Returns Color's ToString text, for example Color [Black] for the default.
        Return Me.Color.ToString
      End Get
    End Property

    Public Property Color() As System.Drawing.Color
      Get
        ' Returns the stored value even while ColorIsNull is True, so after Initialize it yields
        ' Black. Check ColorIsNull to detect an unset color.
        Return CType(Values(BorderProperties._color), Color)
      End Get
      Set(ByVal Value As System.Drawing.Color)
        ' Assigning marks the slot as set even when the value equals the default.
        Values(BorderProperties._color) = Value
        IsNull(BorderProperties._color) = False
      End Set
    End Property

    Public ReadOnly Property ColorIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._color)
      End Get
    End Property


    Public Property Top() As Integer
      Get
        ' Reads 0 while TopIsNull is True. The same holds for Bottom, Left and Right.
        Return CType(Values(BorderProperties._top), Integer)
      End Get
      Set(ByVal Value As Integer)
        Values(BorderProperties._top) = Value
        IsNull(BorderProperties._top) = False
      End Set
    End Property

    Public ReadOnly Property TopIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._top)
      End Get
    End Property

    Public Property Bottom() As Integer
      Get
        Return CType(Values(BorderProperties._bottom), Integer)
      End Get
      Set(ByVal Value As Integer)
        Values(BorderProperties._bottom) = Value
        IsNull(BorderProperties._bottom) = False
      End Set
    End Property

    Public ReadOnly Property BottomIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._bottom)
      End Get
    End Property


    Public Property Left() As Integer
      Get
        Return CType(Values(BorderProperties._left), Integer)
      End Get
      Set(ByVal Value As Integer)
        Values(BorderProperties._left) = Value
        IsNull(BorderProperties._left) = False
      End Set
    End Property

    Public ReadOnly Property LeftIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._left)
      End Get
    End Property


    Public Property Right() As Integer
      Get
        Return CType(Values(BorderProperties._right), Integer)
      End Get
      Set(ByVal Value As Integer)
        Values(BorderProperties._right) = Value
        IsNull(BorderProperties._right) = False
      End Set
    End Property

    Public ReadOnly Property RightIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._right)
      End Get
    End Property

    Public Property TopStyle() As DashStyle
      Get
        ' An unset style holds DashStyle.Custom, which BorderComboBox.Populate never offers.
        Return CType(Values(BorderProperties._topStyle), DashStyle)
      End Get
      Set(ByVal Value As DashStyle)
        Values(BorderProperties._topStyle) = Value
        IsNull(BorderProperties._topStyle) = False
      End Set
    End Property

    Public ReadOnly Property TopStyleIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._topStyle)
      End Get
    End Property


    Public Property BottomStyle() As DashStyle
      Get
        Return CType(Values(BorderProperties._bottomStyle), DashStyle)
      End Get
      Set(ByVal Value As DashStyle)
        Values(BorderProperties._bottomStyle) = Value
        IsNull(BorderProperties._bottomStyle) = False
      End Set
    End Property

    Public ReadOnly Property BottomStyleIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._bottomStyle)
      End Get
    End Property

    Public Property LeftStyle() As DashStyle
      Get
        Return CType(Values(BorderProperties._leftStyle), DashStyle)
      End Get
      Set(ByVal Value As DashStyle)
        Values(BorderProperties._leftStyle) = Value
        IsNull(BorderProperties._leftStyle) = False
      End Set
    End Property

    Public ReadOnly Property LeftStyleIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._leftStyle)
      End Get
    End Property

    Public Property RightStyle() As DashStyle
      Get
        RETURN CType(Values(BorderProperties._rightStyle), DashStyle)
      End Get
      Set(ByVal Value As DashStyle)
        Values(BorderProperties._rightStyle) = Value
        IsNull(BorderProperties._rightStyle) = False
      End Set
    End Property

    Public ReadOnly Property RightStyleIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._rightStyle)
      End Get
    End Property

#End Region

#Region "Private Functionality"

    ''' <summary>
    ''' Flags are reset before the defaults are written. Afterward every slot reads as null,
    ''' whatever it held, with values Black, 0, Custom and False.
    ''' </summary>
    Private Sub Initialize()
      Dim i As Integer
      For i = 0 To MAX_ITEMS - 1
        IsNull(i) = True
      Next
      Values(BorderProperties._color) = Color.Black
      Values(BorderProperties._top) = 0
      Values(BorderProperties._bottom) = 0
      Values(BorderProperties._left) = 0
      Values(BorderProperties._right) = 0
      Values(BorderProperties._topStyle) = DashStyle.Custom
      Values(BorderProperties._rightStyle) = DashStyle.Custom
      Values(BorderProperties._bottomStyle) = DashStyle.Custom
      Values(BorderProperties._leftStyle) = DashStyle.Custom
      Values(BorderProperties._useSame) = False
    End Sub

#End Region

#Region "Public Shared"

    ''' <summary>
    ''' Resets the object so that all values are null
    ''' </summary>
    Public Sub Clear()
      ' Values are not emptied but set back to their defaults, and every IsNull flag becomes True.
      Initialize()
    End Sub

    ''' <summary>
    ''' Member order fixes each slot's array index, from 0 for _color to 9 for _useSame. Reordering
    ''' moves where copied or serialized values land.
    ''' </summary>
    Protected Enum BorderProperties As Integer
      _color
      _top
      _bottom
      _left
      _right
      _topStyle
      _bottomStyle
      _leftStyle
      _rightStyle
      _useSame
    End Enum
#End Region

    Public Property UseSame() As Boolean
      Get
        Return CType(Values(BorderProperties._useSame), Boolean)
      End Get
      Set(ByVal value As Boolean)
        Values(BorderProperties._useSame) = value
        IsNull(BorderProperties._useSame) = False
      End Set
    End Property

    Public ReadOnly Property UseSameIsNull() As Boolean
      Get
        Return IsNull(BorderProperties._useSame)
      End Get
    End Property

  End Class

End Namespace

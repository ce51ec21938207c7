' BorderData with an extra IsConflicted flag for each slot, indexed by the same BorderProperties
' members. PropertyBasedObject.CopyTo sets a flag when copying into this object overwrites a
' non-null value with a different value, and the IsConflicted properties read those flags.
Namespace UI.Controls
<Serializable()> _
  Public Class BorderDataFull
    Inherits BorderData

    ''' <summary>
    ''' Sized from MAX_ITEMS - 1, so it has the same ten slots as Values and IsNull. Flags start
    ''' False. Clear resets only the inherited arrays, so a flag stays True once set. Clone returns
    ''' a plain BorderData without these flags.
    ''' </summary>
    Friend IsConflicted(MAX_ITEMS - 1) As Boolean
    Public Sub New()
      MyBase.New()
    End Sub

    Public ReadOnly Property ColorIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._color)
      End Get
    End Property
    Public ReadOnly Property TopIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._top)
      End Get
    End Property
    Public ReadOnly Property LeftIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._left)
      End Get
    End Property
    Public ReadOnly Property RightIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._right)
      End Get
    End Property
    Public ReadOnly Property BottomIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._bottom)
      End Get
    End Property

    Public ReadOnly Property TopStyleIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._topStyle)
      End Get
    End Property
    Public ReadOnly Property LeftStyleIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._leftStyle)
      End Get
    End Property
    Public ReadOnly Property RightStyleIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._rightStyle)
      End Get
    End Property
    Public ReadOnly Property BottomStyleIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._bottomStyle)
      End Get
    End Property
    Public ReadOnly Property UseSameIsConflicted() As Boolean
      Get
        Return IsConflicted(BorderData.BorderProperties._useSame)
      End Get
    End Property
  End Class

End Namespace

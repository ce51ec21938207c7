' Keeps ten display settings for one object: two integer selections, two double values, and text
' and back colors for the below, above and between cases. All settings live in the Values and
' IsNull arrays, each addressed by a member of the private enum. Every setter writes its slot and
' clears that slot's null flag. Initialize fills the slots with defaults but marks them all null,
' so an IsNull property reports whether a value was assigned since construction or the last Clear.
' The constructor must size the arrays before it calls Initialize.
Imports Ixnetra.UI.Controls

Namespace UI.Controls
<Serializable()> _
Public Class Traffic
    Inherits PropertyBasedObject

    ''' <summary>
    ''' Must equal the number of TrafficProperties members (ten, ordinals 0 to 9), since the arrays
    ''' are sized from it; adding a member without raising it makes that member's index fall outside
    ''' the arrays.
    ''' </summary>
    Private Const MAX_ITEMS As Integer = 10
    ''' <summary>
    ''' Each member's ordinal is the array slot for one setting, e.g. _aboveValue is 5, so
    ''' AboveValue reads and writes Values(5) and IsNull(5).
    ''' </summary>
    Private Enum TrafficProperties
        _belowSelection
        _belowValue
        _belowTextColor
        _belowBackColor
        _aboveSelection
        _aboveValue
        _aboveTextColor
        _aboveBackColor
        _betweenTextColor
        _betweenBackColor
    End Enum

    ''' <summary>
    ''' ReDim with MAX_ITEMS - 1 gives ten slots, indices 0 to 9. It has to run before Initialize,
    ''' which writes into every slot.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ReDim Values(MAX_ITEMS - 1)
        ReDim IsNull(MAX_ITEMS - 1)
        Me.Initialize()
    End Sub
    ''' <summary>
    ''' Every property in this class follows the same pattern: the getter returns the slot as
    ''' stored, and the setter stores the value and clears the slot's null flag. For example, a new
    ''' object returns -1 with BelowSelectionIsNull True, and after BelowSelection = 2 it returns 2
    ''' with the flag False.
    ''' </summary>
    Public Property BelowSelection() As Integer
        Get
            Return Values(TrafficProperties._belowSelection)
        End Get
        Set(ByVal Value As Integer)
            Values(TrafficProperties._belowSelection) = Value
            IsNull(TrafficProperties._belowSelection) = False
        End Set
    End Property
    ''' <summary>
    ''' True means the value was never assigned, not that it is empty: the getter still returns the
    ''' Initialize default, here -1.
    ''' </summary>
    Public ReadOnly Property BelowSelectionIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._belowSelection)
        End Get
    End Property
    Public Property AboveSelection() As Integer
        Get
            Return Values(TrafficProperties._aboveSelection)
        End Get
        Set(ByVal Value As Integer)
            Values(TrafficProperties._aboveSelection) = Value
            IsNull(TrafficProperties._aboveSelection) = False
        End Set
    End Property
    Public ReadOnly Property AboveSelectionIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._aboveSelection)
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 when the slot holds Nothing. Initialize already stores 0 here, so this only
    ''' matters if the slot is emptied some other way.
    ''' </summary>
    Public Property BelowValue() As Double
        Get
            If Values(TrafficProperties._belowValue) Is Nothing Then
                Return 0
            End If
            Return Values(TrafficProperties._belowValue)
        End Get
        Set(ByVal Value As Double)
            Values(TrafficProperties._belowValue) = Value
            IsNull(TrafficProperties._belowValue) = False
        End Set
    End Property
    Public ReadOnly Property BelowValueIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._belowValue)
        End Get
    End Property
    Public Property BelowTextColor() As System.Drawing.Color
        Get
            Return Values(TrafficProperties._belowTextColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Values(TrafficProperties._belowTextColor) = Value
            IsNull(TrafficProperties._belowTextColor) = False
        End Set
    End Property
    Public ReadOnly Property BelowTextColorIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._belowTextColor)
        End Get
    End Property
    Public Property BelowBackColor() As System.Drawing.Color
        Get
            Return Values(TrafficProperties._belowBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Values(TrafficProperties._belowBackColor) = Value
            IsNull(TrafficProperties._belowBackColor) = False
        End Set
    End Property
    Public ReadOnly Property BelowBackColorIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._belowBackColor)
        End Get
    End Property
    Public Property AboveValue() As Double
        Get
            If Values(TrafficProperties._aboveValue) Is Nothing Then
                Return 0
            End If
            Return Values(TrafficProperties._aboveValue)
        End Get
        Set(ByVal Value As Double)
            Values(TrafficProperties._aboveValue) = Value
            IsNull(TrafficProperties._aboveValue) = False
        End Set
    End Property
    Public ReadOnly Property AboveValueIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._aboveValue)
        End Get
    End Property
    Public Property AboveTextColor() As System.Drawing.Color
        Get
            Return Values(TrafficProperties._aboveTextColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Values(TrafficProperties._aboveTextColor) = Value
            IsNull(TrafficProperties._aboveTextColor) = False
        End Set
    End Property
    Public ReadOnly Property AboveTextColorIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._aboveTextColor)
        End Get
    End Property
    Public Property AboveBackColor() As System.Drawing.Color
        Get
            Return Values(TrafficProperties._aboveBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Values(TrafficProperties._aboveBackColor) = Value
            IsNull(TrafficProperties._aboveBackColor) = False
        End Set
    End Property
    Public ReadOnly Property AboveBackColorIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._aboveBackColor)
        End Get
    End Property
    Public Property BetweenTextColor() As System.Drawing.Color
        Get
            Return Values(TrafficProperties._betweenTextColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Values(TrafficProperties._betweenTextColor) = Value
            IsNull(TrafficProperties._betweenTextColor) = False
        End Set
    End Property
    Public ReadOnly Property BetweenTextColorIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._betweenTextColor)
        End Get
    End Property
    Public Property BetweenBackColor() As System.Drawing.Color
        Get
            Return Values(TrafficProperties._betweenBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Values(TrafficProperties._betweenBackColor) = Value
            IsNull(TrafficProperties._betweenBackColor) = False
        End Set
    End Property
    Public ReadOnly Property BetweenBackColorIsNull() As Boolean
        Get
            Return IsNull(TrafficProperties._betweenBackColor)
        End Get
    End Property
    ''' <summary>
    ''' Restores the same defaults and null flags a new object has. It reuses the existing arrays
    ''' instead of allocating new ones.
    ''' </summary>
    Public Sub Clear()
        Me.Initialize()
    End Sub

    Private Sub Initialize()
        Dim i As Integer
        ' Marks every slot as unassigned, including those given defaults below, so the IsNull
        ' properties report True until a setter runs.
        For i = 0 To MAX_ITEMS - 1
            IsNull(i) = True
        Next i
        Values(TrafficProperties._belowValue) = 0
        Values(TrafficProperties._belowTextColor) = System.Drawing.Color.Black
        Values(TrafficProperties._belowBackColor) = System.Drawing.Color.White

        Values(TrafficProperties._aboveValue) = 0
        Values(TrafficProperties._aboveTextColor) = System.Drawing.Color.Black
        Values(TrafficProperties._aboveBackColor) = System.Drawing.Color.White
        Values(TrafficProperties._betweenTextColor) = System.Drawing.Color.Black
        Values(TrafficProperties._betweenBackColor) = System.Drawing.Color.White
        ' -1 is the default for both selections, whereas the values default to 0 and the colors to
        ' black text on a white back.
        Values(TrafficProperties._aboveSelection) = -1
        Values(TrafficProperties._belowSelection) = -1
    End Sub

End Class
End Namespace

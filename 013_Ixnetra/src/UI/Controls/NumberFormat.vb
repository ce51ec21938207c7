' Holds seven optional display settings for a number in the inherited Values and IsNull arrays,
' indexed by the NumberProperties enum: bold, italic and underline as tri-states, font and back
' colours, and prefix and suffix text. Each typed property reads or writes one slot. Each setter
' also clears that slot's null flag, so the paired ...IsNull property tells whether the value was
' set since construction or the last Clear. The constructor must size both arrays before
' Initialize fills them with defaults and marks every slot null. NumberFormatFull adds a third
' parallel array of per-setting conflict flags.
Imports System.Drawing

Namespace UI.Controls
<Serializable()> _
Partial Public Class NumberFormat : Inherits PropertyBasedObject
    ''' <summary>
    ''' Must equal the number of NumberProperties members, because each member's value indexes
    ''' Values, IsNull and IsConflicted. Adding a member without raising this constant would index
    ''' past the arrays.
    ''' </summary>
    Protected Const MAX_ITEMS As Integer = 7
    ''' <summary>
    ''' Members take the default values 0 to 6 and are used directly as array indexes, so their
    ''' order fixes each setting's slot.
    ''' </summary>
    Friend Enum NumberProperties
        _bold
        _italic
        _underlined
        _fontColor
        _backColor
        _prefix
        _suffix
    End Enum

    Public Sub New()
        ' An upper bound of MAX_ITEMS - 1 gives seven slots, 0 to 6. Both arrays must exist before
        ' Initialize writes into them.
        ReDim Values(MAX_ITEMS - 1)
        ReDim IsNull(MAX_ITEMS - 1)

        Initialize()
    End Sub

    Public Property Bold() As TriState
        Get
            ' The getter ignores the null flag, so an unset Bold still returns the
            ' TriState.Undefined default written by Initialize.
            Return CType(Values(NumberProperties._bold), TriState)
        End Get
        Set(ByVal Value As TriState)
            Values(NumberProperties._bold) = Value
            ' Assigning any value marks the setting as present, even a value equal to the default.
            IsNull(NumberProperties._bold) = False
        End Set
    End Property
    Public ReadOnly Property BoldIsNull() As Boolean
        Get
            Return IsNull(NumberProperties._bold)
        End Get
    End Property

    Public Property Italic() As TriState
        Get
            Return CType(Values(NumberProperties._italic), TriState)
        End Get
        Set(ByVal Value As TriState)
            Values(NumberProperties._italic) = Value
            IsNull(NumberProperties._italic) = False
        End Set
    End Property
    Public ReadOnly Property ItalicIsNull() As Boolean
        Get
            Return IsNull(NumberProperties._italic)
        End Get
    End Property

    Public Property Underlined() As TriState
        Get
            Return CType(Values(NumberProperties._underlined), TriState)
        End Get
        Set(ByVal Value As TriState)
            Values(NumberProperties._underlined) = Value
            IsNull(NumberProperties._underlined) = False
        End Set
    End Property
    Public ReadOnly Property UnderlinedIsNull() As Boolean
        Get
            Return IsNull(NumberProperties._underlined)
        End Get
    End Property

    Public Property FontColor() As Color
        Get
            ' Returns Color.Black when the font colour has never been set, because Initialize
            ' stores that default.
            Return CType(Values(NumberProperties._fontColor), Color)
        End Get
        Set(ByVal Value As Color)
            Values(NumberProperties._fontColor) = Value
            IsNull(NumberProperties._fontColor) = False
        End Set
    End Property
    Public ReadOnly Property FontColorIsNull() As Boolean
        Get
            Return IsNull(NumberProperties._fontColor)
        End Get
    End Property

    Public Property BackColor() As Color
        Get
            Return CType(Values(NumberProperties._backColor), Color)
        End Get
        Set(ByVal Value As Color)
            Values(NumberProperties._backColor) = Value
            IsNull(NumberProperties._backColor) = False
        End Set
    End Property
    Public ReadOnly Property BackColorIsNull() As Boolean
        Get
            Return IsNull(NumberProperties._backColor)
        End Get
    End Property

    Public Property Prefix() As String
        Get
            Return CType(Values(NumberProperties._prefix), String)
        End Get
        Set(ByVal Value As String)
            Values(NumberProperties._prefix) = Value
            IsNull(NumberProperties._prefix) = False
        End Set
    End Property
    Public ReadOnly Property PrefixIsNull() As Boolean
        Get
            Return IsNull(NumberProperties._prefix)
        End Get
    End Property

    Public Property Suffix() As String
        Get
            Return CType(Values(NumberProperties._suffix), String)
        End Get
        Set(ByVal Value As String)
            Values(NumberProperties._suffix) = Value
            IsNull(NumberProperties._suffix) = False
        End Set
    End Property
    Public ReadOnly Property SuffixIsNull() As Boolean
        Get
            Return IsNull(NumberProperties._suffix)
        End Get
    End Property

    Public Sub Clear()
        Initialize()
    End Sub

    ''' <summary>
    ''' Resets every null flag, then writes a default of the right type into each slot, so each
    ''' getter's cast yields a value even for unset settings. Colours default to black on white and
    ''' texts to String.Empty.
    ''' </summary>
    Private Sub Initialize()
        Dim n As Integer
        For n = 0 To MAX_ITEMS - 1
            IsNull(n) = True
        Next
        Values(CInt(NumberProperties._bold)) = TriState.Undefined
        Values(CInt(NumberProperties._italic)) = TriState.Undefined
        Values(CInt(NumberProperties._underlined)) = TriState.Undefined
        Values(CInt(NumberProperties._fontColor)) = Color.Black
        Values(CInt(NumberProperties._backColor)) = Color.White
        Values(CInt(NumberProperties._prefix)) = String.Empty
        Values(CInt(NumberProperties._suffix)) = String.Empty
    End Sub
End Class

<Serializable()> _
Public Class NumberFormatFull : Inherits NumberFormat
    ''' <summary>
    ''' One flag per setting, indexed by the same enum as Values. It is Friend, so code in the same
    ''' assembly can set entries, while the public ...IsConflicted properties only read them. All
    ''' flags start False, and Clear leaves them untouched because Initialize never writes this
    ''' array.
    ''' </summary>
    Friend IsConflicted(MAX_ITEMS - 1) As Boolean
    Public ReadOnly Property BoldIsConflicted() As Boolean
        Get
            Return IsConflicted(NumberProperties._bold)
        End Get
    End Property

    Public ReadOnly Property ItalicIsConflicted() As Boolean
        Get
            Return IsConflicted(NumberProperties._italic)
        End Get
    End Property

    Public ReadOnly Property UnderlinedIsConflicted() As Boolean
        Get
            Return IsConflicted(NumberProperties._underlined)
        End Get
    End Property

    Public ReadOnly Property FontColorIsConflicted() As Boolean
        Get
            Return IsConflicted(NumberProperties._fontColor)
        End Get
    End Property

    Public ReadOnly Property BackColorIsConflicted() As Boolean
        Get
            Return IsConflicted(NumberProperties._backColor)
        End Get
    End Property

    Public ReadOnly Property PrefixIsConflicted() As Boolean
        Get
            Return IsConflicted(NumberProperties._prefix)
        End Get
    End Property

    Public ReadOnly Property SuffixIsConflicted() As Boolean
        Get
            Return IsConflicted(NumberProperties._suffix)
        End Get
    End Property

End Class
End Namespace

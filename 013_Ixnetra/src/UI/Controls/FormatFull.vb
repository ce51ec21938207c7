' Extends Format with a parallel array of conflict flags, one per slot. Format.CopyFormat raises a
' flag during MergeFormats when two FormatFull formats hold different values for the same slot.
' Its constructor runs after the base one and swaps the Zeros, Negatives and Border slots for
' their Full variants. The read-only XIsConflicted properties expose the flags, and ToFormat
' returns a plain Format over the same data.
Imports System.ComponentModel

Namespace UI.Controls

''' <summary>
''' Class to store a format with conflict flags. It derives from Format class. The nullable pattern has been applied.
''' </summary>

<Serializable()> _
Public Class FormatFull
    Inherits Format

    ''' <summary>
    ''' All False after construction. Only Format.CopyFormat sets them, and Clear does not reset
    ''' them.
    ''' </summary>
    Public IsConflicted As Boolean() = New Boolean(MAX_VALUES - 1) {}

#Region "Constructors"
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Runs after Format's constructor has filled the defaults, so these assignments replace the
    ''' base nested objects. Traffic keeps the base type.
    ''' </summary>
    Private Sub Initialize()
        Dim n As Integer
        For n = 0 To MAX_VALUES - 1
            Me.IsConflicted(n) = False
        Next
        Me.Values(13) = New NumberFormatFull
        Me.Values(14) = New NumberFormatFull
        Me.Values(22) = New BorderDataFull
    End Sub
#End Region

#Region "Conflict Flags Properties"
    ''' <summary>
    ''' Each flag covers one plain slot. The nested slots 13, 14, 22 and 23 have no flag property
    ''' here.
    ''' </summary>
    Public ReadOnly Property BoldIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(0)
        End Get
    End Property

    Public ReadOnly Property ItalicIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(1)
        End Get
    End Property

    Public ReadOnly Property UnderlinedIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(2)
        End Get
    End Property

    Public ReadOnly Property FontFamilyIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(3)
        End Get
    End Property

    Public ReadOnly Property FontSizeIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(4)
        End Get
    End Property

    Public ReadOnly Property FontColorIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(5)
        End Get
    End Property

    Public ReadOnly Property BackColorIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(6)
        End Get
    End Property

    Public ReadOnly Property DecimalsIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(7)
        End Get
    End Property

    Public ReadOnly Property ScalingFactorIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(8)
        End Get
    End Property

    Public ReadOnly Property AlignmentIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(9)
        End Get
    End Property

    Public ReadOnly Property PrefixIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(10)
        End Get
    End Property

    Public ReadOnly Property SuffixIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(11)
        End Get
    End Property

    Public ReadOnly Property ThousandSeparatorIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(12)
        End Get
    End Property

    Public ReadOnly Property MissingColorIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(15)
        End Get
    End Property

    Public ReadOnly Property ScaleIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(16)
        End Get
    End Property

    Public ReadOnly Property MaxValueIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(17)
        End Get
    End Property

    Public ReadOnly Property MultiplierIsConflicted() As Boolean
        Get
            Return Me.IsConflicted(26)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The new Format shares this object's Values and IsNull arrays instead of copying them, so a
    ''' change made through either object shows in both. Conflict flags and cleared-slot records are
    ''' not carried over.
    ''' </summary>
    Public Function ToFormat() As Format
        Dim f As New Format
        f.IsNull = Me.IsNull
        f.Values = Me.Values
        Return f
    End Function

End Class
End Namespace

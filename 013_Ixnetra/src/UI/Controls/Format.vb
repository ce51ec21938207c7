' Holds a display format as 27 numbered slots in the parallel arrays Values and IsNull. A slot
' whose IsNull flag is True counts as unset but still holds a default from Initialize. Typed
' properties each read one slot, and writing one marks it set. Slots 13, 14, 22 and 23 hold nested
' objects (Zeros, Negatives, Border, Traffic) that Clone, MergeFormats and IsAllNull handle apart
' from the plain slots. CopyFormat and MergeFormats combine formats slot by slot, respecting slots
' recorded by ClearProperty and raising conflict flags on FormatFull. Shared helpers turn numeric
' strings into rounded, zero-padded and digit-grouped text in the current culture.
Imports System.ComponentModel
Imports System.Collections.Specialized

Namespace UI.Controls

''' <summary>
''' Class to store a format. The nullable pattern has been applied.
''' </summary>
<Serializable()> _
Public Class Format

    ''' <summary>
    ''' Slot values indexed 0 to MAX_VALUES - 1. The index of each setting is fixed by Initialize
    ''' and the properties, so a new setting needs a new index, a larger MAX_VALUES and matching
    ''' entries in both.
    ''' </summary>
    Public Values As Object() = New Object(MAX_VALUES - 1) {}
    ''' <summary>
    ''' IsNull(n) True means slot n is unset. The getters still return Values(n), so callers must
    ''' check the flag to tell a default from a chosen value.
    ''' </summary>
    Public IsNull As Boolean() = New Boolean(MAX_VALUES - 1) {}
    ''' <summary>
    ''' Indices passed to ClearProperty, each kept once. CopyFormat never writes these slots in a
    ''' target, so a cleared slot stays unset even when a source has a value for it.
    ''' </summary>
    Private _ClearedProperties As ArrayList = New ArrayList

#Region "Constructors"
    Public Sub New()
        Initialize()
    End Sub


    ''' <summary>
    ''' Marks every slot unset and refills Values with defaults, creating fresh nested objects so
    ''' that no two instances share them. Both the constructor and Clear call it.
    ''' </summary>
    Private Sub Initialize()
        Dim n As Integer
        For n = 0 To MAX_VALUES - 1
            Me.IsNull(n) = True
        Next
        ' These defaults are what the getters return while a slot is unset. The order of the
        ' assignments does not matter because each one writes its own index.
        Me.Values(0) = TriState.Undefined 'Bold
        Me.Values(1) = TriState.Undefined 'Italic
        Me.Values(2) = TriState.Undefined 'Underlined
        Me.Values(3) = String.Empty 'Font.Family
        Me.Values(4) = 0 'Font.Size
        Me.Values(5) = Color.Black 'Font.Color
        Me.Values(6) = Color.White 'BackColor
        Me.Values(7) = 0 'Decimals
        Me.Values(8) = 0 'ScalingFactor
        Me.Values(10) = String.Empty 'Prefix
        Me.Values(11) = String.Empty 'Suffix
        Me.Values(12) = False 'ThousandSeparator
        Me.Values(9) = ContentAlignment.MiddleRight 'Alignment
        Me.Values(15) = Color.Gray 'MissingColor
        Me.Values(16) = 0 'Scale
        Me.Values(17) = 0 'MaxValue
        ' Bar colours start as an empty dictionary. CopyFormat compares these dictionaries entry
        ' by entry through Exceptions rather than by their text.
        Me.Values(18) = New ListDictionary 'BarColor
        Me.Values(19) = False 'ShowNumbersOnBars
        Me.Values(20) = ChartType.VerticalBarChart
        Me.Values(21) = Axe.Column
        Me.Values(13) = New NumberFormat()

        ' The negatives format starts with a "-" prefix.
        Me.Values(14) = New NumberFormat()
        CType(Me.Values(14), NumberFormat).Prefix = "-"
        CType(Me.Values(14), NumberFormat).SetNull(5, True)

        Me.Values(22) = New BorderData
        Me.Values(23) = New Traffic
        ' Slots 24 and 25 start at -1 and slot 26 (Multiplier) starts at 1.
        Me.Values(24) = -1
        Me.Values(25) = -1
        Me.Values(26) = 1
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Each property below maps to one slot. The getter converts the stored object to the property
    ''' type, so a default may be of a different numeric type: slot 8 starts as Integer 0 for a
    ''' Decimal property. The setter stores the value and clears the slot's IsNull flag. The
    ''' read-only XIsNull companions follow the name pattern that IsAllNull(Object) looks for by
    ''' reflection.
    ''' </summary>
    Public Property Zeros() As NumberFormat
        Get
            Return Me.Values(13)
        End Get

        Set(ByVal Value As NumberFormat)
            Me.Values(13) = Value
            Me.IsNull(13) = False
        End Set
    End Property

    Public Property Negatives() As NumberFormat
        Get
            Return Me.Values(14)
        End Get

        Set(ByVal Value As NumberFormat)
            Me.Values(14) = Value
            Me.IsNull(14) = False
        End Set
    End Property

    Public Property Border() As BorderData
        Get
            Return Me.Values(22)
        End Get
        Set(ByVal Value As BorderData)
            Me.Values(22) = Value
            Me.IsNull(22) = False
        End Set
    End Property

    Public Property Traffic() As Traffic
        Get
            Return Me.Values(23)
        End Get
        Set(ByVal Value As Traffic)
            Me.Values(23) = Value
            Me.IsNull(23) = False
        End Set
    End Property

    Public Property Bold() As TriState
        Get
            Return Me.Values(0)
        End Get

        Set(ByVal Value As TriState)
            Me.Values(0) = Value
            Me.IsNull(0) = False
        End Set
    End Property

    Public ReadOnly Property BoldIsNull() As Boolean
        Get
            Return Me.IsNull(0)
        End Get
    End Property

    Public Property Italic() As TriState
        Get
            Return Me.Values(1)
        End Get

        Set(ByVal Value As TriState)
            Me.Values(1) = Value
            Me.IsNull(1) = False
        End Set
    End Property

    Public ReadOnly Property ItalicIsNull() As Boolean
        Get
            Return Me.IsNull(1)
        End Get
    End Property

    Public Property Underlined() As TriState
        Get
            Return Me.Values(2)
        End Get

        Set(ByVal Value As TriState)
            Me.Values(2) = Value
            Me.IsNull(2) = False
        End Set
    End Property

    Public ReadOnly Property UnderlinedIsNull() As Boolean
        Get
            Return Me.IsNull(2)
        End Get
    End Property

    ''' <summary>
    ''' Builds a Font from FontFamily, FontSize and the three style slots. Only TriState.True turns
    ''' a style on, so False and Undefined both leave it off. Example: Bold True, Italic Undefined
    ''' and Underlined True give Bold Or Underline. The Font constructor rejects a size of zero, so
    ''' FontSize must be set to a positive value before this is read.
    ''' </summary>
    Public Property Font() As Font
        Get
            Dim f As FontStyle
            If Me.Italic = TriState.True Then
                f = FontStyle.Italic
            Else
                f = FontStyle.Regular
            End If
            If Me.Bold = TriState.True Then
                f = f Or FontStyle.Bold
            End If
            If Me.Underlined = TriState.True Then
                f = f Or FontStyle.Underline
            End If
            Return New Font(Me.FontFamily, Me.FontSize, f)
        End Get
        Set(ByVal Value As Font)
            ' Only the style flags are taken from the assigned font. Italic, Bold and Underlined
            ' are written through their properties, which marks those three slots set. The family
            ' and size slots are left as they are.
            Dim f As Font
            f = Value
            Me.Italic = CType(If(f.Italic, 1, 0), TriState)
            Me.Bold = CType(If(f.Bold, 1, 0), TriState)
            Me.Underlined = CType(If(f.Underline, 1, 0), TriState)
        End Set
    End Property

    Public Property FontFamily() As String
        Get
            Return Me.Values(3)
        End Get

        Set(ByVal Value As String)
            Me.Values(3) = Value
            Me.IsNull(3) = False
        End Set
    End Property

    Public ReadOnly Property FontFamilyIsNull() As Boolean
        Get
            Return Me.IsNull(3)
        End Get
    End Property

    Public Property FontSize() As Integer
        Get
            Return Me.Values(4)
        End Get

        Set(ByVal Value As Integer)
            Me.Values(4) = Value
            Me.IsNull(4) = False
        End Set
    End Property

    Public ReadOnly Property FontSizeIsNull() As Boolean
        Get
            Return Me.IsNull(4)
        End Get
    End Property

    Public Property FontColor() As System.Drawing.Color
        Get
            Return Me.Values(5)
        End Get

        Set(ByVal Value As System.Drawing.Color)
            Me.Values(5) = Value
            Me.IsNull(5) = False
        End Set
    End Property

    Public ReadOnly Property FontColorIsNull() As Boolean
        Get
            Return Me.IsNull(5)
        End Get
    End Property

    Public Property BackColor() As System.Drawing.Color
        Get
            Return Me.Values(6)
        End Get

        Set(ByVal Value As System.Drawing.Color)
            Me.Values(6) = Value
            Me.IsNull(6) = False
        End Set
    End Property

    Public ReadOnly Property BackColorIsNull() As Boolean
        Get
            Return Me.IsNull(6)
        End Get
    End Property

    Public Property Decimals() As Integer
        Get
            Return Me.Values(7)
        End Get

        Set(ByVal Value As Integer)
            Me.Values(7) = Value
            Me.IsNull(7) = False
        End Set
    End Property

    Public ReadOnly Property DecimalsIsNull() As Boolean
        Get
            Return Me.IsNull(7)
        End Get
    End Property

    Public Property ScalingFactor() As Decimal
        Get
            Return Me.Values(8)
        End Get

        Set(ByVal Value As Decimal)
            Me.Values(8) = Value
            Me.IsNull(8) = False
        End Set
    End Property

    Public ReadOnly Property ScalingFactorIsNull() As Boolean
        Get
            Return Me.IsNull(8)
        End Get
    End Property

    Public Property Alignment() As ContentAlignment
        Get
            Return Me.Values(9)
        End Get

        Set(ByVal Value As ContentAlignment)
            Me.Values(9) = Value
            Me.IsNull(9) = False
        End Set
    End Property

    Public ReadOnly Property AlignmentIsNull() As Boolean
        Get
            Return Me.IsNull(9)
        End Get
    End Property

    Public Property Prefix() As String
        Get
            Return Me.Values(10)
        End Get

        Set(ByVal Value As String)
            Me.Values(10) = Value
            Me.IsNull(10) = False
        End Set
    End Property

    Public ReadOnly Property PrefixIsNull() As Boolean
        Get
            Return Me.IsNull(10)
        End Get
    End Property

    Public Property Suffix() As String
        Get
            Return Me.Values(11)
        End Get

        Set(ByVal Value As String)
            Me.Values(11) = Value
            Me.IsNull(11) = False
        End Set
    End Property

    Public ReadOnly Property SuffixIsNull() As Boolean
        Get
            Return Me.IsNull(11)
        End Get
    End Property

    Public Property ThousandSeparator() As Boolean
        Get
            Return Me.Values(12)
        End Get

        Set(ByVal Value As Boolean)
            Me.Values(12) = Value
            Me.IsNull(12) = False
        End Set
    End Property

    Public ReadOnly Property ThousandSeparatorIsNull() As Boolean
        Get
            Return Me.IsNull(12)
        End Get
    End Property

    Public Property MissingColor() As System.Drawing.Color
        Get
            Return Me.Values(15)
        End Get

        Set(ByVal Value As System.Drawing.Color)
            Me.Values(15) = Value
            Me.IsNull(15) = False
        End Set
    End Property

    Public ReadOnly Property MissingColorIsNull() As Boolean
        Get
            Return Me.IsNull(15)
        End Get
    End Property

    Public Property Scale() As Double
        Get
            Return Me.Values(16)
        End Get

        Set(ByVal Value As Double)
            Me.Values(16) = Value
            Me.IsNull(16) = False
        End Set
    End Property

    Public ReadOnly Property ScaleIsNull() As Boolean
        Get
            Return Me.IsNull(16)
        End Get
    End Property

    Public Property MaxValue() As Long
        Get
            Return Me.Values(17)
        End Get

        Set(ByVal Value As Long)
            Me.Values(17) = Value
            Me.IsNull(17) = False
        End Set
    End Property

    Public ReadOnly Property MaxValueIsNull() As Boolean
        Get
            Return Me.IsNull(17)
        End Get
    End Property

    Public Property BarColors() As ListDictionary
        Get
            Return Me.Values(18)
        End Get

        Set(ByVal Value As ListDictionary)
            Me.Values(18) = Value
            Me.IsNull(18) = False
        End Set
    End Property

    Public ReadOnly Property BarColorsIsNull() As Boolean
        Get
            Return Me.IsNull(18)
        End Get
    End Property

    Public Property ShowNumbersOnBars() As Boolean
        Get
            Return Me.Values(19)
        End Get

        Set(ByVal Value As Boolean)
            Me.Values(19) = Value
            Me.IsNull(19) = False
        End Set
    End Property

    Public ReadOnly Property ShowNumbersOnBarsIsNull() As Boolean
        Get
            Return Me.IsNull(19)
        End Get
    End Property


    Public Property SelectedCategory() As Integer
        Get
            Return Me.Values(24)
        End Get

        Set(ByVal Value As Integer)
            Me.Values(24) = Value
            Me.IsNull(24) = False
        End Set
    End Property

    Public ReadOnly Property SelectedCategoryIsNull() As Boolean
        Get
            Return Me.IsNull(24)
        End Get
    End Property

    Public Property SelectedNegativeNumberOption() As Integer
        Get
            Return Me.Values(25)
        End Get

        Set(ByVal Value As Integer)
            Me.Values(25) = Value
            Me.IsNull(25) = False
        End Set
    End Property

    Public ReadOnly Property SelectedNegativeNumberOptionIsNull() As Boolean
        Get
            Return Me.IsNull(25)
        End Get
    End Property

    Public Property ChartType() As ChartType
        Get
            Return Me.Values(20)
        End Get

        Set(ByVal Value As ChartType)
            Me.Values(20) = Value
            Me.IsNull(20) = False
        End Set
    End Property

    Public ReadOnly Property ChartTypeIsNull() As Boolean
        Get
            Return Me.IsNull(20)
        End Get
    End Property

    Public Property SeriesIn() As Axe
        Get
            Return Me.Values(21)
        End Get

        Set(ByVal Value As Axe)
            Me.Values(21) = Value
            Me.IsNull(21) = False
        End Set
    End Property

    Public ReadOnly Property SeriesInIsNull() As Boolean
        Get
            Return Me.IsNull(21)
        End Get
    End Property

    Public Property Multiplier() As Integer
        Get
            Return Me.Values(26)
        End Get

        Set(ByVal Value As Integer)
            Me.Values(26) = Value
            Me.IsNull(26) = False
        End Set
    End Property

    Public ReadOnly Property MultiplierIsNull() As Boolean
        Get
            Return Me.IsNull(26)
        End Get
    End Property

    ''' <summary>
    ''' True while both arrays exist. Their field initializers create them for every new instance.
    ''' </summary>
    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Return Not (Me.Values Is Nothing OrElse Me.IsNull Is Nothing)
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' True only when each of the four nested objects reports all-null through IsAllNull(Object)
    ''' and every one of the MAX_VALUES flags is set. The nested checks run first and short-circuit,
    ''' so the flag loop is skipped as soon as one nested object has a value.
    ''' </summary>
    Public Function IsAllNull() As Boolean
        If Me.IsAllNull(Me.Border) AndAlso Me.IsAllNull(Me.Zeros) AndAlso Me.IsAllNull(Me.Negatives) AndAlso Me.IsAllNull(Me.Traffic) Then
            Dim i As Integer
            For i = 0 To MAX_VALUES - 1
                If Not IsNull(i) Then Return False
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reflects over the public instance fields and parameterless properties of o. For each member
    ''' X that has a companion named X &amp; "IsNull", that companion must be True. An object with
    ''' no such companions counts as all-null, and a Nothing argument fails at GetType.
    ''' </summary>
    Public Function IsAllNull(ByVal o As Object) As Boolean
        Dim t As Type
        t = o.GetType
        Dim fs As System.Reflection.FieldInfo() = t.GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)

        For Each f As System.Reflection.FieldInfo In fs
            Dim p As System.Reflection.FieldInfo
            ' GetField with only a name searches public members, so only a public companion field
            ' is found and checked here.
            p = t.GetField(f.Name & "IsNull")
            If Not p Is Nothing Then
                If Not CBool(p.GetValue(o)) Then Return False
            End If
        Next
        Dim ps As System.Reflection.PropertyInfo() = t.GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)

        For Each p As System.Reflection.PropertyInfo In ps
            ' Indexed properties are skipped, so only parameterless properties get a companion
            ' lookup.
            If p.GetIndexParameters.Length = 0 Then
                Dim ppi As System.Reflection.PropertyInfo
                ppi = t.GetProperty(p.Name & "IsNull")
                If Not ppi Is Nothing Then
                    If Not CBool(ppi.GetValue(o, Nothing)) Then Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Restores the defaults and unset flags by rerunning Initialize, which replaces the nested
    ''' objects with new ones. The list of cleared slots is left as it was; only
    ''' ClearClearedProperies empties it.
    ''' </summary>
    Public Sub Clear()
        Initialize()
    End Sub

    ''' <summary>
    ''' Copies every slot value and flag, then replaces the four nested slots with clones so the
    ''' copy does not share them. Other slot objects, such as the bar colour dictionary, are copied
    ''' by reference. The copy is a plain Format even when called on a FormatFull, and it gets no
    ''' cleared-slot list. It also has IsNull False for slots 13, 14, 22 and 23, because the
    ''' property setters mark them set.
    ''' </summary>
    Public Function Clone() As Format
        Dim n As Integer
        Dim f As New Format
        For n = 0 To MAX_VALUES - 1
            f.Values(n) = Me.Values(n)
            f.IsNull(n) = Me.IsNull(n)
        Next
        f.Border = CType(Me.Border.Clone, BorderData)
        f.Zeros = CType(Me.Zeros.Clone, NumberFormat)
        f.Negatives = CType(Me.Negatives.Clone, NumberFormat)
        f.Traffic = CType(Me.Traffic.Clone, Traffic)
        Return f
    End Function

    ''' <summary>
    ''' Empties the cleared-slot list, creating it first if it is Nothing, so later CopyFormat calls
    ''' may write those slots again.
    ''' </summary>
    Public Sub ClearClearedProperies()
        If _ClearedProperties Is Nothing Then _ClearedProperties = New ArrayList
        _ClearedProperties.Clear()
    End Sub

    ''' <summary>
    ''' Merges the formats in list order into a new FormatFull. Each non-null entry's set slots
    ''' overwrite the result, so the last entry with a value wins, and nested objects merge through
    ''' their own CopyTo. When the source and result are both FormatFull and a slot already holds a
    ''' different value, the slot's IsConflicted flag is raised. Example: FormatFull entries with
    ''' Bold True and then Bold False leave Bold False and BoldIsConflicted True.
    ''' </summary>
    Public Shared Function MergeFormats(ByVal formats As ArrayList) As Format
        Dim nf As New FormatFull, f As Format
        For Each f In formats
            If Not f Is Nothing Then
                ' SetCleared records an entry's cleared slots on the result, so entries later in
                ' the list cannot refill those slots during this merge.
                CopyFormat(f, nf)
                f.Border.CopyTo(nf.Border)
                f.Zeros.CopyTo(nf.Zeros)
                f.Negatives.CopyTo(nf.Negatives)
                f.Traffic.CopyTo(nf.Traffic)
            End If
        Next
        ' The clear records are dropped once merging ends, so they do not block later copies into
        ' the returned format. The cleared slots themselves stay unset.
        nf._ClearedProperties.Clear()
        Return nf
    End Function


    ''' <summary>
    ''' Forwards the enumeration's numeric value as the slot index.
    ''' </summary>
    Public Sub ClearProperty(ByVal [Property] As Properties)
        ClearProperty(CInt([Property]))
    End Sub

    ''' <summary>
    ''' Marks the slot unset and records its index once. An index outside 0 to MAX_VALUES - 1 raises
    ''' IndexOutOfRangeException before anything is recorded. When this object is a CopyFormat
    ''' target, recorded slots are skipped; when it is a source, they are passed on to the target.
    ''' </summary>
    Public Sub ClearProperty(ByVal [Property] As Integer)
        Me.IsNull([Property]) = True
        If _ClearedProperties Is Nothing Then _ClearedProperties = New ArrayList
        If Not _ClearedProperties.Contains([Property]) Then
            _ClearedProperties.Add(CInt([Property]))
        End If
    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Returns the non-public instance fields declared on Format. It is called only to fill the
    ''' shared Fields array.
    ''' </summary>
    Private Shared Function GetFields() As System.Reflection.FieldInfo()
        Return GetType(Format).GetFields(System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
    End Function

    ''' <summary>
    ''' With no comparison format, only the slots set in the source are copied.
    ''' </summary>
    Public Shared Sub CopyFormat(ByVal currentObjectGet As Format, ByVal currentObjectSet As Format)
        CopyFormat(currentObjectGet, currentObjectSet, Nothing)
    End Sub

    ''' <summary>
    ''' Copies plain slots from currentObjectGet into currentObjectSet, carrying both the value and
    ''' the flag. Without a compare format, a slot is copied when it is set in the source. With one,
    ''' a slot is copied when its text differs from the compare format's, or when its bar colour
    ''' dictionaries differ, whatever the source's IsNull flag is.
    ''' </summary>
    Public Shared Sub CopyFormat(ByVal currentObjectGet As Format, ByVal currentObjectSet As Format, ByVal currentObjectCompare As Format)
        Dim n As Integer
        ' Clear records are passed on first, so a slot the source cleared is unset in the target
        ' and also excluded from the copy loop below.
        SetCleared(currentObjectGet, currentObjectSet)

        For n = 0 To MAX_VALUES - 1
            ' The four nested-object slots are excluded here; callers merge them separately, as
            ' MergeFormats does with CopyTo.
            If n <> 13 AndAlso n <> 14 AndAlso n <> 23 AndAlso n <> 22 Then
                ' Values are compared through ToString, and two distinct dictionaries print the
                ' same type name. Exceptions therefore adds an entry-by-entry check, reached only
                ' when the texts match. Example: compare Bold Undefined and source Bold True
                ' differ in text, so Bold is copied.
                If (Not currentObjectCompare Is Nothing AndAlso (currentObjectGet.Values(n).ToString <> currentObjectCompare.Values(n).ToString OrElse CType(Exceptions(currentObjectGet.Values(n), currentObjectCompare.Values(n)), Boolean))) OrElse (currentObjectCompare Is Nothing AndAlso Not currentObjectGet.IsNull(n)) Then

                    'currentObjectGet.Values(n) dif from currentObjectCompare.Values(n)

                    If Not currentObjectSet.IsNull(n) AndAlso currentObjectSet.Values(n).ToString <> currentObjectGet.Values(n).ToString AndAlso TypeOf currentObjectSet Is FormatFull AndAlso TypeOf currentObjectGet Is FormatFull Then
                        'value alredy formated and dif
                        CType(currentObjectSet, FormatFull).IsConflicted(n) = True
                    End If
                    ' A slot the target has cleared keeps its unset state. Otherwise the value and
                    ' flag are copied together, so a set source slot makes the target slot set.
                    If Not currentObjectSet._ClearedProperties.Contains(n) Then
                        currentObjectSet.Values(n) = currentObjectGet.Values(n)
                        currentObjectSet.IsNull(n) = currentObjectGet.IsNull(n)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replays each index cleared on the source as a ClearProperty call on the target. A source
    ''' with no list leaves the target unchanged.
    ''' </summary>
    Private Shared Sub SetCleared(ByVal currentObjectGet As Format, ByVal currentObjectSet As Format)
        If currentObjectGet._ClearedProperties Is Nothing Then Exit Sub
        Dim i As Integer
        For i = 0 To currentObjectGet._ClearedProperties.Count - 1
            currentObjectSet.ClearProperty(CType(currentObjectGet._ClearedProperties.Item(i), Integer))
        Next
    End Sub

    ''' <summary>
    ''' Returns True when Get is a ListDictionary with at least one key whose value in Compare is
    ''' not the same object. A key missing from Compare yields Nothing from the indexer, so it also
    ''' counts as different. Any other kind of Get returns False.
    ''' </summary>
    Private Shared Function Exceptions(ByVal [Get] As Object, ByVal Compare As Object) As Boolean
        Dim g As ListDictionary, c As ListDictionary, Key As DictionaryEntry
        ' A ListDictionary prints its full type name through the default ToString, and this text
        ' search matches that name.
        If [Get].ToString.IndexOf("System.Collections.Specialized.ListDictionary") <> -1 Then
            g = CType([Get], System.Collections.Specialized.ListDictionary)
            c = CType(Compare, System.Collections.Specialized.ListDictionary)
            For Each Key In g
                If Key.Value IsNot c.Item(Key.Key) Then Return True
            Next
        End If
        Return False
    End Function

#End Region

#Region "Sub routines needed for formatting power and financial data"

#Region "Number Formatting"

    ''' <summary>
    ''' Primary sub routine for formating decimal positions of numbers
    ''' </summary>
    ''' <param name="Value">The string to be formatted</param>
    ''' <param name="Decimals">The number of decimal positions needed</param>
    Public Shared Function FormatDecimalPositions(ByVal Value As String, ByVal Decimals As Integer) As String
        ' Text containing "E", as in exponent notation, is returned as it is. Otherwise the value
        ' is rounded to Decimals places and then padded with zeros. Example: "2.5" with 3 places
        ' stays "2.5" after rounding and becomes "2.500" after padding, in a culture using "." as
        ' the decimal separator.
        If Value.IndexOf("E") <> -1 Then Return Value
        Dim tmp As String
        tmp = Value
        tmp = RoundDecimalPositions(tmp, Decimals)
        tmp = CompleteDecimalPositions(tmp, Decimals)
        Return tmp
    End Function

    ''' <summary>
    ''' Removes the sign of a decimal number
    ''' </summary>
    ''' <param name="s">The string to be formatted</param>
    Public Shared Function RemoveSign(ByVal s As String) As String
        ' Removes every "-" in the string, not only a leading one.
        Return s.Replace("-", "")
    End Function

    ''' <summary>
    ''' Secondary sub routine for round to the nth digit
    ''' </summary>
    ''' <param name="Value">The string to be formatted</param>
    ''' <param name="Decimals">The number of decimal positions needed</param>
    Public Shared Function RoundDecimalPositions(ByVal Value As String, ByVal Decimals As Integer) As String
        If Value.IndexOf("E") <> -1 Then Return Value
        ' Parses with the current culture and rounds with Decimal.Round's default round-to-even
        ' rule, so "2.345" at 2 places gives "2.34" and "2.355" gives "2.36". Trailing zeros
        ' already in the text survive: "2.50" at 3 places stays "2.50".
        Return Decimal.Round(Convert.ToDecimal(Value), Decimals).ToString
    End Function

    ''' <summary>
    ''' Secondary sub routine for completing the empty decimal positions with zeros
    ''' </summary>
    ''' <param name="Value">The string to be formatted</param>
    ''' <param name="Decimals">The number of decimal positions needed</param>
    Public Shared Function CompleteDecimalPositions(ByVal Value As String, ByVal Decimals As Integer) As String
        ' Pads the fraction with zeros up to Decimals digits but never shortens a longer fraction.
        ' Examples: "12" with 2 gives "12.00", "-0.5" with 2 gives "-0.50", and "1.2345" with 2
        ' stays "1.2345".
        If Value.IndexOf("E") <> -1 Then Return Value
        ' The truncated integer part is compared by length with Value to tell whether Value has a
        ' fraction.
        Dim Integers As String = Decimal.Truncate(Convert.ToDecimal(Value)).ToString
        ' When the integer part prints as "0", the minus sign of Value would otherwise be lost, so
        ' it is put back in front.
        Dim s As String = If(Value.StartsWith("-") AndAlso Integers = "0", "-", "")
        Dim ds As String = If(Decimals = 0, String.Empty, System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)

        ' Without a fraction, the separator and Decimals zeros are appended. With 0 places the
        ' separator is empty, and the integer part comes back alone. When called from
        ' FormatDecimalPositions with 0 places, rounding has already removed the fraction, so this
        ' branch is the one taken.
        If Integers.Length = Value.Length Then
            Return Integers & ds & New String("0"c, Decimals)
        Else
            Dim Dec As String = String.Empty
            If Value.IndexOf(ds) <> -1 Then Dec = Value.Substring(Value.IndexOf(ds) + 1)
            If Dec.Length < Decimals Then Dec += New String("0"c, Decimals - Dec.Length)

            Return s & Integers & ds & Dec
        End If
    End Function

    ''' <summary>
    ''' Sub routine for setting the white spaces to the string.Also, it removes the negative sign.
    ''' </summary>
    ''' <param name="ds">The string to be formatted.</param>
    Public Shared Function SetThousandSeparator(ByVal ds As String) As String
        ' Groups the integer digits in threes. The grouping character is "." when the culture's
        ' decimal separator is "," and "," otherwise; it is not the culture's own group separator.
        ' The sign is kept: in a culture using "." as the decimal separator, "-1234.5" gives
        ' "-1,234.5" and "-0.5" gives "-0.5". Text containing "E" is returned unchanged.
        If ds.IndexOf("E") <> -1 Then Return ds
        Dim CurrentDecimalSeparator As String
        Dim CurrentThousandSeparator As String
        CurrentDecimalSeparator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        CurrentThousandSeparator = If(CurrentDecimalSeparator = ",", ".", ",")

        Dim Integers As String = Decimal.Truncate(Convert.ToDecimal(ds)).ToString
        Dim s As String = If(ds.StartsWith("-") AndAlso Integers = "0", "-", "")
        ' The minus sign is stripped here so that ds lines up with Integers ("0") when the
        ' fraction is cut out below. s puts the sign back in the result.
        If Integers = "0" Then ds = ds.Replace("-", "")

        'Part after decimal separator 
        Dim Decimals As String
        ' The fraction starts one character after the integer part, skipping a one-character
        ' decimal separator.
        Decimals = If(Integers.Length = ds.Length, String.Empty, ds.Substring(Integers.Length + 1, ds.Length - (Integers.Length + 1)))

        Dim IntegersLength As Integer
        IntegersLength = Integers.Replace("-", "").Length
        Dim n As Integer
        ' n is the number of separators, one for each full group of three after the first group: 7
        ' digits give 2, 6 give 1 and 3 give 0. The minus sign is left out of the digit count.
        n = If(IntegersLength Mod 3 <> 0, IntegersLength \ 3, IntegersLength \ 3 - 1)
        Dim m As Integer
        m = 0
        Dim i As Integer
        For i = 1 To n
            ' Inserts a separator 3 × i digits from the right. m counts the separators already
            ' inserted, since each one lengthens the string by one. Example: "1234567" becomes
            ' "1234,567" at i = 1 and "1,234,567" at i = 2.
            Integers = Integers.Substring(0, Integers.Length - m - (3 * i)) & CurrentThousandSeparator & Integers.Substring(Integers.Length - m - (3 * i), Integers.Length - (Integers.Length - m - (3 * i)))
            m += 1
        Next

        ' Without a fraction the result has no decimal separator. Otherwise the culture's
        ' separator rejoins the fraction.
        If Decimals <> String.Empty Then
            Return s & Integers & CurrentDecimalSeparator & Decimals
        Else
            Return s & Integers
        End If
    End Function
#End Region

#End Region

#Region "Propiedades internas"

    ''' <summary>
    ''' Number of slots in each per-format array, one per index 0 to 26. Each instance sizes its
    ''' arrays from it when created, including IsConflicted in FormatFull.
    ''' </summary>
    Protected Shared MAX_VALUES As Integer = 27
    ''' <summary>
    ''' Filled once, when the class is first used.
    ''' </summary>
    Private Shared Fields As System.Reflection.FieldInfo() = GetFields()

#End Region

End Class
End Namespace

' Base for objects that keep their properties in a parallel Values array and IsNull array, both
' sized by subclasses. Clone creates a recognized subtype and copies both arrays slot by slot.
' CopyTo merges slots into a target and flags conflicts on the Full variants.
Namespace UI.Controls
<Serializable()> _
  Public Class PropertyBasedObject

    Protected Friend Values() As Object
    Protected Friend IsNull() As Boolean

    Friend Sub SetNull(ByVal index As Integer, ByVal value As Boolean)
      IsNull(index) = value
    End Sub

#Region "Copy Functionality"

    Public Function Clone() As PropertyBasedObject
      'First we create a new object
      Dim Target As PropertyBasedObject
      ' A BorderDataFull reaches the BorderData branch. Any type not listed here throws.
      If TypeOf Me Is NumberFormat Then
        Target = New NumberFormat
      ElseIf TypeOf Me Is Traffic Then
        Target = New Traffic
      ElseIf TypeOf Me Is BorderData Then
        Target = New BorderData
      Else
        Throw New Exception("Data type not implemented for PropertyBaseObject")
      End If
      'and here we copy the values
      Dim i As Integer
      For i = 0 To Values.Length - 1
        Target.Values(i) = Values(i)
        Target.IsNull(i) = IsNull(i)
      Next
      Return Target
    End Function

    Public Sub CopyTo(ByVal target As PropertyBasedObject)
      Copyto(target, Nothing)
    End Sub

    Public Sub CopyTo(ByVal target As PropertyBasedObject, ByVal Comparer As PropertyBasedObject)
      Dim i As Integer
      For i = 0 To Values.Length - 1
        ' With a comparer, a slot is copied when its text differs from the comparer's, even if the
        ' slot is null. Without a comparer, a slot is copied only when it is set.
        If (Comparer IsNot Nothing AndAlso Values(i).ToString <> Comparer.Values(i).ToString()) OrElse _
          (Comparer Is Nothing AndAlso (IsNull(i) = False)) Then
          'We check if we are overwriting a different value
          If (target.IsNull(i) = False AndAlso target.Values(i).ToString <> Values(i).ToString) Then
            ' A conflict is recorded only when the target slot already holds a non-null value with
            ' different text.
            If TypeOf target Is BorderDataFull Then
              CType(target, BorderDataFull).IsConflicted(i) = True
            End If
            If TypeOf target Is NumberFormatFull Then
              CType(target, NumberFormatFull).IsConflicted(i) = True
            End If
          End If
          target.Values(i) = Values(i)
          target.IsNull(i) = IsNull(i)
        End If
      Next
    End Sub

#End Region


  End Class


End Namespace

' Reads the header of the native SAFEARRAY behind a VB array held in an Object, using raw memory
' copies, to report its dimension count and bounds. GetArrayInfo reads the variant's type word and
' the pointer eight bytes in, following it once more when the by-reference bit is set. It then
' fills a SAFEARRAY structure, whose rgsabound array must be allocated by Initialize first.
Imports System.Runtime.InteropServices
Imports MemoryManagement
Module mdlSafeArray
    Private Const VT_BYREF As Integer = &H4000
    Public Structure SAFEARRAY
        Public cDims As Short
        Public fFeatures As Short
        Public cbElements As Integer
        Public cLocks As Integer
        Public pvData As Integer
        <VBFixedArray(60)> Public rgsabound() As SAFEARRAYBOUND

        ''' <summary>
        ''' Allocates 61 bound slots. GetArrayInfo fills them starting at index 1, so slot 0 stays
        ''' empty.
        ''' </summary>
        Public Sub Initialize()
            ReDim Me.rgsabound(60)
        End Sub

    End Structure

    Public Structure SAFEARRAYBOUND
        Public cElements As Integer
        ' The count of elements 
        Public lLbound As Integer
        ' The lower bound of this dimension. 
    End Structure

    ''' <summary>
    ''' Returns True only for an array with at least one dimension. If the argument is not an array,
    ''' or has zero dimensions, the function falls through and returns False.
    ''' </summary>
    Public Function GetArrayInfo(ByRef TheArray As Object, ByRef ArrayInfo As SAFEARRAY) As Boolean
        'helper function for counting dimensions in a VB Safe Array
        Dim uType As Short
        Dim pVArray As Integer

        'ByRef or ByVal?
        If Not IsArray(TheArray) Then
            Exit Function
        Else
            VarPtr.CopyMemory(uType, VarPtr.ObjPtr(TheArray), 2)

            VarPtr.CopyMemory(pVArray, New IntPtr(8 + VarPtr.ObjPtr(TheArray).ToInt32), 4)

            ' When the type word carries &H4000, the value read at offset 8 is treated as a
            ' pointer to the array pointer, so it is dereferenced one more time.
            If uType And VT_BYREF Then
                VarPtr.CopyMemory(pVArray, New IntPtr(pVArray), 4)
            End If

            'Get the current number of dimensions
            With ArrayInfo
                ' The 16 bytes cover cDims and fFeatures (2 each) plus cbElements, cLocks and
                ' pvData (4 each).
                VarPtr.CopyMemory(VarPtr.VarPtr(.cDims), pVArray, 16)

                If .cDims > 0 Then
                    ' Each bound entry is 8 bytes, so a 2-D array copies 16 bytes, taken from
                    ' right after the 16-byte header.
                    VarPtr.CopyMemory(VarPtr.VarPtr(.rgsabound(1)), pVArray + 16, .cDims * Len(.rgsabound(1)))
                    GetArrayInfo = CBool(.cDims)
                End If
            End With
        End If
    End Function
End Module

''' <summary>
''' Gives VB6-style memory helpers to .NET code. CopyMemory and CopyMemoryPtr are overloads of
''' kernel32's RtlMoveMemory, and each overload's parameter types decide whether a variable's
''' address or a pointer value is passed. ptr, VarPtr and ObjPtr produce IntPtr values through
''' GCHandle, and VarPtr simply forwards to ptr. The CopyMemoryArr overloads write a value's bytes
''' into a byte array at an offset: the Byte overload copies raw memory through CopyMemory, and the
''' others use BitConverter or UTF-16 encoding.
''' </summary>
Public Module VarPtr

    ''' <summary>
    ''' A ByRef parameter passes the variable's address and a ByVal IntPtr passes the pointer value
    ''' itself, so the compiler's overload choice at each call decides which memory is read and
    ''' written.
    ''' </summary>
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Integer, ByRef Source As Integer, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByVal Source As IntPtr, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByRef Source As Integer, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Integer, ByVal Source As IntPtr, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByVal Source As String, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByVal Source As Boolean, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByRef Source As Single, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByRef Source As Double, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByRef Source As Integer, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByRef Source As Byte, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByRef Source As Byte, ByVal length As Integer)

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Short, ByVal Source As IntPtr, ByVal length As Integer)

    Public Declare Sub CopyMemoryPtr Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByVal Source As IntPtr, ByVal length As Integer)

    Public Declare Sub CopyMemoryPtr Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByVal Source As IntPtr, ByVal length As Integer)

    Public Const vbUnicode As Integer = 64
    Public Const vbFromUnicode As Integer = 128

    ''' <summary>
    ''' Returns True only for Nothing, so a zero-length array gives False.
    ''' </summary>
    Public Function IsArrayEmpty(ByVal arr As Array) As Boolean
        Return (arr Is Nothing)
    End Function

    Public Function ptr(ByRef o As Object) As IntPtr
        ' The argument is boxed if it is a value type, then pinned, and the address of its data is
        ' returned; for an array this is the address of element 0, and non-blittable objects make
        ' Alloc throw.
        ptr = New IntPtr(Runtime.InteropServices.GCHandle.Alloc(o, Runtime.InteropServices.GCHandleType.Pinned).AddrOfPinnedObject().ToInt64)
    End Function

    ''' <summary>
    ''' Address of the variable's value, as VB6 VarPtr gave it: the value is boxed and pinned (as
    ''' ptr does), so the address reads a copy of the value taken at the call.
    ''' </summary>
    Public Function VarPtr(ByRef o As Object) As IntPtr
        VarPtr = ptr(o)
    End Function

    Public Sub CopyMemoryArr(ByVal Destination() As Byte, ByVal offset As Integer, ByVal Source() As Byte)
        ' Copies all of Source starting at offset and throws if Destination is too short.
        Source.CopyTo(Destination, offset)
    End Sub

    Public Sub CopyMemoryArr(ByVal Destination() As Byte, ByVal offset As Integer, ByRef Source As Byte, ByVal length As Integer)
        ' Reads length bytes starting at the caller's ByRef byte, usually an array element; length
        ' 0 gives an empty tmpDest with no element 0, hence the guard.
        Dim tmpDest(length - 1) As Byte
        If length > 0 Then
            CopyMemory(tmpDest(0), Source, length)
        End If

        tmpDest.CopyTo(Destination, offset)

    End Sub

    Public Sub CopyMemoryArr(ByVal Destination() As Byte, ByVal offset As Integer, ByRef Source As String, ByVal length As Integer)
        Dim tmpDest() As Byte
        ' length is ignored; each character becomes two UTF-16 bytes, so "AB" writes 4 bytes.
        tmpDest = System.Text.Encoding.Unicode.GetBytes(Source)
        tmpDest.CopyTo(Destination, offset)
    End Sub

    Public Sub CopyMemoryArr(ByVal Destination() As Byte, ByVal offset As Integer, ByRef Source As Short, ByVal length As Integer)
        Dim tmpDest() As Byte
        ' Always writes 2 bytes in machine byte order; length is ignored.
        tmpDest = BitConverter.GetBytes(Source)
        tmpDest.CopyTo(Destination, offset)
    End Sub

    Public Sub CopyMemoryArr(ByVal Destination() As Byte, ByVal offset As Integer, ByRef Source As Integer, ByVal length As Integer)
        Dim tmpDest() As Byte
        tmpDest = BitConverter.GetBytes(Source)
        ' Trims or zero-pads to length: on a little-endian machine, 258 with length 2 writes 02
        ' 01, length 6 adds two zero bytes, and length 0 or less writes nothing.
        If tmpDest.Length <> length Then
            ReDim Preserve tmpDest(Math.Max(length, 0) - 1)
        End If
        tmpDest.CopyTo(Destination, offset)
    End Sub

    Public Sub CopyMemoryArr(ByVal Destination() As Byte, ByVal offset As Integer, ByRef Source As Double, ByVal length As Integer)
        Dim tmpDest() As Byte
        ' Always writes 8 bytes; length is ignored.
        tmpDest = BitConverter.GetBytes(Source)
        tmpDest.CopyTo(Destination, offset)
    End Sub

    Public Function ObjPtr(ByRef o As Object) As IntPtr
        Dim obj As IntPtr
        Dim h As Runtime.InteropServices.GCHandle
        h = Runtime.InteropServices.GCHandle.Alloc(o)
        ' The result is the handle's own value, not the object's address, and it is read before
        ' Free.
        obj = CType(h, IntPtr)
        h.Free()
        ObjPtr = New IntPtr(obj.ToInt64)
    End Function

End Module

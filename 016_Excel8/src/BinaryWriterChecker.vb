''' <summary>
''' Acts as a BinaryWriter that checks each byte array written against a reference file. On the
''' first Write it reads the whole file named in the constructor into memory, then compares the
''' buffer with the file's bytes at the base stream's current position. A mismatch, or a buffer that
''' runs past the file's end, prints "failed" to the debug output, and the buffer is written either
''' way. Only the Write(Byte()) overload is overridden, so other Write overloads are not checked.
''' </summary>
Public Class BinaryWriterChecker
	Inherits System.IO.BinaryWriter
	Private arr() As Byte
	Private _filename As String
	Public Sub New(ByVal s As IO.Stream, ByVal filename As String)
		MyBase.new(s)
		_filename = filename
	End Sub
	Private Sub loadArray()
		Dim f As New IO.FileStream(_filename, IO.FileMode.Open)
		ReDim arr(CInt(f.Length) - 1)
		f.Read(arr, 0, CInt(f.Length))
		f.Close()
	End Sub
	Public Overrides Sub Write(ByVal buffer() As Byte)
		If arr Is Nothing Then loadArray()
		If eq(buffer, arr, CInt(Me.BaseStream.Position)) = False Then
			Debug.WriteLine("failed")
		End If
		MyBase.Write(buffer)
	End Sub
	Private Function eq(ByVal buffer() As Byte, ByVal totalbuffer() As Byte, ByVal position As Integer)
		If position + buffer.Length > totalbuffer.Length Then Return False
		Dim a As Long
		For a = 0 To buffer.Length - 1
			If buffer(a) <> totalbuffer(a + position) Then
				Dim b(buffer.Length - 1) As Byte
				Array.Copy(totalbuffer, position, b, 0, buffer.Length)
				Dim temp(b.Length - 1) As String
				For c As Integer = 0 To b.Length - 1
					If buffer(c) = b(c) Then temp(c) = buffer(c).ToString & " = " & b(c).ToString Else temp(c) = "-> " & buffer(c).ToString & " != " & b(c).ToString & " (" & Chr(buffer(c)) & " != " & Chr(b(c)) & ")"
				Next
				Return False
			End If
		Next
		Return True
	End Function
End Class

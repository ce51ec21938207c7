' Holds the four sheet-protection records and emits them as one 24-byte block. ProtectSheet turns
' on the protect flag in three of them. For a non-empty password, it also stores a 15-bit rotating
' XOR hash built by GetPasswordHash with RotateBit. WriteRecord serializes each record and places
' the results back to back.
Imports MemoryManagement
Friend Class SheetProtection
	Private m_password As Excel8Records.Password
	Private m_protect As Excel8Records.Protect
	Private m_objProtect As Excel8Records.ObjectProtection
	Private m_scenProtect As Excel8Records.ScenProtect

	Friend Function WriteRecord() As Byte()
		' The layout gives each serialized record six bytes, at offsets 0, 6, 12 and 18 of the
		' 24-byte block.
		Dim byteArr(23) As Byte
		Dim bytes() As Byte

		bytes = m_protect.Serialize
		VarPtr.CopyMemoryArr(byteArr, 0, bytes)

		bytes = m_scenProtect.Serialize
		VarPtr.CopyMemoryArr(byteArr, 6, bytes)

		bytes = m_objProtect.Serialize
		VarPtr.CopyMemoryArr(byteArr, 12, bytes)

		bytes = m_password.Serialize
		VarPtr.CopyMemoryArr(byteArr, 18, bytes)

		WriteRecord = byteArr
	End Function
	Friend Sub ProtectSheet(ByRef password As String)
		'	turn on sheet protection
		m_protect.Protect_Renamed = 1
		m_scenProtect.Protect = 1
		m_objProtect.Protect = 1

		' With an empty password, the password record keeps the hash it had when constructed.
		If Len(password) > 0 Then
			m_password.PasswordHash = GetPasswordHash(password)
		End If
	End Sub
	Private Function GetPasswordHash(ByVal password As String) As Short
           ' calculates the password hash for cells
           Dim sum As Short
           Dim bit As Short
           Dim bitShifted As Short
           Dim length As Short
           Dim i As Short

           sum = 0
           bit = 0

           length = CShort(Len(password))
           ' Each character code is rotated left by its one-based position within 15 bits and
           ' XORed into the sum. For "A", 65 rotated by 1 gives 130; XOR with length 1 gives 131,
           ' and XOR with &HCE4B gives the bit pattern &HCEC8.
           For i = 1 To length
               bit = CShort(Asc(Mid(password, i, 1)))
               bitShifted = RotateBit(bit, i)
               sum = sum Xor bitShifted
           Next

           'shift in the length
           sum = CShort(sum Xor length)

           'shift in the max number
           sum = CShort(sum Xor &HCE4BS)

           GetPasswordHash = sum
       End Function
	Private Function RotateBit(ByVal Value As Short, ByVal bit As Short) As Short
           Dim valInteger As Integer
           Dim i As Short

           valInteger = Value
           ' Shifting left by the position may push bits past bit 14. The loop below wraps them
           ' back into the low bits.
           valInteger = CInt(valInteger * 2 ^ bit)

           ' Bit i moves to bit i − 15, which is below 15, so no bit is moved twice. For example,
           ' &H4000 rotated by 1 becomes &H8000, and bit 15 then wraps to bit 0, giving 1.
           For i = 15 To 30
               If valInteger And (2 ^ i) Then
                   valInteger = valInteger And Not (2 ^ i)
                   valInteger = valInteger Or (2 ^ (i - 15))
               End If
           Next

           ' The mask keeps only bits 0–14, so the result always fits in a positive Short.
           RotateBit = CShort(valInteger And &H7FFF)
       End Function
	Private Sub Class_Initialize_Renamed()
		m_password = New Excel8Records.Password
		m_protect = New Excel8Records.Protect
		m_objProtect = New Excel8Records.ObjectProtection
		m_scenProtect = New Excel8Records.ScenProtect
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Private Sub Class_Terminate_Renamed()
		m_password = Nothing
		m_protect = Nothing
		m_scenProtect = Nothing
		m_objProtect = Nothing
	End Sub

End Class

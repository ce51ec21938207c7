Imports Microsoft.VisualBasic.Compatibility

Module Globals_Renamed

#Region "Constants"

    ''' <summary>
    ''' Win32 ShellExecuteEx flag that suppresses its error dialogs. The SE_ERR values below are
    ''' error codes it may report in hInstApp.
    ''' </summary>
    Public Const SEE_MASK_FLAG_NO_UI As Short = &H400S

    Public Const SE_ERR_ACCESSDENIED As Short = 5
    Public Const SE_ERR_ASSOCINCOMPLETE As Short = 27
    Public Const SE_ERR_NOASSOC As Short = 31
    Public Const SE_ERR_SHARE As Short = 26

    Public Const SW_MAXIMIZE As Short = 3

    ''' <summary>
    ''' The ExcelFont constructor reads these, so they must be assigned before any font is created.
    ''' </summary>
    Public g_sDefautlFontName As String
    Public g_iDefaultFontSize As Short
    Public g_iDefaultFontColour As Short

    Public Const CELL_TYPE_BLANK As Integer = 1
    Public Const CELL_TYPE_LABEL As Integer = 2
    Public Const CELL_TYPE_NUMBER As Integer = 3
    Public Const CELL_TYPE_FORMULA As Integer = 4
    Public Const CELL_TYPE_DATE As Integer = 5

#End Region

#Region "'Variables'"

    Public Declare Function ShellExecuteEx Lib "shell32.dll" Alias "ShellExecuteExA" (ByRef sei As SHELLEXECUTEINFO3) As Integer

#End Region

    ''' <summary>
    ''' Handle and pointer fields are declared as 32-bit Integer. As with the Win32 structure,
    ''' cbSize must hold the structure size before the call.
    ''' </summary>
    Public Structure SHELLEXECUTEINFO3
        Public cbSize As Integer
        Public fMask As Integer
        Public hwnd As Integer
        Public lpVerb As String
        Public lpFile As String
        Public lpParameters As String
        Public lpDirectory As String
        Public nShow As Integer
        Public hInstApp As Integer
        Public lpIDList As Integer
        Public lpClass As String
        Public hkeyClass As Integer
        Public dwHotKey As Integer
        Public hIcon As Integer
        Public hProcess As Integer
    End Structure


    ''' <summary>
    ''' Turns a string of hex digit pairs into bytes, two characters per byte, e.g. "0A1F" gives
    ''' {10, 31}. The length must be even. An empty string gives an empty array.
    ''' </summary>
    Public Function WriteBytes(ByRef sBytes As String) As Byte()

        Dim iStep As Integer
        Dim iCount As Integer
        iCount = CInt(sBytes.Length / 2)

        Dim bytes(iCount - 1) As Byte
        iStep = 0
        For iCount = 0 To sBytes.Length - 1 Step 2
            bytes(iStep) = getbyte(sBytes.Substring(iCount, 2))
            iStep = iStep + 1
        Next

        Return bytes

    End Function


    ''' <summary>
    ''' High digit times 16 plus low digit, e.g. "3F" gives 3 * 16 + 15 = 63.
    ''' </summary>
    Private Function getbyte(ByVal cad As String) As Byte

        'O sea ... Apanho el caracter de la izquierda, lo convierto en Byte y multiplico por 16.
        'Luego al resultado le súmo o bien lo que hay à la derecha (si és número) o bien lo que
        'quiera que sea convertido

        Return getbytepart(cad.Substring(0, 1)) * 16 + getbytepart(cad.Substring(1, 1))

    End Function

    ''' <summary>
    ''' Letters match regardless of case. Any character other than 0-9 or a-f falls through and
    ''' yields 0.
    ''' </summary>
    Private Function getbytepart(ByVal cad As String) As Byte
        If cad >= "0" And cad <= "9" Then
            Return CByte(Integer.Parse(cad))
        Else
            Select Case cad.ToLower
                Case "a"
                    Return 10
                Case "b"
                    Return 11
                Case "c"
                    Return 12
                Case "d"
                    Return 13
                Case "e"
                    Return 14
                Case "f"
                    Return 15
            End Select
        End If
    End Function

    ''' <summary>
    ''' Converts a zero-based row and column to an A1 reference, e.g. (0, 0) gives "A1" and (4, 27)
    ''' gives "AB5". It produces at most two column letters.
    ''' </summary>
    Public Function CellReferenceFromRowColumn(ByVal iRow As Short, ByVal iColumn As Short) As String

        Dim sColumn As String

        If iColumn < 26 Then

            CellReferenceFromRowColumn = Chr(iColumn + 65) & (iRow + 1)

            Exit Function

        Else

            ' The integer part is the character code of the first letter. For column 27, 27 / 26 +
            ' 64 = 65.04, which gives "A".
            Dim f As Single = ((iColumn / 26) + 64)

            sColumn = f.ToString("0.000000", System.Globalization.CultureInfo.InvariantCulture)

            ' Cutting at the point truncates rather than rounds, so 65.04 keeps 65.
            CellReferenceFromRowColumn = Chr(CByte(Left(sColumn, InStr(sColumn, ".") - 1)))

            CellReferenceFromRowColumn = CellReferenceFromRowColumn & Chr((iColumn Mod 26) + 65)

            CellReferenceFromRowColumn = CellReferenceFromRowColumn & (iRow + 1)

        End If

    End Function

    ''' <summary>
    ''' Converts a one-based column number to letters, e.g. 1 gives "A" and 27 gives "AA". Numbers
    ''' below 1 are treated as 1.
    ''' </summary>
    Public Function ConvertColNumToString(ByVal col As Short) As String

        Dim sColumn As String

        col = CType(col - 1, Int16)

        If col < 0 Then col = 0

        If col < 26 Then

            ConvertColNumToString = Chr(col + 65)

            Exit Function

        Else

            Dim f As String = ((col / 26) + 64)

            sColumn = CDbl(f).ToString("0.000000", System.Globalization.CultureInfo.InvariantCulture)

            ConvertColNumToString = Chr(CByte(Left(sColumn, InStr(sColumn, ".") - 1)))

            ConvertColNumToString = ConvertColNumToString & Chr((col Mod 26) + 65)

        End If

    End Function

    ''' <summary>
    ''' Only the fractional part is reduced, over largestDenominator. For 2.375 with 64, 0.375 * 64
    ''' = 24 and gcd(64, 24) = 8, giving 3/8. Non-numeric input leaves both outputs unchanged.
    ''' </summary>
    Public Sub MakeFraction(ByVal decimalNumber As Object, ByRef numerator As Short, ByRef denominator As Short, Optional ByVal largestDenominator As Integer = 64)

        Dim iRemainder As Integer
        Dim iNumerator As Integer
        Dim iDenominator As Integer

        Dim iIntegerPortion As Integer

        'Check valid input
        If Not IsNumeric(decimalNumber) Then Exit Sub

        'Make sure data is real
        decimalNumber = CDbl(decimalNumber)

        'Find integer portion (above one - used in mixed fractions)
        iIntegerPortion = CInt(Fix(decimalNumber))

        'Make numerator (top of fraction) the entire part
        'denominator (the bottom of the fraction) to a power of 2
        'And find the remainder
        denominator = CType(largestDenominator, Int16)
        ' Rounds to the nearest unit of 1/denominator and drops the sign, e.g. 0.3 * 64 = 19.2
        ' gives 19.
        numerator = CType(VB6.Format(denominator * Math.Abs((decimalNumber - iIntegerPortion)), "0"), Int16)

        'If numerator part of fraction is greater or equal to 1
        If numerator <> 0 Then

            'find the remainder using Euclid's algorithm

            'Set numerator and denominator to first two guesses
            iDenominator = largestDenominator
            iNumerator = numerator

            Do

                'Put remainder of the Denominator/Numerator into iRemainder
                iRemainder = iDenominator Mod iNumerator
                ' When the loop ends, iDenominator holds the greatest common divisor used below.
                iDenominator = iNumerator
                iNumerator = iRemainder

                'Keep redividing the denominator by the (former) remainder until 0
            Loop While iRemainder

            'Factor Numerator and Denominator with the remainder
            'to make final fraction
            numerator = CType((numerator \ iDenominator), Int16)
            denominator = CType((denominator \ iDenominator), Int16)

        Else

            'If no fractional part: just put the given whole
            'number into both numerator and denominator
            numerator = CType(iIntegerPortion, Int16)
            denominator = CType(iIntegerPortion, Int16)

        End If

    End Sub

End Module

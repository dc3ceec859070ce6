''' <summary>
''' Converts between Long values and digit strings in bases 2 to 36, formats fixed-width binary and
''' hexadecimal text, and computes a 16-bit shift-and-XOR checksum over bytes. The methods share no
''' state. The digit alphabet is written out in both Any2Dec and Dec2Any, so the two must stay
''' identical.
''' </summary>
Friend Class MathStuff

    Public Function Any2Dec(ByVal otherBaseNumber As String, ByVal base As Integer) As Long
        Dim result As Long = 0
        If base < 2 Or base > 36 Then Throw New ArgumentException("Base must be in range 2-36")
        ' Only the first base digits are valid, so "G" in base 16 gives IndexOf -1 and is
        ' rejected; ToUpper accepts lowercase input.
        Dim alphabet As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".Substring(0, base)
        otherBaseNumber = otherBaseNumber.ToUpper()
        For i As Integer = 0 To otherBaseNumber.Length - 1
            Dim c As Char = otherBaseNumber(i)
            Dim ix As Long = alphabet.IndexOf(c)
            If ix < 0 Then Throw New ArgumentException("Invalid character")
            ' Horner's rule: "1F" in base 16 gives 0*16+1=1, then 1*16+15=31.
            result = result * base + ix
        Next
        Return result
    End Function

    Public Function Bin(ByVal value As Long, Optional ByVal digits As Short = -1) As String
        Dim result As String = Convert.ToString(value, 2)
        If digits > 0 Then
            If digits < result.Length Then
                ' Extra digits are dropped from the high end, so 10 ("1010") with digits 2 gives
                ' "10".
                result = result.Substring(result.Length - digits)
            ElseIf digits > result.Length Then
                If value >= 0 Then
                    result = result.PadLeft(digits, "0"c)
                Else
                    ' Negative values come back as 64-bit two's complement, so padding with 1s
                    ' keeps the sign; Hex pads with F for the same reason.
                    result = result.PadLeft(digits, "1"c)
                End If
            End If
        End If
        Return result
    End Function

    Public Function BinToDec(ByVal value As String) As Long
        Return Convert.ToInt64(value, 2)
    End Function

    Public Function Dec2Any(ByVal number As Long, ByVal base As Short) As String
        Dim result As New Text.StringBuilder
        Dim digit As Integer
        If number < 0 Then Throw New ArgumentException("The value to be converted must be positive")
        If base < 2 Or base > 36 Then Throw New ArgumentException("Base must be in range 2-36")
        ' Zero returns "0" without entering the loop. For example, 31 in base 16 gives
        ' remainders 15 then 1, so "1F".
        If number = 0 Then Return "0"
        While number <> 0
            digit = CInt(number Mod base)
            number \= base
            result.Insert(0, "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".Chars(digit))
        End While
        Return result.ToString
    End Function

    Public Function Hex(ByVal value As Long, Optional ByVal digits As Short = -1) As String
        Dim result As String = Convert.ToString(value, 16).ToUpper
        If digits > 0 Then
            If digits < result.Length Then
                result = result.Substring(result.Length - digits)
            ElseIf digits > result.Length Then
                If value >= 0 Then
                    result = result.PadLeft(digits, "0"c)
                Else
                    result = result.PadLeft(digits, "F"c)
                End If
            End If
        End If
        Return result
    End Function

    Public Function HexToDec(ByVal value As String) As Long
        Return Convert.ToInt64(value, 16)
    End Function

    Public Function SemiCRC(ByVal source() As Byte) As Integer
        Dim acum, lng As Integer
        Dim i, n As Long
        n = 0
        For i = n To source.GetUpperBound(0)
            lng = 0
            ' A nonzero acum \ 32768 means bit 15 is set, and that bit wraps into bit 0 after the
            ' shift is masked to 16 bits. For example, acum 32768 with byte 0 gives 0+1 = 1.
            If acum \ 32768 <> 0 Then lng = 1
            acum = CInt((((acum * 2) And 65535L) + lng) Xor source(CInt(i)))
        Next
        Return acum
    End Function

End Class

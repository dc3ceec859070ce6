''' <summary>
''' Applies a reversible byte scramble to text or bytes and returns the result as a Latin-1 string.
''' Each input byte is XORed with the current password byte p, then with (p * k) And 255, where k is
''' that byte's position in the password. k cycles back to 0 after the last password byte, so the
''' second XOR does nothing at k = 0. Running the output through again with the same password
''' restores the input: with p = 3 and k = 2, 65 becomes 66, then 68, and 68 becomes 71, then 65
''' again. The byte overload writes into the caller's array in place. With an empty password, any
''' non-empty input fails on its first index, and the error is shown, logged and rethrown.
''' </summary>
Public Class Encryption
    Private mTraceEnabled As Boolean
    Public Property TraceEnabled() As Boolean
        Get
            Return mTraceEnabled
        End Get
        Set(value As Boolean)
            mTraceEnabled = value
        End Set
    End Property
    Public Function EncryptString(ByVal inString As String, ByVal passWord As String) As String
        Try

            If mTraceEnabled Then GarreFenDlg.LogMessage("In Encryption:EncryptString")
            Dim cpIdx As Integer
            ' Latin-1 keeps every byte from 0 to 255 as one character, so the bytes over 127 that
            ' the XOR gives read back whole.
            Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding("iso-8859-1")
            Dim buf() As Byte = latin1.GetBytes(inString)
            Dim charPw() As Byte = latin1.GetBytes(passWord)
            Dim pwLeng As Integer = charPw.Length
            For i As Integer = 0 To buf.Length - 1
                buf(i) = buf(i) Xor charPw(cpIdx)
                buf(i) = ((buf(i) Xor (charPw(cpIdx) * cpIdx)) And 255)
                cpIdx = (cpIdx + 1) Mod pwLeng
            Next
            Return latin1.GetString(buf)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.Encryption", ex)
            Throw
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave Encryption:EncryptString")
        End Try

    End Function
    Public Function EncryptString(ByVal inBytes() As Byte, ByVal pwBytes() As Byte) As String
        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In Encryption:EncryptString")
            Dim cpIdx As Integer
            Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding("iso-8859-1")
            Dim pwLeng As Integer = pwBytes.Length
            For i As Integer = 0 To inBytes.Length - 1
                inBytes(i) = inBytes(i) Xor pwBytes(cpIdx)
                inBytes(i) = ((inBytes(i) Xor (pwBytes(cpIdx) * cpIdx)) And 255)
                cpIdx = (cpIdx + 1) Mod pwLeng
            Next
            Return latin1.GetString(inBytes)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.Encryption (overrides)", ex)
            Throw
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave Encryption:EncryptString")
        End Try


    End Function
End Class

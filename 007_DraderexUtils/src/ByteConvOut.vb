Imports System.ComponentModel
Public Class ByteConvOut

    Private mTraceEnabled As Boolean

    Public Property TraceEnabled() As Boolean
        Get
            Return mTraceEnabled
        End Get
        Set(ByVal value As Boolean)
            mTraceEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Layout: a two-byte total length, one flag byte, a two-byte length of the field block, then
    ''' each Chr(255)-separated field followed by NUL. Both lengths count their own two bytes,
    ''' matching the records ByteConv.ProcessBytes reads. Empty or failing input returns Nothing.
    ''' </summary>
    <Description("Returns a byte array ready to send to the backend. pCommandParams is a comma dilimited string.")> _
    Public Function ProcessBytes(ByVal pCommandParams As String, pCompFlag As String) As Byte()
        Dim bytes() As Byte
        Dim commandBytes() As Byte
        Dim x As Integer
        Dim asciiEncoding As New System.Text.ASCIIEncoding
        Dim totalByteCount As Integer
        Dim commandName As String
        Dim commandParams() As String
        Dim byteCount As Integer
        Dim comprFlag As String
        Dim y As Integer

        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ByteConvOut:ProcessBytes")

            'If bytes is an empty string return nothing
            comprFlag = pCompFlag
            If pCommandParams.Length > 0 Then

                Dim strArray() As String = pCommandParams.Split(New Char() {Chr(255)})

                commandName = strArray(0)

                ' This fits exactly: n fields joined by n - 1 separators, plus 5 header bytes and
                ' n NULs, come to Length + 6 bytes.
                ReDim bytes(0 To pCommandParams.Length + 5)
                'Make sure commandParams is set to a value (happens when a command has no parameters)
                ReDim commandParams(0 To strArray.Length - 2)
                If strArray.Length > 1 Then
                    Array.Copy(strArray, 1, commandParams, 0, strArray.Length - 1)
                End If

                For x = 0 To strArray.Length - 1

                    byteCount += asciiEncoding.GetByteCount(strArray(x) & vbNullChar)

                Next

                'Add 2 for the length of the full command
                byteCount += 2

                'Get the length of the command name
                totalByteCount = 2

                'Get the string and then, the command string length
                'because they aren't part of the bytes

                totalByteCount = totalByteCount + asciiEncoding.GetByteCount(comprFlag)
                ' Example: "PING" with flag "0" gives byteCount = 5 + 2 = 7 and total = 2 + 1 + 7
                ' = 10, the size of the returned array.
                totalByteCount = totalByteCount + byteCount
                ' Only the two low bytes of the four that GetBytes returns are written, so lengths
                ' must stay below 65536.
                commandBytes = BitConverter.GetBytes(totalByteCount)

                'This code replaces the function GetLen($length, $channel = '') found in the backend code
                bytes(y) = commandBytes(0)
                y += 1
                bytes(y) = commandBytes(1)
                y += 1

                'Add the compression flag
                commandBytes = asciiEncoding.GetBytes(pCompFlag)
                ' Only the first byte of pCompFlag is sent; an empty flag throws here and the
                ' method returns Nothing.
                bytes(y) = commandBytes(0)
                y += 1

                'Add the length of the command name...
                commandBytes = BitConverter.GetBytes(byteCount)
                bytes(y) = commandBytes(0)
                y += 1
                bytes(y) = commandBytes(1)
                y += 1

                For x = 0 To strArray.Length - 1


                    ' One byte per character, as GetByteCount counted above.
                    commandBytes = StringToHexBytes(strArray(x) & vbNullChar)
                    For z As Integer = 0 To commandBytes.Length - 1
                        bytes(y) = commandBytes(z)
                        y += 1
                    Next

                Next

                'Extract just the command, get rid of extra bytes
                ReDim commandBytes(0 To y - 1)
                Array.Copy(bytes, 0, commandBytes, 0, y)

                If mTraceEnabled Then GarreFenDlg.LogMessage("BYTES SENT: " & commandBytes.Length)

                Return commandBytes

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ByteConvOut:ProcessBytes.", ex)
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave ByteConvOut:ProcessBytes")
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Asc values above 255 make CByte throw; the error is shown and Nothing returned, which then
    ''' fails ProcessBytes as well.
    ''' </summary>
    Private Function StringToHexBytes(ByVal inStr As String) As Byte()
        Dim bytes() As Byte
        Dim x As Integer

        Try
            ReDim bytes(0 To inStr.Length - 1)
            For x = 0 To inStr.Length - 1
                bytes(x) = CByte(Asc(inStr.Substring(x, 1)))
            Next

            Return bytes

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in StringToHexBytes.", ex)
        Finally

        End Try

        Return Nothing
    End Function

End Class

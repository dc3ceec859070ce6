' Stand-in for the default mail client's Simple MAPI side (outside code): libMAPI32.so (MAPI32.c)
' hands each message of MAPISendMail to SendMail here. With MAPI_DIALOG the message opens in the
' compose window; otherwise it goes straight into the outbox.
Imports System.IO

Namespace MailClient

    Public NotInheritable Class SimpleMapi

        Private Const MAPI_DIALOG As Integer = &H8
        Private Const SUCCESS_SUCCESS As Integer = 0
        Private Const MAPI_USER_ABORT As Integer = 1
        Private Const MAPI_E_FAILURE As Integer = 2
        Private Const MAPI_E_ATTACHMENT_NOT_FOUND As Integer = 11
        Private Const MAPI_E_INVALID_RECIPS As Integer = 25

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Sends one message and returns its Simple MAPI result code. recipients holds lines
        ''' "class TAB address TAB name" (class 1 To, 2 Cc, 3 Bcc; an "SMTP:" prefix is dropped),
        ''' files holds lines "path TAB name".
        ''' </summary>
        Public Shared Function SendMail(ByVal flags As Integer, ByVal subject As String, ByVal body As String, ByVal recipients As String, ByVal files As String) As Integer
            Try
                Dim mail As New OutgoingMail With {.Subject = subject, .Body = body}
                For Each line As String In recipients.Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim fields As String() = line.Split(ControlChars.Tab)
                    Dim address As String = If(fields.Length > 1 AndAlso fields(1).Length > 0, fields(1), If(fields.Length > 2, fields(2), ""))
                    If address.StartsWith("SMTP:", StringComparison.OrdinalIgnoreCase) Then address = address.Substring(5)
                    Select Case fields(0)
                        Case "2" : mail.Cc.Add(address)
                        Case "3" : mail.Bcc.Add(address)
                        Case Else : mail.To.Add(address)
                    End Select
                Next
                For Each line As String In files.Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim fields As String() = line.Split(ControlChars.Tab)
                    If Not File.Exists(fields(0)) Then Return MAPI_E_ATTACHMENT_NOT_FOUND
                    mail.Attachments.Add(New MailFile With {.PathName = fields(0), .FileName = If(fields.Length > 1, fields(1), "")})
                Next

                If (flags And MAPI_DIALOG) <> 0 Then
                    Return If(ComposeForm.Compose(mail), SUCCESS_SUCCESS, MAPI_USER_ABORT)
                End If
                If mail.To.Count + mail.Cc.Count + mail.Bcc.Count = 0 Then Return MAPI_E_INVALID_RECIPS
                Outbox.Send(mail)
                Return SUCCESS_SUCCESS
            Catch ex As Exception
                Console.Error.WriteLine("MAPI32: " & ex.Message)
                Return MAPI_E_FAILURE
            End Try
        End Function

    End Class

End Namespace

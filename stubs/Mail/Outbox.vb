' Stand-in for a desktop mail client (outside code: Outlook and the default Simple MAPI client): it
' "sends" a message by writing it, with its recipients, subject, body and attachment files, as an
' .eml file (MIME) into its outbox folder. The folder is the appSettings value "MailOutbox" of the
' running program, else the environment variable MAIL_OUTBOX, else MailOutbox beside the program.
Imports System.Configuration
Imports System.IO
Imports System.Text

Namespace MailClient

    ''' <summary>A file sent with a message, and the name it is sent under.</summary>
    Public Class MailFile
        Public Property PathName As String
        Public Property FileName As String
    End Class

    ''' <summary>One message as the mail client sends it.</summary>
    Public Class OutgoingMail
        Public ReadOnly Property [To] As New List(Of String)
        Public ReadOnly Property Cc As New List(Of String)
        Public ReadOnly Property Bcc As New List(Of String)
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property IsHtml As Boolean
        Public ReadOnly Property Attachments As New List(Of MailFile)

        ''' <summary>Adds the addresses of a list such as "a@x.example; b@y.example".</summary>
        Public Shared Sub AddAddresses(ByVal list As List(Of String), ByVal addresses As String)
            If String.IsNullOrEmpty(addresses) Then Return
            For Each address As String In addresses.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If address.Trim().Length > 0 Then list.Add(address.Trim())
            Next
        End Sub
    End Class

    Public NotInheritable Class Outbox

        Private Sub New()
        End Sub

        Public Shared Function Folder() As String
            Dim configured As String = Nothing
            Try
                configured = ConfigurationManager.AppSettings("MailOutbox")
            Catch ex As ConfigurationErrorsException
            End Try
            If String.IsNullOrEmpty(configured) Then configured = Environment.GetEnvironmentVariable("MAIL_OUTBOX")
            If String.IsNullOrEmpty(configured) Then configured = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MailOutbox")
            Return configured
        End Function

        ''' <summary>The account the messages are sent from.</summary>
        Public Shared Function Sender() As String
            Return Environment.UserName & "@" & Environment.MachineName
        End Function

        ''' <summary>
        ''' Writes the message as an .eml file into the outbox and returns its path. Every attachment
        ''' file must exist.
        ''' </summary>
        Public Shared Function Send(ByVal mail As OutgoingMail) As String
            For Each attachment As MailFile In mail.Attachments
                If Not File.Exists(attachment.PathName) Then
                    Throw New FileNotFoundException("The attachment file was not found.", attachment.PathName)
                End If
            Next
            If mail.To.Count + mail.Cc.Count + mail.Bcc.Count = 0 Then
                Throw New InvalidOperationException("There must be at least one name in the To, Cc, or Bcc box.")
            End If

            Dim boundary As String = "=_" & Guid.NewGuid().ToString("N")
            Dim text As New StringBuilder()
            Header(text, "From", Sender())
            If mail.To.Count > 0 Then Header(text, "To", String.Join(", ", mail.To))
            If mail.Cc.Count > 0 Then Header(text, "Cc", String.Join(", ", mail.Cc))
            If mail.Bcc.Count > 0 Then Header(text, "Bcc", String.Join(", ", mail.Bcc))
            Header(text, "Subject", Encoded(mail.Subject))
            Header(text, "Date", DateTime.Now.ToString("ddd, dd MMM yyyy HH:mm:ss ", Globalization.CultureInfo.InvariantCulture) & DateTime.Now.ToString("zzz").Replace(":", ""))
            Header(text, "Message-ID", "<" & Guid.NewGuid().ToString("N") & "@" & Environment.MachineName & ">")
            Header(text, "MIME-Version", "1.0")
            Header(text, "Content-Type", "multipart/mixed; boundary=""" & boundary & """")
            text.Append(vbCrLf)

            text.Append("--" & boundary & vbCrLf)
            Header(text, "Content-Type", If(mail.IsHtml, "text/html", "text/plain") & "; charset=utf-8")
            Header(text, "Content-Transfer-Encoding", "base64")
            text.Append(vbCrLf)
            Base64Lines(text, Encoding.UTF8.GetBytes(If(mail.Body, "")))

            For Each attachment As MailFile In mail.Attachments
                Dim name As String = Encoded(If(String.IsNullOrEmpty(attachment.FileName), Path.GetFileName(attachment.PathName), attachment.FileName))
                text.Append("--" & boundary & vbCrLf)
                Header(text, "Content-Type", "application/octet-stream; name=""" & name & """")
                Header(text, "Content-Transfer-Encoding", "base64")
                Header(text, "Content-Disposition", "attachment; filename=""" & name & """")
                text.Append(vbCrLf)
                Base64Lines(text, File.ReadAllBytes(attachment.PathName))
            Next
            text.Append("--" & boundary & "--" & vbCrLf)

            Dim folderPath As String = Folder()
            Directory.CreateDirectory(folderPath)
            Dim emlPath As String = Path.Combine(folderPath, DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".eml")
            File.WriteAllText(emlPath, text.ToString(), New UTF8Encoding(False))
            Return emlPath
        End Function

        Private Shared Sub Header(ByVal text As StringBuilder, ByVal name As String, ByVal value As String)
            text.Append(name & ": " & value & vbCrLf)
        End Sub

        ''' <summary>Header text as is when it is plain ASCII, else as an RFC 2047 encoded word.</summary>
        Private Shared Function Encoded(ByVal value As String) As String
            If value Is Nothing Then Return ""
            If value.All(Function(c) c >= " "c AndAlso AscW(c) < 127 AndAlso c <> """"c) Then Return value
            Return "=?utf-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(value)) & "?="
        End Function

        Private Shared Sub Base64Lines(ByVal text As StringBuilder, ByVal data As Byte())
            Dim encoded As String = Convert.ToBase64String(data)
            For i As Integer = 0 To encoded.Length - 1 Step 76
                text.Append(encoded.Substring(i, Math.Min(76, encoded.Length - i)) & vbCrLf)
            Next
        End Sub

    End Class

End Namespace

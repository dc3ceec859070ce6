' Stand-in for a mail client's compose window (outside code): shows a message with its recipients,
' subject, body and attachments for the user to change; Send writes it into the outbox (Outbox.Send),
' Cancel drops it.
Imports System.Windows.Forms

Namespace MailClient

    Public Class ComposeForm
        Inherits Form

        Private ReadOnly mMail As OutgoingMail
        Private ReadOnly txtTo As New TextBox With {.Name = "txtTo"}
        Private ReadOnly txtCc As New TextBox With {.Name = "txtCc"}
        Private ReadOnly txtBcc As New TextBox With {.Name = "txtBcc"}
        Private ReadOnly txtSubject As New TextBox With {.Name = "txtSubject"}
        Private ReadOnly txtBody As New TextBox With {.Name = "txtBody", .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
        Private ReadOnly lstFiles As New ListBox With {.Name = "lstFiles", .Dock = DockStyle.Bottom, .Height = 60}
        Private WithEvents btnSend As New Button With {.Name = "btnSend", .Text = "&Send"}
        Private WithEvents btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel"}

        ''' <summary>The .eml file written by Send, or Nothing.</summary>
        Public Property SentFile As String

        Public Sub New(ByVal mail As OutgoingMail)
            mMail = mail
            Text = If(String.IsNullOrEmpty(mail.Subject), "Untitled", mail.Subject) & " - Message"
            Size = New Drawing.Size(640, 480)
            StartPosition = FormStartPosition.CenterScreen
            TopMost = True

            Dim fields As New TableLayoutPanel With {.Dock = DockStyle.Top, .ColumnCount = 2, .RowCount = 5, .AutoSize = True}
            fields.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 70))
            fields.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            Dim row As Integer = 0
            For Each entry As KeyValuePair(Of String, TextBox) In New Dictionary(Of String, TextBox) From {
                    {"To...", txtTo}, {"Cc...", txtCc}, {"Bcc...", txtBcc}, {"Subject:", txtSubject}}
                fields.Controls.Add(New Label With {.Text = entry.Key, .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, row)
                entry.Value.Dock = DockStyle.Fill
                fields.Controls.Add(entry.Value, 1, row)
                row += 1
            Next
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
            buttons.Controls.Add(btnCancel)
            buttons.Controls.Add(btnSend)
            Controls.Add(txtBody)
            Controls.Add(lstFiles)
            Controls.Add(buttons)
            Controls.Add(fields)
            AcceptButton = Nothing
            CancelButton = btnCancel

            txtTo.Text = String.Join("; ", mail.To)
            txtCc.Text = String.Join("; ", mail.Cc)
            txtBcc.Text = String.Join("; ", mail.Bcc)
            txtSubject.Text = mail.Subject
            txtBody.Text = If(mail.Body, "").Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            For Each attachment As MailFile In mail.Attachments
                lstFiles.Items.Add(If(String.IsNullOrEmpty(attachment.FileName), attachment.PathName, attachment.FileName))
            Next
        End Sub

        Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
            mMail.To.Clear()
            mMail.Cc.Clear()
            mMail.Bcc.Clear()
            OutgoingMail.AddAddresses(mMail.To, txtTo.Text)
            OutgoingMail.AddAddresses(mMail.Cc, txtCc.Text)
            OutgoingMail.AddAddresses(mMail.Bcc, txtBcc.Text)
            mMail.Subject = txtSubject.Text
            mMail.Body = txtBody.Text
            Try
                SentFile = Outbox.Send(mMail)
                DialogResult = DialogResult.OK
            Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is IO.IOException
                MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Sub

        Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
            DialogResult = DialogResult.Cancel
        End Sub

        ''' <summary>Shows the message modally; True when the user sent it.</summary>
        Public Shared Function Compose(ByVal mail As OutgoingMail) As Boolean
            Using form As New ComposeForm(mail)
                Return form.ShowDialog() = DialogResult.OK
            End Using
        End Function

    End Class

End Namespace

Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Send: BelreLin's File > Send mails the open report as the user names it in the Send Report
''' dialog, through the mail path (013 MailSendManager, the launcher FenvoZaLauncher64.exe and the
''' stand-in mail client, registered as the user's default before the mail set-up is first read).
''' The mail has no recipient, so the client's compose window comes up and the user sends it.
''' Zipped, the PDF goes through zip.exe in the program folder and the mail holds the zip.
''' </summary>
Public Class ReportSendTests

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SendMailsTheReportAsPdf(ByVal zipped As Boolean)
        MailClient.Program.Register(True)
        Dim report As String = ReportRun.SampleCopy()
        Dim outbox As String = MailClient.Outbox.Folder()
        Dim sent As Func(Of String()) = Function() If(Directory.Exists(outbox), Directory.GetFiles(outbox, "*.eml"), New String() {})
        Dim sentBefore As New HashSet(Of String)(sent())
        Dim main As BelreLin.MainForm = ReportRun.Show(Function() New BelreLin.MainForm() With {.CommandLine = New TalmeLio.CommandLine({"BelreLin.exe", report})})
        Try
            ' File > Send...
            main.BeginInvoke(New Action(Sub() DirectCast(main.MainMenuStrip.Items("mmiFile"), ToolStripMenuItem).DropDownItems("mmiSend").PerformClick()))
            Dim dialog As Form = Nothing
            Assert.True(ViewerHost.WaitFor(Function()
                                               dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "SendForm" AndAlso f.IsHandleCreated)
                                               Return dialog IsNot Nothing
                                           End Function), "no Send Report dialog")
            ' The name offered is the report's; PDF is the format chosen at first.
            dialog.Invoke(Sub()
                              ReportRun.Find(Of CheckBox)(dialog, "mchkZip").Checked = zipped
                              ReportRun.Find(Of Button)(dialog, "mbtnOK").PerformClick()
                          End Sub)

            ' The subject names the attachment without its folder.
            Dim attachment As String = If(zipped, "sample.zip", "sample.pdf")
            Assert.True(MailUser.SendTo("DRADEREX Data File - " & attachment & " - Message", "Boss@Example.com"), "no compose window")
            Dim eml As String = Nothing
            Assert.True(ViewerHost.WaitFor(Function()
                                               Dim newest As String = sent().FirstOrDefault(Function(f) Not sentBefore.Contains(f))
                                               If newest IsNot Nothing Then eml = File.ReadAllText(newest)
                                               Return eml IsNot Nothing AndAlso Not FenvoZa.Messaging.MailSendManager.Busy
                                           End Function, 60000), "the mail was not sent")
            Assert.Contains(vbCrLf & "To: Boss@Example.com" & vbCrLf, eml)
            Dim attached As Match = Regex.Match(eml, "filename=""" & Regex.Escape(attachment) & """\r\n(?:.+\r\n)*\r\n([A-Za-z0-9+/=\r\n]+)")
            Assert.True(attached.Success, "no " & attachment & " attached")
            Dim pdf As String = Path.ChangeExtension(report, "pdf")
            File.WriteAllBytes(Path.ChangeExtension(report, Path.GetExtension(attachment)), Convert.FromBase64String(attached.Groups(1).Value.Replace(vbCrLf, "")))
            If zipped Then
                Using archive As ZipArchive = ZipFile.OpenRead(Path.ChangeExtension(report, "zip"))
                    Assert.Equal({"sample.pdf"}, archive.Entries.Select(Function(e) e.FullName).ToArray())
                    archive.Entries(0).ExtractToFile(pdf)
                End Using
            End If
            Assert.Equal(ReportRun.ReportPageWords(report), ReportRun.PdfPageWords(pdf))
        Finally
            ' A launcher still waiting for the user is ended, as the client's exit does.
            SyncLock Draderex.Utils.cUtils.ProcsToKillIfNecessary
                For Each launcher As Process In Draderex.Utils.cUtils.ProcsToKillIfNecessary.ToList()
                    If Not launcher.HasExited Then launcher.Kill()
                Next
            End SyncLock
            main.Invoke(Sub() main.Close())
        End Try
    End Sub
End Class

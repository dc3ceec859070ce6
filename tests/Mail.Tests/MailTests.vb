Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Draderex.Utils
Imports FenvoZa.Messaging
Imports Xunit

''' <summary>
''' MailSendManager hands a mail to FenvoZaLauncher64.exe, which sends it through the handler the
''' mail set-up calls for (Outlook with Redemption when the default client has Extended MAPI, Simple
''' MAPI otherwise); the stand-in mail client writes it into its outbox as an .eml file, and the
''' launcher's status and stage come back to the callback. The stand-in is registered as the user's
''' default mail client before MailSendManager first reads the set-up.
''' </summary>
Public Class MailTests
    Implements IDisposable

    Private Shared ReadOnly sFiles As String = Path.Combine(Path.GetTempPath(), "Mail.Tests")

    Shared Sub New()
        MailClient.Program.Register(True)
        ' A main form for GarreFenDlg's error dialogs, as mdiMain is in the client.
        Dim main As New Form With {.Text = "Main", .ShowInTaskbar = False}
        main.Show()
        cUtils.MdiMainForm = main
        GarreFenDlg.StartErrorLogging()
        Directory.CreateDirectory(sFiles)
    End Sub

    ''' <summary>
    ''' The launcher leaves the transport file beside the DLL when it cannot read the mail from it
    ''' (as with a missing attachment).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each left As String In Directory.GetFiles(Application.StartupPath, "email_transport_*.txt")
            File.Delete(left)
        Next
    End Sub

    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 60000) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(20)
        Loop While sw.ElapsedMilliseconds < milliseconds
        Return condition()
    End Function

    ''' <summary>The error dialog once it is on screen (asserted within 15 s).</summary>
    Private Shared Function WaitForErrorDialog() As GarreFenFrm
        Dim dialog As GarreFenFrm = Nothing
        Assert.True(WaitFor(Function()
                                dialog = Application.OpenForms.OfType(Of GarreFenFrm)().FirstOrDefault(Function(f) f.Visible)
                                Return dialog IsNot Nothing
                            End Function, 15000))
        Return dialog
    End Function

    Private Shared Function NewFile(ByVal name As String, ByVal content As Byte()) As String
        Dim filePath As String = Path.Combine(sFiles, name)
        File.WriteAllBytes(filePath, content)
        Return filePath
    End Function

    ''' <summary>Sends through MailSendManager and returns the mail the callback gets.</summary>
    Private Shared Function SendAndWait(ByVal mail As Email) As Email
        Dim done As Email = Nothing
        Assert.True(MailSendManager.SendMail(mail, Sub(sent) done = sent), "the send was not accepted")
        Assert.True(WaitFor(Function() done IsNot Nothing), "the callback did not come")
        Assert.True(WaitFor(Function() Not MailSendManager.Busy))
        Return done
    End Function

    ''' <summary>The .eml in the outbox with this subject: its headers and its parts (headers, decoded bytes).</summary>
    Private Shared Function SentMail(ByVal subject As String) As (Headers As String, Parts As List(Of (Head As String, Data As Byte())))
        Dim eml As String = Nothing
        Dim outbox As String = MailClient.Outbox.Folder()
        WaitFor(Function()
                    eml = If(Directory.Exists(outbox), Directory.GetFiles(outbox, "*.eml").Select(Function(f) File.ReadAllText(f)).FirstOrDefault(Function(t) t.Contains(vbCrLf & "Subject: " & subject & vbCrLf)), Nothing)
                    Return eml IsNot Nothing
                End Function, 5000)
        If eml Is Nothing Then Return Nothing
        Dim boundary As String = "--" & Regex.Match(eml, "boundary=""([^""]+)""").Groups(1).Value
        Dim chunks As String() = eml.Split(New String() {boundary}, StringSplitOptions.None)
        Dim parts As New List(Of (Head As String, Data As Byte()))
        For Each chunk As String In chunks.Skip(1).TakeWhile(Function(c) Not c.StartsWith("--"))
            Dim bodyStart As Integer = chunk.IndexOf(vbCrLf & vbCrLf)
            parts.Add((chunk.Substring(0, bodyStart), Convert.FromBase64String(chunk.Substring(bodyStart).Replace(vbCrLf, ""))))
        Next
        Return (chunks(0), parts)
    End Function

    <Fact>
    Public Sub CreateMailAndSendMail_SendTwoAttachmentsUnattended_ThroughRedemptionAndThroughSimpleMapi()
        Dim report As Byte() = Text.Encoding.ASCII.GetBytes("REPORT LINE 1" & vbCrLf & "REPORT LINE 2")
        Dim pdf As Byte() = {&H25, &H50, &H44, &H46, 0, 1, 2, 255}
        ' Outlook with Extended MAPI: the Hybrid Redemption handler, which sends an HTML body
        ' (Outlook version 16); Simple MAPI only: the Simple MAPI handler, plain text.
        For Each handler In {(Outlook:=False, BodyType:="text/plain"), (Outlook:=True, BodyType:="text/html")}
            MailClient.Program.Register(handler.Outlook)
            Dim subject As String = "Mail " & Guid.NewGuid().ToString("N")
            Dim files As New List(Of String) From {NewFile("Q1 report.arf", report), NewFile("q1.pdf", pdf)}
            Dim mail As Email = MailSendManager.CreateMail(New List(Of String) From {"First@Example.com", "second@example.com"},
                                                           New List(Of String) From {"copy@example.com"}, New List(Of String),
                                                           subject, "Please see the reports.", files)

            Dim sent As Email = SendAndWait(mail)
            Assert.Same(mail, sent)
            Assert.Equal(EmailSendStatus.SendSuccessful, sent.SendStatus)
            Assert.Equal(EmailSendStage.Completed, sent.SendStage)
            Assert.Equal(MailSendType.Unattended, sent.SendType)
            ' The safe copies are gone and the attachments point at the files again.
            Assert.Equal(files, sent.Attachments.Select(Function(a) a.FilePathName).ToList())

            Dim eml = SentMail(subject)
            Assert.NotNull(eml.Headers)
            Assert.Contains(vbCrLf & "To: first@example.com, second@example.com" & vbCrLf, eml.Headers)
            Assert.Contains(vbCrLf & "Cc: copy@example.com" & vbCrLf, eml.Headers)
            Assert.Equal(3, eml.Parts.Count)
            Assert.Contains("Content-Type: " & handler.BodyType, eml.Parts(0).Head)
            Assert.Contains("Please see the reports.", Text.Encoding.UTF8.GetString(eml.Parts(0).Data))
            Assert.Contains("filename=""Q1 report.arf""", eml.Parts(1).Head)
            Assert.Equal(report, eml.Parts(1).Data)
            Assert.Contains("filename=""q1.pdf""", eml.Parts(2).Head)
            Assert.Equal(pdf, eml.Parts(2).Data)
        Next
    End Sub

    <Fact>
    Public Sub SendMail_WithAMissingAttachment_FailsInTheLauncher_AndTheWarningIsLogged()
        MailClient.Program.Register(True)
        Dim subject As String = "Missing attachment " & Guid.NewGuid().ToString("N")
        Dim missing As String = Path.Combine(sFiles, "gone " & Guid.NewGuid().ToString("N") & ".pdf")
        Dim mail As Email = MailSendManager.CreateMail(New List(Of String) From {"first@example.com"}, New List(Of String), New List(Of String),
                                                       subject, "Body", New List(Of String) From {NewFile("here.txt", {65}), missing})

        Dim sent As Email = SendAndWait(mail)
        Assert.Equal(EmailSendStatus.Failed, sent.SendStatus)
        Assert.Equal(EmailSendStage.OperationCancelled, sent.SendStage)
        Assert.Null(SentMail(subject).Headers)
        GarreFenDlg.DeQueLogFileRecords()
        Dim log As String
        Using reader As New StreamReader(New FileStream(GarreFenDlg.LogFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            log = reader.ReadToEnd()
        End Using
        Assert.Contains("WARNING : Email was not sent successfully. The process failed during Init/Setup of the MailHandler.", log)
        Assert.Contains("An exception was thrown while trying to create the mail message from the email transport file", log)
    End Sub

    <Fact>
    Public Sub CreateMail_DropsAnInvalidAddress_AndTellsTheUser()
        Dim shown As String = Nothing
        Dim mail As Email = CreateMailAnsweringTheDialog({"good@example.com", "not an address"}, shown)

        Assert.Equal({"good@example.com"}, mail.To.Select(Function(a) a.Address).ToArray())
        Assert.NotNull(shown)
        Assert.StartsWith("The following email addres(es) assigned to this file are not valid: 'not an address'.", shown)
    End Sub

    <Fact>
    Public Sub CreateMail_DropsAnInvalidAddressWithBlanksAroundIt()
        Dim mail As Email = CreateMailAnsweringTheDialog({"good@example.com", " not an address "}, Nothing)

        Assert.Equal({"good@example.com"}, mail.To.Select(Function(a) a.Address).ToArray())
    End Sub

    ''' <summary>CreateMail to these addresses; the message it shows about them is answered, and
    ''' its text is kept in shown.</summary>
    Private Shared Function CreateMailAnsweringTheDialog(ByVal addresses As String(), ByRef shown As String) As Email
        Dim text As String = Nothing
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    Dim dialog As DraderexMessage = Application.OpenForms.OfType(Of DraderexMessage)().FirstOrDefault(Function(f) f.Visible)
                                    If dialog Is Nothing Then Return
                                    answer.Stop()
                                    text = dialog.lblMessage.Text
                                    dialog.Button1.PerformClick()
                                End Sub
        answer.Start()
        Dim mail As Email = MailSendManager.CreateMail(New List(Of String)(addresses), New List(Of String),
                                                       New List(Of String), "Subject", "Body", New List(Of String))
        answer.Dispose()
        shown = text
        Return mail
    End Function

    <Fact>
    Public Sub SendMail_ModalThroughSimpleMapi_CancelledInTheComposeWindow_IsNotReportedAsSent()
        MailClient.Program.Register(False)
        Dim subject As String = "Cancelled " & Guid.NewGuid().ToString("N")
        Dim mail As Email = MailSendManager.CreateMail(New List(Of String) From {"first@example.com"}, New List(Of String), New List(Of String),
                                                       subject, "Body", New List(Of String))
        Dim done As Email = Nothing
        Try
            Assert.True(MailSendManager.SendMail(mail, Sub(sent) done = sent, MailSendType.Modal))
            ' The user cancels the mail client's compose window (its Cancel button answers Escape).
            Dim window As String = ""
            Assert.True(WaitFor(Function()
                                    Using xdotool As Process = Process.Start(New ProcessStartInfo("xdotool", "search --onlyvisible --name ""^" & subject & " - Message$""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                                        window = xdotool.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
                                        xdotool.WaitForExit()
                                    End Using
                                    Return window IsNot Nothing
                                End Function), "no compose window")
            Using xdotool As Process = Process.Start("xdotool", "windowfocus " & window & " key --window " & window & " Escape")
                xdotool.WaitForExit()
            End Using

            Assert.True(WaitFor(Function() done IsNot Nothing, 30000), "the callback did not come")
            Assert.NotEqual(EmailSendStatus.SendSuccessful, done.SendStatus)
            Assert.Null(SentMail(subject).Headers)
        Finally
            ' A launcher still waiting for the user is ended, as the client's exit does.
            SyncLock cUtils.ProcsToKillIfNecessary
                For Each launcher As Process In cUtils.ProcsToKillIfNecessary.ToList()
                    If Not launcher.HasExited Then launcher.Kill()
                Next
            End SyncLock
            WaitFor(Function() Not MailSendManager.Busy)
            MailClient.Program.Register(True)
        End Try
    End Sub

    <Fact>
    Public Sub SendMail_WhenTheSendCannotBeSetUp_StillCallsBackAndTakesTheNextMail()
        Dim mail As Email = MailSendManager.CreateMail(New List(Of String) From {"first@example.com"}, New List(Of String), New List(Of String),
                                                       "Not set up " & Guid.NewGuid().ToString("N"), "Body", New List(Of String))
        ' The launcher's log cannot be made, so the manager never starts the launcher.
        mail.LogFilePathName = Path.Combine(sFiles, "no such folder", "email_log.txt")
        Dim done As Email = Nothing
        Assert.True(MailSendManager.SendMail(mail, Sub(sent) done = sent))
        Assert.True(WaitFor(Function() done IsNot Nothing AndAlso Not MailSendManager.Busy, 15000), "the callback did not come")
        Assert.Same(mail, done)
        Assert.Equal(EmailSendStatus.NotSet, done.SendStatus)
        Dim dialog As GarreFenFrm = WaitForErrorDialog()
        Assert.Contains("An Unexpected exception occurred in the email process.", dialog.ErrString)
        dialog.Close()
    End Sub

    <Fact>
    Public Sub SendMail_TheSameMailAgainAndAgainWithinThreeSeconds_TripsTheRunawayGuard()
        Dim state As FieldInfo = GetType(MailSendManager).GetField("_runawayState", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim checkList As Object = GetType(MailSendManager).GetField("_runawayCheckList", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        ' A mail whose attachment is missing fails at once in the launcher, so it can be sent
        ' again and again quickly, as a caller retrying a failed mail would.
        Dim missing As String = Path.Combine(sFiles, "never there.pdf")
        Try
            Dim started = Stopwatch.StartNew()
            For attempt As Integer = 1 To 5
                Dim mail As Email = MailSendManager.CreateMail(missing)
                mail.To.Add("first@example.com")
                SendAndWait(mail)
                Assert.False(MailSendManager.RunawayState)
            Next
            Assert.True(started.Elapsed.TotalSeconds < 3, "five sends took " & started.Elapsed.TotalSeconds & " s")

            Dim sixth As Email = MailSendManager.CreateMail(missing)
            sixth.To.Add("first@example.com")
            Assert.False(MailSendManager.SendMail(sixth, Sub(sent) Return))
            Assert.True(MailSendManager.RunawayState)
            Dim dialog As GarreFenFrm = WaitForErrorDialog()
            Assert.StartsWith("WARNING : Multiple attempts to send the same exact email", dialog.ErrString)
            dialog.Close()
            ' Refused from now on, even for another mail.
            Assert.False(MailSendManager.SendMail(MailSendManager.CreateMail(New List(Of String)), Sub(sent) Return))
        Finally
            ' As a restart of the client would, so that the other tests can send.
            state.SetValue(Nothing, False)
            checkList.GetType().GetMethod("Clear").Invoke(checkList, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DorreVikMailCore_SendsOneMail()
        MailClient.Program.Register(True)
        Dim core As New DorreVik.MailCore
        Dim subject As String = "MailCore " & Guid.NewGuid().ToString("N")
        Dim folder As String = Path.Combine(sFiles, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllBytes(Path.Combine(folder, "core.txt"), {67, 79, 82, 69})
        File.WriteAllBytes(Path.Combine(folder, "two.txt"), {50})
        Dim mail As Email = core.CreateMail(New List(Of String) From {"first@example.com"}, New List(Of String), New List(Of String), subject, "From the core.",
                                            New List(Of String) From {Path.Combine(folder, "core.txt"), Path.Combine(folder, "two.txt")})
        Dim done As Email = Nothing
        Assert.True(core.SendMail(mail, Sub(sent) done = sent))
        Assert.True(WaitFor(Function() done IsNot Nothing AndAlso Not core.Busy))
        Assert.Equal(EmailSendStatus.SendSuccessful, done.SendStatus)
        Assert.Equal(MailSendType.SendUnattended, core.LastMailSendType)
        Dim eml = SentMail(subject)
        Assert.NotNull(eml.Headers)
        Assert.Equal({67, 79, 82, 69}, eml.Parts(1).Data)
        ' Both sent files share a folder: the cleanup deletes them, then the emptied folder.
        core.RemoveSafeAttachmentsFromLastEmailSent()
        Assert.False(Directory.Exists(folder))
        Assert.Empty(core.LastEmailSent.Attachments)
    End Sub

End Class

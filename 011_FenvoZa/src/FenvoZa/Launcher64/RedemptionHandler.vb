' Sends one mail message through an Outlook Redemption session in three stages (logon, send,
' logoff), retrying each on exceptions, while a background watcher thread times each stage and
' asks the user whether to keep waiting. The main thread runs DoLogon, DoSend and DoLogoff in
' order. Each success sets a Boolean flag and an AutoResetEvent, which releases the watcher from
' the matching WatchLogon, WatchSend or WatchLogoff wait. The watcher handles the stages in the
' same order, so it starts timing the send only after logon is confirmed. A failed or aborted
' stage on either thread writes the log and ends the whole process with End, so SendMail reaches
' its final WriteLog only after all three stages succeed.
Option Explicit On
Imports System.Windows.Forms
Imports FenvoZa.Messaging


Namespace FenvoZa.Launcher64

    ''' <summary>
    ''' Two threads share state here: the thread that calls SendMail does the Redemption work, and
    ''' the watcher thread only waits, shows timeout dialogs and may end the process.
    ''' </summary>
    Friend Class RedemptionHandler

        Inherits MailHandler

        ''' <summary>
        ''' Guards the writes of the three continue flags made in SendMail.
        ''' </summary>
        Private ReadOnly _SyncLocker As New Object

        ''' <summary>
        ''' Pause in milliseconds between failed attempts in the Do methods, so a failing Redemption
        ''' call is not retried in a tight loop.
        ''' </summary>
        Private Const _RestTime As Integer = 100

        ''' <summary>
        ''' One event per stage, set by the main thread on success; each watcher waits on its own
        ''' event with a timeout, and a timeout triggers a dialog.
        ''' </summary>
        Private _LogonSignal As New Threading.AutoResetEvent(False)
        Private _SendMailSignal As New Threading.AutoResetEvent(False)
        Private _LogoffSignal As New Threading.AutoResetEvent(False)

        ''' <summary>
        ''' Written by the main thread and read by the watcher loops; once true, the matching
        ''' watcher loop exits, even if the user answers No on a dialog that was already open.
        ''' </summary>
        Private _CanContinuePastLogon As Boolean
        Private _CanContinuePastSend As Boolean
        Private _CanContinuePastLogoff As Boolean

        ''' <summary>
        ''' Created afresh on every logon attempt and reused by DoSend and DoLogoff, so logon must
        ''' succeed before either of them runs.
        ''' </summary>
        Private _RdoSession As Redemption.RDOSession

        ''' <summary>
        ''' Passes everything to MailHandler, which supplies MailMessage, MapiInfo, the timeout
        ''' settings and the logging helpers used below.
        ''' </summary>
        Public Sub New(ByVal theMailMessage As Net.Mail.MailMessage, _
                            ByVal sysMapiInfo As SystemMAPIInfo, _
                            ByRef logWriter As MailLogWriter)
            MyBase.New(theMailMessage, sysMapiInfo, logWriter)
        End Sub

        ''' <summary>
        ''' sendType is not read here; the stage order logon, send, logoff is fixed.
        ''' </summary>
        Public Overrides Sub SendMail(ByVal sendType As MailSendType)

            Dim logoffSuccess As Boolean

            Dim canceledDialogDisplayed As Boolean = False

            ' Started before logon so the logon timeout clock is already running; as a background
            ' thread it does not keep the process alive once the main work ends.
            Dim watcherThread As Threading.Thread
            watcherThread = New Threading.Thread(AddressOf Watcher)
            watcherThread.Name = "Watcher"
            watcherThread.IsBackground = True
            watcherThread.Start()

            ' _SendStage records the last step passed, and WriteLog runs with whatever stage was
            ' reached when a failure ends the process.
            _SendStatus = EmailSendStatus.NotInitialized
            _SendStage = FenvoZa.Messaging.EmailSendStage.EmailMessageLoaded

            ' The flag and event are set again here after DoLogon has already set them; an
            ' AutoResetEvent that is set twice stays signalled only once.
            Dim logonSuccess As Boolean = DoLogon()
            If logonSuccess = True Then
                SyncLock _SyncLocker
                    _CanContinuePastLogon = True
                End SyncLock

                _LogonSignal.Set()

                LogInformation("Outlook Redemption Logon successful.")
            Else
                ' End terminates the application immediately, so no failure result is ever
                ' returned to the caller.
                WriteLog()
                End
            End If

            _SendStage = FenvoZa.Messaging.EmailSendStage.Logon

            Dim sendSuccess As Boolean = DoSend()
            If sendSuccess = True Then
                SyncLock _SyncLocker
                    _CanContinuePastSend = True
                End SyncLock

                _SendMailSignal.Set()

                LogInformation("Outlook Redemption unattended SendMail successful.")
            Else
                WriteLog()
                End
            End If

            _SendStage = FenvoZa.Messaging.EmailSendStage.SendSuccessful

            logoffSuccess = DoLogoff()
            If logoffSuccess = True Then
                SyncLock _SyncLocker
                    _CanContinuePastLogoff = True
                End SyncLock

                _LogoffSignal.Set()

                LogInformation("Outlook Redemption Logoff successful.")
            Else
                WriteLog()
                End
            End If

            ' The status becomes SendSuccessful only after logoff has succeeded as well, not right
            ' after the send.
            _SendStatus = FenvoZa.Messaging.EmailSendStatus.SendSuccessful

            _SendStage = FenvoZa.Messaging.EmailSendStage.Logoff

            WriteLog()

        End Sub

        ''' <summary>
        ''' Retries logon until it succeeds or _maxTimeoutIterations attempts have failed. For
        ''' example, with a limit of 3, attempts 1 and 2 fail and each sleeps 100 ms, and the third
        ''' failure returns False without sleeping.
        ''' </summary>
        Private Function DoLogon() As Boolean

            Dim success As Boolean

            Dim timeoutCount As Integer = 0
            While success = False
                Try
                    timeoutCount += 1

                    ' A new session is created on each attempt, so a half-initialised session from
                    ' a failed attempt is never reused.
                    _RdoSession = RedemptionLoader.new_RDOSession

                    _RdoSession.Logon()
                    success = True
                Catch ex As Exception
                    HandleException(ex, "Outlook Redemption", "Logon")
                    If (timeoutCount >= _maxTimeoutIterations) Then
                        Return False
                    End If
                End Try

                If success = True Then
                    _CanContinuePastLogon = True
                    _LogonSignal.Set()
                    Return True
                End If

                Threading.Thread.Sleep(_RestTime)
            End While

            Return False

        End Function

        ''' <summary>
        ''' Runs on the watcher thread. Each _loginMilisecondsTimeout wait that ends without the
        ''' signal counts as one timeout. Because the check is "greater than", with a limit of 3 the
        ''' first three timeouts each show the retry dialog, and the fourth shows FormMaxTries and
        ''' aborts.
        ''' </summary>
        Private Sub WatchLogon()

            Dim timeoutCount As Integer = 0

            Try

                While _CanContinuePastLogon = False

                    Dim timedOut As Boolean = Not _LogonSignal.WaitOne(_loginMilisecondsTimeout)
                    If timedOut = True Then
                        timeoutCount += 1

                        If timeoutCount > _maxTimeoutIterations Then
                            Using formMaxTimeout As New FormMaxTries(_MaxDialogDisplayMilliseconds)
                                formMaxTimeout.ShowDialog()
                            End Using

                            Throw New Exception("Max Number of Logon timeout iterations reached. System Aborted.")
                        Else

                            Using formTimeout As New FormSendMailInitTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient)
                                Dim dlgResult As DialogResult = formTimeout.ShowDialog()
                                ' Any result other than No counts as a choice to keep waiting.
                                If dlgResult = DialogResult.No Then

                                    ' The flag is checked again because logon may have completed
                                    ' while the dialog was open; in that case the No is ignored.
                                    If _CanContinuePastLogon = False Then
                                        Throw New Exception("Logon Timeout. User Aborted.")
                                    End If
                                Else
                                    LogInformation("Outlook Redemption Logon timed-out. User chose to retry.")
                                End If
                            End Using
                        End If
                    End If

                End While
            Catch ex As Exception
                HandleException(ex, "Outlook Redemption", "Logon")
                ' WriteLog followed by End stops the main thread's work too, even if it is in the
                ' middle of a stage.
                WriteLog()
                End
            End Try

        End Sub

        ''' <summary>
        ''' Each attempt builds a completely new message, so recipients and attachments from a
        ''' failed attempt are not added twice to the same item. On an exception the user is offered
        ''' a retry, until the attempt count reaches _maxTimeoutIterations.
        ''' </summary>
        Private Function DoSend() As Boolean

            Dim success As Boolean
            Dim newMessage As Redemption.RDOMail
            Dim outbox As Redemption.RDOFolder

            Dim timeoutCount As Integer = 0
            While success = False
                Try
                    timeoutCount += 1

                    ' Setting SaveSentMessageFolder below makes the sent copy land in Sent Items
                    ' instead of staying in Drafts.
                    Dim sentMail As Redemption.RDOFolder = _RdoSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderSentMail)

                    ' drops in this folder so sends in the background, and copy of sent email is saved in the sent items folder (no other distinct drop folder)
                    outbox = _RdoSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderDrafts)

                    ' Create a new message
                    newMessage = outbox.Items.Add("IPM.Note")

                    ' To, CC and Bcc are added in separate loops because each recipient's Type
                    ' must be set to match its list; only the address string is passed, not the
                    ' display name.
                    With newMessage
                        ' Set the basic message fields
                        For Each toAddress As System.Net.Mail.MailAddress In MailMessage.To
                            Dim recip As Redemption.RDORecipient = .Recipients.Add(toAddress.Address)
                            recip.Type = Redemption.rdoRecipientType.olTo
                        Next
                        For Each ccAddress As System.Net.Mail.MailAddress In MailMessage.CC
                            Dim recip As Redemption.RDORecipient = .Recipients.Add(ccAddress.Address)
                            recip.Type = Redemption.rdoRecipientType.olCC
                        Next
                        For Each bccAddress As System.Net.Mail.MailAddress In MailMessage.Bcc
                            Dim recip As Redemption.RDORecipient = .Recipients.Add(bccAddress.Address)
                            recip.Type = Redemption.rdoRecipientType.olBCC
                        Next

                        ' Resolve the recipients against the GAL
                        .Recipients.ResolveAll()

                        .Subject = MailMessage.Subject

                        ' Each attachment is added by its file path, so the file must still exist
                        ' when this runs.
                        For Each attachment As FenvoZa.Messaging.FileAttachment In MailMessage.Attachments
                            .Attachments.Add(attachment.FilePathName)
                        Next

                        ' The body is always sent as plain text, so any HTML in MailMessage.Body
                        ' arrives as literal markup.
                        .BodyFormat = Redemption.rdoBodyFormat.olFormatPlain
                        .Body = MailMessage.Body

                        .SaveSentMessageFolder = sentMail

                        .Send()
                    End With

                    success = True

                Catch ex As Exception
                    HandleException(ex, "Outlook Redemption", "Send Mail")

                    ' When the limit is reached, the method returns False without asking, and
                    ' SendMail then ends the process.
                    If timeoutCount >= _maxTimeoutIterations Then
                        Return False
                    Else

                        Dim quest As String = "Outlook Redemption reported an error in the email sending process. Your email may not have been sent. Would you like to retry sending the email or cancel out of the process?"
                        Dim retry As String = "Retry"
                        Dim cancel As String = "Cancel"
                        Using formYesNo As New FormYesNo(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient, "Sendmail Retry", quest, retry, cancel)

                            Dim dlgResult As DialogResult = formYesNo.ShowDialog()

                            ' Cancel maps to No and ends the loop; any other result, including the
                            ' dialog closing on its own, falls through to a retry after the rest
                            ' pause.
                            If dlgResult = DialogResult.No Then
                                LogInformation("Outlook Redemption sendmail retry message was shown to user after exception occurred. User Aborted.")
                                Return False
                            Else
                                LogInformation("Outlook Redemption sendmail retry message was shown to user after exception occurred. User Retry Selected.")
                            End If
                        End Using
                    End If
                End Try

                If success = True Then
                    _CanContinuePastSend = True
                    _SendMailSignal.Set()
                    Return True
                End If

                Threading.Thread.Sleep(_RestTime)
            End While

            Return False

        End Function

        ''' <summary>
        ''' Unlike the logon and logoff watchers, this one has no iteration limit; the user can keep
        ''' choosing to wait, each time for _MaxUnattendedSendWaitMilliseconds.
        ''' </summary>
        Private Sub WatchSend()

            ' Captured once, after WatchLogon has returned, and shown in every timeout dialog as a
            ' 12-hour clock time such as "03:45 PM"; the invariant culture keeps the AM/PM marker
            ' in English.
            Dim currentTime As String = Date.Now.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)

            Try

                While _CanContinuePastSend = False

                    Dim timedOut As Boolean = Not _SendMailSignal.WaitOne(_MaxUnattendedSendWaitMilliseconds)
                    If timedOut = True Then
                        Using formTimeout As New FormSendMailUnattendedTimeout(_MaxDialogDisplayMilliseconds, _
                                                                               MapiInfo.DefaultMailClient, _
                                                                               currentTime)
                            Dim dlgResult As DialogResult = formTimeout.ShowDialog()
                            ' If the send finished while the dialog was open, a No answer is
                            ' ignored and the loop exits on the next check.
                            If dlgResult = DialogResult.No Then

                                If _CanContinuePastSend = False Then
                                    Throw New Exception("Unattended Send Mail Timeout. User Aborted.")
                                End If
                            Else
                                LogInformation("Outlook Redemption unattended sendmail timed-out. User chose to retry.")
                            End If
                        End Using
                    End If

                End While

            Catch ex As Exception
                HandleException(ex, "Outlook Redemption", "Send Unattended Mail")
                WriteLog()
                End
            End Try

        End Sub

        ''' <summary>
        ''' Same retry pattern as DoLogon, but it reuses the session from logon instead of creating
        ''' a new one.
        ''' </summary>
        Private Function DoLogoff() As Boolean

            Dim success As Boolean

            Dim timeoutCount As Integer = 0
            While success = False
                Try
                    timeoutCount += 1

                    _RdoSession.Logoff()
                    success = True
                Catch ex As Exception
                    HandleException(ex, "Outlook Redemption", "Logoff")
                    If (timeoutCount >= _maxTimeoutIterations) Then
                        Return False
                    End If
                End Try

                If success = True Then
                    _CanContinuePastLogoff = True
                    _LogoffSignal.Set()
                    Return True
                End If

                Threading.Thread.Sleep(_RestTime)
            End While

            Return False

        End Function

        ''' <summary>
        ''' Mirrors WatchLogon with the same timeout and limit, shows FormLogoutTimeout, and ends
        ''' the process if the user declines or the limit is exceeded.
        ''' </summary>
        Private Sub WatchLogoff()

            Dim timeoutCount As Integer = 0

            Try

                While _CanContinuePastLogoff = False

                    Dim timedOut As Boolean = Not _LogoffSignal.WaitOne(_loginMilisecondsTimeout)
                    If timedOut = True Then
                        timeoutCount += 1

                        ' With a limit of 3, the fourth timeout shows FormMaxTries and aborts.
                        If timeoutCount > _maxTimeoutIterations Then
                            Using formMaxTimeout As New FormMaxTries(_MaxDialogDisplayMilliseconds)
                                formMaxTimeout.ShowDialog()
                            End Using

                            Throw New Exception("Logoff Timeout. Max number of timeout iterations reached. System Aborted.")
                        Else

                            Using formTimeout As New FormLogoutTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient)
                                Dim dlgResult As DialogResult = formTimeout.ShowDialog()
                                If dlgResult = DialogResult.No Then

                                    If _CanContinuePastLogoff = False Then
                                        Throw New Exception("Logoff Timeout. User Aborted.")
                                    End If
                                Else
                                    LogInformation("Outlook Redemption Logoff timed-out. User chose to retry.")
                                End If
                            End Using
                        End If
                    End If
                End While

            Catch ex As Exception
                HandleException(ex, "Outlook Redemption", "Logoff")
                WriteLog()
                End
            End Try

        End Sub

        ''' <summary>
        ''' The watch methods are called in sequence, so each one starts timing only after the
        ''' previous stage's flag became true; a watch method that aborts never returns, because it
        ''' calls End.
        ''' </summary>
        Private Sub Watcher()
            WatchLogon()
            WatchSend()
            WatchLogoff()
        End Sub

    End Class

End Namespace

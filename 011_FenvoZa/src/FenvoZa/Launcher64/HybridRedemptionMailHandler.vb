Imports System.Net.Mail
Imports System.Threading
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports FenvoZa.Messaging
Imports Redemption
Imports Microsoft.Win32
Imports System.Globalization

Namespace FenvoZa.Launcher64

    Public Class HybridRedemptionMailHandler
        Inherits FenvoZa.Launcher64.MailHandler

#Region "Private constants"
#End Region

#Region "Private Instance Property Fields"
        Private ReadOnly _SyncLocker As New Object
        ''' <summary>
        ''' Pause in milliseconds between retries in the Do* loops.
        ''' </summary>
        Private Const _RestTime As Integer = 100
        Private _LogonSignal As New AutoResetEvent(False)
        Private _SendMailSignal As New AutoResetEvent(False)
        Private _LogoffSignal As New AutoResetEvent(False) ' *** Logoff

        Private _CanContinuePastLogon As Boolean
        Private _CanContinuePastSend As Boolean
        Private _CanContinuePastLogoff As Boolean ' *** Logoff
        Private _Outlook As Object
        Private _NS As Object
#End Region

        Public Sub New(ByVal theMailMessage As MailMessage, ByVal sysMapiInfo As SystemMAPIInfo, ByRef logWriter As MailLogWriter)
            MyBase.New(theMailMessage, sysMapiInfo, logWriter)

        End Sub

#Region "Send mail public method"

        ''' <summary>
        ''' Runs logon, send and logoff in strict order on this thread. Each stage sets its flag and
        ''' signal for the watcher. A failed stage writes the log and ends the whole process, so
        ''' this method returns only after all three succeed.
        ''' </summary>
        Public Overrides Sub SendMail(ByVal sendType As MailSendType)
            Dim hasLoadedModal As Boolean = False
            Dim hasLoggedOffOutlook As Boolean
            Dim hasSentUnattendedMail As Boolean
            Dim hasLoggedOnOutlook As Boolean

            ' Started before logon so the first stage is watched from the beginning. As a
            ' background thread it does not keep the process alive after SendMail returns.
            Dim Watcher As New Threading.Thread(AddressOf Me.Watcher)
            Watcher.Name = "Watcher"
            Watcher.IsBackground = True
            Watcher.Start()

            ' This will allow the cancel operations to work (since we have COM interop in this thread.)
            _SendStatus = EmailSendStatus.Pending

            ' Do the main thread work
            _SendStage = EmailSendStage.StartOutlook
            hasLoggedOnOutlook = DoLogon()

            If hasLoggedOnOutlook Then
                SyncLock (_SyncLocker)
                    _CanContinuePastLogon = True
                End SyncLock ' So we open the gate for the Watcher to get to work.
                _LogonSignal.Set() ' Now let Watcher get to work.
            Else
                ' Because we failed to Logon, we will not be able to send the mail, so do not send it.
                ' Note that with Outlook there is no way to force through a logon if outlook is hung.
                ' This restriction only applies if logoff is not successfull.
                WriteLog() ' Write to event log in this context.  Especially important for unattended mode.
                End ' Terminate this instance of FenvoZaLauncherX64.
            End If

            ' --------------------------------------------------
            ' Watcher monitors the above thread from DoLogon() til the raising of the LogonCompleted event.
            ' --------------------------------------------------

            ' Do the main thread work
            _SendStage = EmailSendStage.SendEmail
            hasSentUnattendedMail = DoSend()

            If hasSentUnattendedMail Then
                SyncLock (_SyncLocker)
                    _CanContinuePastSend = True
                End SyncLock ' So we open the gate for the Watcher to get to work.
                _SendMailSignal.Set() ' Now let Watcher get to work.
            Else
                ' Because we failed to send the unattended mail, we should also logoff anyway.
                ' Watcher must be notified.
                DoLogoff() ' *** Logoff
                WriteLog() ' Write to event log in this context.  Especially important for unattended mode.
                End ' Terminate this instance of FenvoZaLauncherX64.
            End If

            ' --------------------------------------------------
            ' Watcher monitors the above thread from DoSend() til the raising of the SendMailCompleted event.
            ' Note that in synchronous mode the user can Cancel or Abort sending the
            ' unattended mail. Watcher will notify the modal dialog so the user is not
            ' given the option to cancel or abort sending the mail, then terminate the
            ' application in SendCanceled or SendAborted events.
            ' --------------------------------------------------


            _SendStage = EmailSendStage.EndOutlook
            hasLoggedOffOutlook = DoLogoff()

            If hasLoggedOffOutlook Then
                SyncLock (_SyncLocker)
                    _CanContinuePastLogoff = True
                End SyncLock ' So we open the gate for the Watcher to get to work.
                _LogoffSignal.Set() ' Now let Watcher get to work.
            Else
                WriteLog() ' Write to event log in this context.  Especially important for unattended mode.
                End ' Terminate this instance of FenvoZaLauncherX64.
            End If
            ' --------------------------------------------------
            ' Watcher monitors the above thread from DoLogoff() til the raising of the LogoffCompleted event.
            ' --------------------------------------------------

            ' Because the code after this point is after the final watcher.  Therefore we notify the modal dialog.
            ' Modal related events are raised.
            _SendStage = EmailSendStage.Completed
            _SendStatus = EmailSendStatus.Succeeded

            ' We now have status completed. So write to msg log in case needed for debugging.
            WriteLog()

        End Sub

#End Region

#Region "Logon methods"
        ''' <summary>
        ''' Creates Outlook late-bound and logs on to MAPI, filling _Outlook and _NS. DoSend and
        ''' DoLogoff depend on both. Returns False only when a handler chooses to abort.
        ''' </summary>
        Private Function DoLogon() As Boolean
            Dim errorCount As Integer
            Dim hasLoggedIn As Boolean
            Dim hasRetried As Boolean

            errorCount = 0

            Do Until hasLoggedIn
                Try
                    hasRetried = False
                    Do Until hasRetried
                        Try
                            ' This technique bypasses the need to access the Outlook primary interop assembly and
                            ' avoids problems if the version of MsOutl.tlb on the client differs from the one used
                            ' to develop Fenvoza.

                            ' CreateObject finds the program by its ProgId, as GetTypeFromProgID with
                            ' CreateInstance does, and also where the runtime has no COM registry.
                            _Outlook = CreateObject("Outlook.Application")
                            _NS = _Outlook.GetNamespace("MAPI") ' Outlook & Redemption

                            ' Profile and password are omitted. The two True arguments are
                            ' ShowDialog and NewSession.
                            _NS.Logon(Missing.Value, Missing.Value, True, True) ' no parameters
                            ' On a multi-account Outlook session we could specify: NS.Logon(OutlookProfileName, , True, True)
                            ' This assumes that FenvoZa is only interested in one account.  One assumes the default (first) account.
                            hasLoggedIn = True
                            hasRetried = True
                        Catch ex As COMException
                            ' Only this error code gets the interactive dialog. If the user does
                            ' not abort, the inner loop creates Outlook and logs on again. Any
                            ' other error goes to the outer Catch.
                            If ex.ErrorCode = TargetComException.ServerExecutionFailed Then ' Specific to this messsage "Mail Client won't start current operation"
                                _HasActiveExceptionDialog = True
                                Dim shouldAbort As Boolean = HandleMailClientWontStart(ex)
                                _HasActiveExceptionDialog = False
                                If shouldAbort Then
                                    Return False
                                End If
                            Else
                                ' Another type of COM exception before calling MAPILogon
                                Throw ex
                            End If

                        Catch ex As Exception
                            Throw ex
                        End Try
                    Loop
                Catch ex As Exception
                    ' When HandleException returns True the logon is abandoned. Otherwise the
                    ' outer loop pauses _RestTime and tries again.
                    If HandleException(ex, "Logon", errorCount) Then
                        Return False
                    End If
                End Try

                If hasLoggedIn Then
                    ' The flag is set before the event, so the watcher's loop test sees it as soon
                    ' as WaitOne returns. SendMail sets both again, and AutoResetEvent does not
                    ' count repeated Sets.
                    _CanContinuePastLogon = True
                    Me._LogonSignal.Set() ' Outlook mapi logon procedure is complete.
                    Return True
                Else
                    Thread.Sleep(_RestTime)
                End If

            Loop

            Return False


        End Function

    ''' <summary>
    ''' Watches the logon stage. Each timeout asks the user whether to keep waiting.
    ''' </summary>
    Private Sub WatchLogon()

            Dim nTimeoutIterations As Integer = 0


            Try

                Do Until _CanContinuePastLogon


                    ' WaitOne returns False only on timeout. A Set made before the wait still
                    ' releases it once.
                    Dim TimeoutSuspendedWatcher As Boolean = Not _LogonSignal.WaitOne(Me._loginMilisecondsTimeout)

                    ' While HandleMailClientWontStart has its dialog open, timeouts are neither
                    ' counted nor shown. This keeps two dialogs from opening at once.
                    If TimeoutSuspendedWatcher AndAlso Not _HasActiveExceptionDialog Then

                        nTimeoutIterations += 1

                        ' If the limit is N, the retry dialog appears on timeouts 1 to N. Timeout
                        ' N+1 shows FormMaxTries and ends the process through the Catch below.
                        If nTimeoutIterations > Me._maxTimeoutIterations Then
                            Using frm As New FormMaxTries(Me._MaxDialogDisplayMilliseconds)
                                frm.ShowDialog()
                            End Using
                            Throw New Exception("Max Number of Logon timeout iterations reached. System Aborted.")
                        End If



                        Using frm As New FormSendMailInitTimeout(Me._MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient)

                            Dim Result As DialogResult = frm.ShowDialog
                            If Result = System.Windows.Forms.DialogResult.No Then
                                ' Logon may have finished while the dialog was open, so No aborts
                                ' only if logon is still pending.
                                If Not _CanContinuePastLogon Then
                                    Throw New Exception("Logon Timeout. User Aborted.")
                                End If
                            Else
                                Me.LogInformation("Outlook Logon timed-out. User chose to retry.")
                            End If
                        End Using

                    End If


                Loop
            Catch ex As Exception
                ' This is unrecoverable.  Write issue to event log and return from this thread and from the application.
                LogException(ex, "Outlook Redemption", "Logon")
                ' The log is written first because End stops the whole process immediately.
                WriteLog()
                End ' Terminate this instance of FenvoZaLauncherX64.
            End Try
        End Sub

#End Region

#Region "Send mail method"

        Private Function DoSend() As Boolean
            Dim errorCount As Integer
            Dim hasSentUnattendedEmail As Boolean


            errorCount = 0

            Dim theNewMailItem As Object = Nothing

            Do Until hasSentUnattendedEmail

                Try


                    ' This code works in both Outlook and Redemption libraries.
                    theNewMailItem = _Outlook.CreateItem(OlItemType.olMailItem)

                    Dim ToAddresses As String = ""
                    Dim CcAddresses As String = ""
                    Dim BccAddresses As String = ""

                    ' Addresses are joined with ";", so two recipients give "first;second". An
                    ' empty collection leaves the field as "".
                    For n As Integer = 0 To Me.MailMessage.To.Count - 1
                        Dim theAddress As MailAddress = MailMessage.To(n)

                        If n = 0 Then
                            ToAddresses = theAddress.Address
                        Else
                            ToAddresses &= ";" & theAddress.Address
                        End If
                    Next

                    For n As Integer = 0 To Me.MailMessage.CC.Count - 1
                        Dim theAddress As MailAddress = MailMessage.CC(n)

                        If n = 0 Then
                            CcAddresses = theAddress.Address
                        Else
                            CcAddresses &= ";" & theAddress.Address
                        End If
                    Next


                    For n As Integer = 0 To Me.MailMessage.Bcc.Count - 1

                        Dim theAddress As MailAddress = MailMessage.Bcc(n)

                        If n = 0 Then
                            BccAddresses = theAddress.Address
                        Else
                            BccAddresses &= ";" & theAddress.Address
                        End If

                    Next

                    ' Now Add the attachments to the unattended mail item.
                    For Each fAtchmnt As FileAttachment In MailMessage.Attachments
                        ' Only the file path is passed, so the attachment takes its name and
                        ' content from that file.
                        theNewMailItem.Attachments.Add(fAtchmnt.FilePathName) ' Other properties are not transfered.
                    Next


                    theNewMailItem.To = ToAddresses
                    theNewMailItem.CC = CcAddresses
                    theNewMailItem.BCC = BccAddresses
                    theNewMailItem.Subject = Me.MailMessage.Subject

                    ' Body and send go through the Redemption SafeMailItem wrapping the Outlook
                    ' item, not through the item itself.
                    With RedemptionLoader.new_SafeMailItem()

                    .AllowLongPaths = True
                    .Item = theNewMailItem

                    ' We cannot use HTML properties with Outlook 2003 or prior.
                    ' So the application should send text mail if only the plain text version was created
                    ' if using Outlook 2003 or prior.
                    Dim OutlookVersion As Integer = Me.GetOutlookVersion

                    ' The version is the number at the end of the registered CurVer ProgID. For
                    ' example, "Outlook.Application.16" gives 16. Version 11 and lower get a plain
                    ' body and skip the HTML merge.
                    If OutlookVersion <= 11 Then
                        theNewMailItem.BodyFormat = OlBodyFormat.olFormatPlain
                        theNewMailItem.Body = Me.MailMessage.Body
                    Else
                        theNewMailItem.BodyFormat = OlBodyFormat.olFormatHTML

                        ' Keep this order: open the inspector, save, then read .HTMLBody through
                        ' the SafeMailItem wrapper. The insertion point is searched in that saved
                        ' body.
                        theNewMailItem.GetInspector() ' This forces outlook to create the HTMLBody.
                        theNewMailItem.Save() ' Save as a draft.


                        ' We must find the body tag in the HTMLBody since we must insert there.
                        Dim newBodyText As String = Me.MailMessage.Body
                        Dim existingHTMLBody As String = .HTMLBody
                        ' The body text goes right after the first ">" at or after "<body", ahead
                        ' of whatever Outlook generated there. For example, with "<html><body
                        ' class=x>sig", "<body" is found at 6, so startBody is 7, ">" is at 19 and
                        ' the text is inserted at 20.
                        Dim startBody As Integer = existingHTMLBody.IndexOf("<body") + 1
                        Dim indexTagEnd As Integer = existingHTMLBody.IndexOf(">", startBody) + 1

                        ' Only Environment.NewLine pairs become line breaks. Everything else in
                        ' the text, including any markup, is inserted unchanged.
                        newBodyText = newBodyText.Replace(System.Environment.NewLine, "<br />")

                        Dim newHtmlBody As String = existingHTMLBody.Insert(indexTagEnd, newBodyText)

                        theNewMailItem.HTMLBody = newHtmlBody
                        theNewMailItem.Save() ' Save as a draft again.
                    End If

                    ' The send goes through the wrapper, after all fields and the body are set and
                    ' saved.
                    .Send()

                    End With


                    hasSentUnattendedEmail = True

                Catch ex As Exception
                    ' When HandleException returns True the send is abandoned. Otherwise the whole
                    ' item is rebuilt from scratch on the next pass.
                    If HandleException(ex, "Redemption Unattended Sending", errorCount) Then
                        theNewMailItem = Nothing
                        Return False
                    End If
                End Try

                If hasSentUnattendedEmail Then
                    _CanContinuePastSend = True
                    Me._SendMailSignal.Set() ' SendUnattendedMail is complete.
                    Return True
                Else
                    Thread.Sleep(_RestTime)
                End If

                ' End of outer loop
            Loop

            theNewMailItem = Nothing

            Return False ' We should not get here.
        End Function

    Private Sub WatchSend()

        ' Captured once, when the watcher reaches the send stage, and shown unchanged in every
        ' periodic message.
        Dim timeAsString As String = DateTime.Now.ToString("hh:mm tt", CultureInfo.InvariantCulture)


        Try

            Do Until _CanContinuePastSend


                ' This stage has no iteration limit. The message repeats every period until the
                ' send signals or the process ends.
                Dim TimeoutSuspendedWatcher As Boolean = Not _SendMailSignal.WaitOne(Me._MaxModalSendWaitMilliseconds)

                ' To prevent nested dialogs we must test to ensure that the modal has not thrown an exception and notified the user.
                If TimeoutSuspendedWatcher AndAlso Not _HasActiveExceptionDialog Then

                    ' Only processed if we are NOT canceling or aborting.
                    Using frm As New FormSendMailModalTimeout(Me._MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient, timeAsString)
                        frm.ShowDialog() ' Just an information form that displays a periodic message. No Result.
                        Me.LogInformation("Outlook sendmail modal periodic timeout message was show to user.")
                    End Using
                End If

            Loop
        Catch ex As Exception
            ' This is unrecoverable.  Write issue to event log and return from this thread and from the application.
            LogException(ex, "Outlook Redemption", "Send Unattended Mail")
            WriteLog()
            End ' Terminate this instance of FenvoZaLauncherX64.
        End Try


        ' WE DO NOT TERMINATE WatchSend IN A CANCEL. INSTEAD WE RELY ON THE LOGOFF TO TERMINATE.
        ' Therefore, we can only Cancel the send when logging off in synchronous mode.

    End Sub

#End Region

#Region "Logoff methods"

        ''' <summary>
        ''' Requires _NS from a successful DoLogon. It is called after a failed send as well as
        ''' after a successful one.
        ''' </summary>
        Private Function DoLogoff() As Boolean
            Dim errorCount As Integer
            Dim hasLoggedoff As Boolean

            errorCount = 0

            Do Until hasLoggedoff

                Try
                    _NS.Logoff()

                    hasLoggedoff = True

                Catch ex As Exception
                    ' When HandleException returns True the logoff is abandoned. Otherwise Logoff
                    ' is called again after _RestTime.
                    If HandleException(ex, "Logoff", errorCount) Then
                        Return False
                    End If
                End Try

                If hasLoggedoff Then
                    _CanContinuePastLogoff = True
                    Me._LogoffSignal.Set() ' Logoff is complete.
                    Return True
                Else
                    Thread.Sleep(_RestTime)
                End If

                ' End of outer loop. Needed because of the nested try-catch within the outer loop.
            Loop

            Return False


        End Function

        Private Sub WatchLogoff()

            Dim nTimeoutIterations As Integer = 0

            Try

                Do Until _CanContinuePastLogoff


                    Dim TimeoutSuspendedWatcher As Boolean = Not _LogoffSignal.WaitOne(Me._loginMilisecondsTimeout)

                    If TimeoutSuspendedWatcher AndAlso Not _HasActiveExceptionDialog Then

                        nTimeoutIterations += 1

                        If nTimeoutIterations > Me._maxTimeoutIterations Then
                            Using frm As New FormMaxTries(Me._MaxDialogDisplayMilliseconds)
                                frm.ShowDialog()
                            End Using
                            Throw New Exception("Logoff Timeout. Max number of timeout iterations reached. System Aborted.")
                        End If

                        ' To prevent nested dialogs we must test to ensure that the modal has not thrown an exception and notified the user.
                        Using frm As New FormLogoutTimeout(Me._MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient)
                            Dim Result As DialogResult = frm.ShowDialog

                            If Result = System.Windows.Forms.DialogResult.No Then
                                ' Logoff may have finished while the dialog was open, so No aborts
                                ' only if logoff is still pending.
                                If Not _CanContinuePastLogoff Then
                                    Throw New Exception("Logoff Timeout. User Aborted.")
                                End If
                            Else
                                Me.LogInformation("Outlook Logoff timed-out. User chose to retry.")
                            End If
                        End Using

                    End If

                Loop
            Catch ex As Exception
                ' This is unrecoverable.  Write issue to event log and return from this thread and from the application.
                LogException(ex, "Outlook Redemption", "Logoff")
                WriteLog()
                End ' Terminate this instance of FenvoZaLauncherX64.
            End Try
        End Sub

#End Region

#Region "Watcher Thread"
        ''' <summary>
        ''' The stages run in the same order as SendMail. Each watch loop returns only after its
        ''' stage's flag is set, so a later stage is never watched early.
        ''' </summary>
        Private Sub Watcher()
            ' Watcher is the process in a separate thread to monitor the Mapi processes below:
            ' - MAPILogon.
            ' - SendUnattendedMail 
            ' - MAPILOGOFF.
            WatchLogon()
            WatchSend()
            WatchLogoff()

        End Sub
#End Region

#Region "GetOutlookVersion Method"

        ' Taken from FenvoZaX (similar code in original FenvoZa and FenvoZa Launcher 32 bit.
        Private Function GetOutlookVersion() As Integer

            ' Reads the current Outlook ProgID from HKEY_CLASSES_ROOT.
            Dim classesRootKey As RegistryKey, curVerKey As RegistryKey
            Dim OutlookCurrClass As String
            Dim OutlookPureName As String

            classesRootKey = Registry.ClassesRoot
            curVerKey = classesRootKey.OpenSubKey("Outlook.Application\CurVer")
            ' Without a registered version the result is 0 (the function returns a number), so
            ' the plain body is used.
            If curVerKey Is Nothing Then Return 0
            OutlookCurrClass = curVerKey.GetValue("") ' Get current Outlook version in registry
            If OutlookCurrClass Is Nothing Then Return 0
            If OutlookCurrClass.Length = 0 Then Return 0
            OutlookPureName = OutlookCurrClass.Replace("Outlook.Application.", "")
            ' Convert.ToInt32 throws if the text after the prefix is not a number. In DoSend that
            ' exception goes to HandleException like any other send error.
            Return Convert.ToInt32(OutlookPureName)

        End Function

#End Region

    End Class

End Namespace

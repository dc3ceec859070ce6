' Sends one mail message through Simple MAPI in three stages, logon, send and logoff, on the
' calling thread, while a background watcher thread times each stage and shows timeout dialogs.
' Each Do method retries its step, pausing between attempts, until the step succeeds or
' HandleException declines another try. On success it sets a flag and an AutoResetEvent. The
' watcher runs WatchLogon, WatchSend and WatchLogoff in that fixed order, so the stages must
' finish in that same order. Any failed stage or watcher abort writes the log and ends the whole
' application with End, so SendMail returns only after all three stages succeed.
Imports FenvoZa.Messaging
Imports System.Security.Permissions
Imports System.Net.Mail
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Windows.Forms


Namespace FenvoZa.Launcher64
Public Class SimpleMapiMailHandler
    Inherits MailHandler

    ''' <summary>
    ''' Guards the writes of the three continue flags that SendMail makes after each stage succeeds.
    ''' </summary>
    Private ReadOnly _SyncLocker As New Object
    ''' <summary>
    ''' Milliseconds each Do method sleeps between a failed attempt and its retry.
    ''' </summary>
    Private Const _RestTime As Integer = 100
    ''' <summary>
    ''' Each event wakes its watch loop early when its stage finishes. The flags below decide
    ''' whether the loop ends, because WaitOne also returns when it times out.
    ''' </summary>
    Private _LogonSignal As New AutoResetEvent(False)
    Private _SendMailSignal As New AutoResetEvent(False)
    Private _LogoffSignal As New AutoResetEvent(False)
    Private _CanContinuePastLogon As Boolean
    Private _CanContinuePastSend As Boolean
    Private _CanContinuePastLogoff As Boolean
    ''' <summary>
    ''' A new instance is created on every logon attempt and is then reused by DoSend and DoLogoff.
    ''' After each call, its Hresult holds the outcome of that call.
    ''' </summary>
    Private _SimpleMapi As SimpleMAPI
    Private _SendType As MailSendType

    Public Sub New(theMailMessage As MailMessage, sysMapiInfo As SystemMAPIInfo, ByRef logWriter As MailLogWriter)
        MyBase.New(theMailMessage, sysMapiInfo, logWriter)
    End Sub

    '**************************************************************************************************
    ' Send the Mail
    '**************************************************************************************************

    Public Overrides Sub SendMail(sendType As MailSendType)
        ' Stored before the watcher starts, because WatchSend reads it to choose its timeout limit
        ' and its dialog.
        _SendType = sendType
        Dim isLoggedOn As Boolean
        Dim isEmailSent As Boolean
        Dim isLoggedOff As Boolean
        Dim bWriteLog As Boolean = False

        ' Start the Watcher Thread
        ' ************************

        Dim watcher As New Thread(AddressOf Me.Watcher)
        watcher.Name = "Watcher"
        ' As a background thread, the watcher does not keep the process alive once SendMail
        ' returns after success.
        watcher.IsBackground = True
        watcher.Start()

        '  Start the Send Process
        '*************************

        ' General Defaults
        ' ****************

        _SendStatus = EmailSendStatus.InProgress
        _SendStage = EmailSendStage.Logon

        ' Do The Logon, Send and Logoff
        ' *****************************

        isLoggedOn = DoLogon()
        ' DoLogon has already set this flag and event; setting them again here under the lock does
        ' no harm, because WatchLogon only needs the flag to be true.
        If isLoggedOn Then
            SyncLock _SyncLocker
                _CanContinuePastLogon = True
            End SyncLock
            _LogonSignal.Set()
        Else
            ' The log is written first, because the End that follows stops the application at
            ' once.
            WriteLog()
            ' the login failed; abort the send attempt
            End
        End If
        _SendStage = EmailSendStage.Send
        isEmailSent = DoSend()
        If isEmailSent Then
            SyncLock _SyncLocker
                _CanContinuePastSend = True
            End SyncLock
            _SendMailSignal.Set()
        Else
            'Attempt to logoff MAPI
            ' *********************
            DoLogoff()
            ' Covers a user cancel as well as an exhausted retry. Logoff is tried first to close
            ' the session, and its result is not checked.
            WriteLog()
            End
        End If
        ' Do the Logoff
        ' *************
        _SendStage = EmailSendStage.Logoff
        isLoggedOff = DoLogoff()
        If isLoggedOff Then
            SyncLock _SyncLocker
                _CanContinuePastLogoff = True
            End SyncLock
            _LogoffSignal.Set()
        Else
            WriteLog()
            End
        End If
        '*****************
        ' Send Mail Completed
        '*****************
        _SendStage = EmailSendStage.Complete
        ' Reached only when all three stages succeeded, because every failure path above ends the
        ' application.
        _SendStatus = EmailSendStatus.SendMailSuccess
        WriteLog()
        Exit Sub

    End Sub


    ''' <summary>
    ''' Attempts a logon and retries until it succeeds or HandleException refuses another try. It
    ''' returns True on success and False on refusal.
    ''' </summary>
    Private Function DoLogon() As Boolean
        Dim isSuccessful As Boolean
        Dim tries As Integer = 0
        Dim willRetry As Boolean
        Do While Not isSuccessful
            Try
                ' A fresh SimpleMAPI object is made for each attempt, so a retry never reuses the
                ' object from a failed logon.
                _SimpleMapi = New SimpleMAPI
                _SimpleMapi.Logon()
                If Not _SimpleMapi.Hresult = HRESULT.Success Then
                    ' A non-success HRESULT is turned into a COMException that carries the code,
                    ' so it goes through the same HandleException path as a thrown error.
                    Throw New COMException(MapiInfo.DefaultMailClient & " Logon Failed. HRESULT = " & _SimpleMapi.Hresult.ToString(), _SimpleMapi.Hresult)
                End If
                isSuccessful = True
            Catch ex As Exception
                ' HandleException receives the stage name and the try count, and its answer alone
                ' decides whether the loop runs again.
                willRetry = HandleException(ex, "Logon", tries)
                If Not willRetry Then
                    Return False
                End If
            End Try
            If isSuccessful Then
                _CanContinuePastLogon = True
                _LogonSignal.Set()
                Return True
            End If

            Thread.Sleep(_RestTime)

        Loop

        Return False

    End Function


    ''' <summary>
    ''' Waits for the logon to finish. Each timeout shows a dialog that lets the user keep waiting
    ''' or abort, and after too many timeouts it aborts outright.
    ''' </summary>
    Private Sub WatchLogon()
        Dim iterations As Integer = 0
        Try
            Do While Not _CanContinuePastLogon

                ' While an exception dialog is active, a timeout is neither counted nor shown; the
                ' loop just waits again.
                If Not _LogonSignal.WaitOne(_loginMilisecondsTimeout) AndAlso Not _HasActiveExceptionDialog Then
                    iterations += 1
                    ' For example, if the limit is 3, timeouts 1 to 3 show the retry dialog and
                    ' the fourth shows FormMaxTries and aborts.
                    If iterations > _maxTimeoutIterations Then
                        Using form As New FormMaxTries(_MaxDialogDisplayMilliseconds)
                            form.ShowDialog()
                        End Using
                        Throw New Exception("Max Number of Logon timeout iterations reached. System Aborted.")

                    Else
                        Using form As New FormSendMailInitTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient)
                            Dim rCode = form.ShowDialog()

                            If rCode = DialogResult.No Then
                                ' The logon may have finished while the dialog was open. In that
                                ' case, answering No does not abort, and the loop exits on its
                                ' next check.
                                If Not _CanContinuePastLogon Then
                                    Throw New Exception("Logon Timeout. User Aborted.")
                                End If
                            Else
                                LogInformation(MapiInfo.DefaultMailClient & " (Simple MAPI) Logon timed-out. User chose to retry.")
                            End If
                        End Using
                    End If
                End If
            Loop
        Catch ex As Exception
            ' Catches both the aborts thrown above and any other error, then logs the error and
            ' ends the application.
            LogException(ex, MapiInfo.DefaultMailClient, "Logon")
            WriteLog()
            End ' ends the application immediately
        End Try

    End Sub


    ''' <summary>
    ''' Builds the message on the logged-on session and sends it in the chosen mode, retrying like
    ''' DoLogon.
    ''' </summary>
    Private Function DoSend() As Boolean
        Dim isSuccessful As Boolean
        Dim tries As Integer = 0
        Dim willRetry As Boolean

        Do While Not isSuccessful

            Try
                ' Only the bare addresses are handed to MAPI; display names are not passed.
                For Each email As MailAddress In MailMessage.To
                    _SimpleMapi.AddRecipientTo(email.Address)
                Next
                For Each email As MailAddress In MailMessage.CC
                    _SimpleMapi.AddRecipientCC(email.Address)
                Next
                For Each email As MailAddress In MailMessage.Bcc
                    _SimpleMapi.AddRecipientBCC(email.Address)
                Next

                ' Attachments are passed by file path, so each file must exist when the send runs.
                For Each attchVar As FileAttachment In MailMessage.Attachments
                    _SimpleMapi.AddAttachment(attchVar.FilePathName)
                Next

                If _SendType = MailSendType.Modal Then
                    _SimpleMapi.SendMailModal(_SimpleMapi.Session, MailMessage.Subject, MailMessage.Body)
                    ' Only success completes the send step and logoff follows. A user cancel ends
                    ' the send as not sent, without a retry prompt. Any other code raises for the
                    ' retry path.
                    If _SimpleMapi.Hresult = HRESULT.Success Then
                        '   OK
                    ElseIf _SimpleMapi.Hresult = MapiMessages.MAPI_E_USER_CANCEL Then
                        Return False
                    Else
                        Throw New COMException(MapiInfo.DefaultMailClient & " failed to send the requested email in Modal Mode. HRESULT = " & _SimpleMapi.Hresult.ToString, _SimpleMapi.Hresult)
                    End If
                Else
                    ' The unattended path handles HRESULTs the same way as the modal path.
                    _SimpleMapi.SendMailUnattended(_SimpleMapi.Session, MailMessage.Subject, MailMessage.Body)
                    If _SimpleMapi.Hresult = HRESULT.Success Then
                        '   OK
                    ElseIf _SimpleMapi.Hresult = MapiMessages.MAPI_E_USER_CANCEL Then
                        Return False
                    Else
                        Throw New COMException(MapiInfo.DefaultMailClient & " failed to send the requested email in Unattended Mode. HRESULT = " & _SimpleMapi.Hresult.ToString, _SimpleMapi.Hresult)
                    End If
                End If
                isSuccessful = True
            Catch ex As Exception
                ' Only the stage label differs between modes, so the log shows which send mode
                ' failed.
                If _SendType = MailSendType.Modal Then
                    willRetry = HandleException(ex, "Modal Sending", tries)
                Else
                    willRetry = HandleException(ex, "Unattended Sending", tries)
                End If
                If Not willRetry Then
                    Return False
                End If
            End Try


            If isSuccessful Then
                _CanContinuePastSend = True
                _SendMailSignal.Set()
                Return True
            End If

            Thread.Sleep(_RestTime)

        Loop


        Return False

    End Function

    Private Sub WatchSend()
        ' Captured once, when the watcher reaches the send stage, and shown in every timeout
        ' dialog, for example "02:05 PM".
        Dim sTimeToDisplay As String = DateTime.Now.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)

        ' The timeout for one wait follows the send mode: the modal limit or the unattended limit.
        Dim limit As Integer    '---- based on Send Type
        If _SendType = MailSendType.Modal Then
            limit = _MaxModalSendWaitMilliseconds
        Else
            limit = _MaxUnattendedSendWaitMilliseconds
        End If

        Try
            Do While Not _CanContinuePastSend

                ' Unlike logon and logoff, timeouts here are not counted, so the watcher can wait
                ' for any length of time.
                If Not _SendMailSignal.WaitOne(limit) AndAlso Not _HasActiveExceptionDialog Then

                    If _SendType = MailSendType.Modal Then
                        ' The modal dialog only informs the user; its result is ignored, so a
                        ' modal send is never aborted from here.
                        Using form As New FormSendMailModalTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient, sTimeToDisplay)
                            form.ShowDialog()
                            LogInformation(MapiInfo.DefaultMailClient & " sendmail modal periodic timeout message was show to user.")
                        End Using
                    Else
                        Using form As New FormSendMailUnattendedTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient, sTimeToDisplay)
                            Dim rCode = form.ShowDialog()

                            If rCode = DialogResult.No Then
                                ' The send may have finished while the dialog was open, so
                                ' answering No then does not abort.
                                If Not _CanContinuePastSend Then
                                    Throw New Exception("Unattended Send Mail Timeout. User Aborted.")
                                End If
                            Else
                                LogInformation(MapiInfo.DefaultMailClient & " unattended sendmail timed-out. User chose to retry.")
                            End If
                        End Using
                    End If

                End If
            Loop

        Catch ex As Exception
            LogException(ex, MapiInfo.DefaultMailClient, "Send Mail")
            WriteLog()
            End ' ends the application immediately
        End Try

    End Sub

    ''' <summary>
    ''' Logs off the session that DoLogon opened, retrying in the same way; DoLogoff is also called
    ''' after a failed send.
    ''' </summary>
    Private Function DoLogoff() As Boolean
        Dim isSuccessful As Boolean
        Dim tries As Integer = 0
        Dim willRetry As Boolean
        Do While Not isSuccessful
            Try

                _SimpleMapi.Logoff()
                If Not _SimpleMapi.Hresult = HRESULT.Success Then
                    Throw New COMException(MapiInfo.DefaultMailClient & " Logoff Failed. HRESULT = " & _SimpleMapi.Hresult.ToString(), _SimpleMapi.Hresult)
                End If
                isSuccessful = True
            Catch ex As Exception
                willRetry = HandleException(ex, "Logoff", tries)
                If Not willRetry Then
                    Return False
                End If
            End Try

            If isSuccessful Then
                _CanContinuePastLogoff = True
                _LogoffSignal.Set()
                Return True
            End If

            Thread.Sleep(_RestTime)

        Loop

        Return False

    End Function

    ''' <summary>
    ''' Uses the same timeout and the same iteration cap as WatchLogon.
    ''' </summary>
    Private Sub WatchLogoff()
        Dim iterations As Integer = 0

        Try

            Do While Not _CanContinuePastLogoff

                If Not _LogoffSignal.WaitOne(_loginMilisecondsTimeout) AndAlso Not _HasActiveExceptionDialog Then
                    iterations += 1

                    If iterations > _maxTimeoutIterations Then
                        Using form As New FormMaxTries(_MaxDialogDisplayMilliseconds)
                            form.ShowDialog()
                        End Using
                        Throw New Exception("Logoff Timeout. Max number of timeout iterations reached. System Aborted.")

                    Else
                        Using form As New FormLogoutTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient)
                            Dim rCode = form.ShowDialog()

                            If rCode = DialogResult.No Then
                                If Not _CanContinuePastLogoff Then
                                    Throw New Exception("Logoff Timeout. User Aborted.")
                                End If
                            Else
                                LogInformation(MapiInfo.DefaultMailClient & " (Simple MAPI) Logoff timed-out. User chose to retry.")
                            End If
                        End Using
                    End If

                End If
            Loop

        Catch ex As Exception
            LogException(ex, MapiInfo.DefaultMailClient, "Logoff")
            WriteLog()
            End ' ends the application immediately
        End Try

    End Sub


    ''' <summary>
    ''' Runs on the watcher thread. Each watch method returns only after its flag is set, so the
    ''' stages are watched strictly in order.
    ''' </summary>
    Private Sub Watcher()
        WatchLogon()
        WatchSend()
        WatchLogoff()
    End Sub

End Class

End Namespace

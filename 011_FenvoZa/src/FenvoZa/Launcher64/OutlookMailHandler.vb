Imports System.Threading
Imports FenvoZa.Messaging
Imports System.Windows.Forms
Imports System.Globalization
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports Microsoft.Win32


Namespace FenvoZa.Launcher64
''' <summary>
''' Drives the desktop mail client through late-bound COM automation in three stages: logon, display
''' the message, logoff. A background watcher follows each stage in the same order.
''' </summary>
Public Class OutlookMailHandler
    Inherits MailHandler


#Region "Constructor"
	Public Sub New(ByVal theMailMessage As MailMessage, _
                     ByVal sysMapiInfo As SystemMAPIInfo, _
                     ByRef logWriter As MailLogWriter)
		MyBase.New(theMailMessage, sysMapiInfo, logWriter)
	End Sub
#End Region

#Region "Fields"
	Private ReadOnly _SyncLocker As New Object
	Const _RestTime As Integer = 100
	''' <summary>
	''' Each stage sets its flag and then its signal. The signal wakes the watcher's WaitOne before
	''' its timeout, and the flag is what lets the watcher's loop exit.
	''' </summary>
	Private _LogonSignal As New AutoResetEvent(False)
	Private _SendMailSignal As New AutoResetEvent(False)
	Private _LogoffSignal As New AutoResetEvent(False)
	Private _CanContinuePastLogon As Boolean
	Private _CanContinuePastSend As Boolean
	Private _CanContinuePastLogoff As Boolean

	Private _Outlook As Object
	Private _NS As Object
#End Region

#Region "Send Mail"
	Public Overrides Sub SendMail(ByVal sendType As Messaging.MailSendType)

		Dim blnDidLogoff As Boolean

		'SendMail synchronously
		'1. Logon
		'2. Send
		'3. Logoff
		'In background thread: watch 1, 2 and 3, warn user if fails.
		'UserModal window for 2
		Dim blnWatcherStarted As Boolean = False
		''Create watcher thread
		Dim thrWatcher As New Thread(AddressOf Watcher)
		thrWatcher.Name = "Watcher"
		' As a background thread, the watcher does not keep the process alive once SendMail
		' returns.
		thrWatcher.IsBackground = True
		' The watcher is started before logon so that a stall in the very first stage is already
		' being timed.
		thrWatcher.Start()

		_SendStatus = Messaging.EmailSendStatus.SendingMailInProgress

		'=============================
		'==Perform logon
		'=============================
		_SendStage = Messaging.EmailSendStage.LogonInProgress
		Dim blnLogonOK As Boolean = DoLogon()
		If blnLogonOK Then
			SyncLock _SyncLocker
				_CanContinuePastLogon = True
			End SyncLock

			_LogonSignal.Set()
		Else
			'------------------
			'Logon fail
			'------------------
			Me.WriteLog()
			End
		End If

		'==============================
		'==Perform Send
		'==============================
		_SendStage = Messaging.EmailSendStage.SendingMailInProgress
		Dim sendOK As Boolean = DoSend()
		If sendOK Then
			SyncLock _SyncLocker
				_CanContinuePastSend = True
			End SyncLock
			_SendMailSignal.Set()
		Else
			'------------------
			'Send fail
			'------------------
			Me.DoLogoff()
			' End terminates the process immediately, so the log has to be written before it.
			Me.WriteLog()
			End
		End If

		'==============================
		'==Perform Logoff
		'==============================
		_SendStage = Messaging.EmailSendStage.LogoffInProgress
		blnDidLogoff = Me.DoLogoff()
		If blnDidLogoff Then
			SyncLock _SyncLocker
				_CanContinuePastLogoff = True
			End SyncLock
			_LogoffSignal.Set()
		Else
			'------------------
			'Logoff failed
			'------------------
			Me.WriteLog()
			End
		End If

		_SendStage = Messaging.EmailSendStage.Complete

		_SendStatus = Messaging.EmailSendStatus.SendComplete
		Me.WriteLog()

	End Sub

#Region "Logon"
	Private Function DoLogon() As Boolean

		'Perform Synchronous part of logon.
		Dim blnLogonOK As Boolean
		Dim logonTries As Integer = 0
		While Not blnLogonOK
			''===========> SYNC Logon is in its own method executed by thread.
			''===========> watcher thread is only responsible for enabling retires 
			''===========> when Logon times-out (likely due to nag-alert clicking, 
			''===========> incoming-mail processing or malware scanning).

			Try
				'Logon (Sync Portion Only)
				Dim canContinueLogon As Boolean = False
				While Not canContinueLogon
					Try
						' CreateObject finds the program by its ProgId, as GetTypeFromProgID with
						' CreateInstance does, and also where the runtime has no COM registry.
						_Outlook = CreateObject("Outlook.Application")
						'----
						'initialize MAPI
						_NS = _Outlook.GetNamespace("MAPI")
						' Logon arguments in order: no profile, no password, show the profile
						' dialog, new session.
						_NS.Logon(, , True, True)
						blnLogonOK = True
						canContinueLogon = True
					Catch ex As COMException
						If ex.ErrorCode = TargetComException.ServerExecutionFailed Then
							'----
							'Error Mail Client Won't Start.  Alert user and display log. If user chooses to continue, then retry (UserAbort=yes),
							'otherwise, exit routine
							_HasActiveExceptionDialog = True
							Dim userAborted As Boolean = HandleMailClientWontStart(ex)
							_HasActiveExceptionDialog = False
							If userAborted Then
								Return False
							End If
						Else
							' Other COM errors fall to the outer Catch, where HandleException
							' decides whether to retry or give up.
							Throw ex
						End If
					Catch ex As Exception
						Throw ex
					End Try
				End While
			Catch ex As Exception
				' True means give up. The caller then logs and ends the process.
				If HandleException(ex, "Logon", logonTries) Then
					Return False
				End If
			End Try

			If blnLogonOK Then
				'------------------------------
				'signal background watcher thread OK to continue
				'------------------------------
				_CanContinuePastLogon = True
				_LogonSignal.Set()
				Return True
			End If

			'Sleep thread restime (Milliseconds)
			Thread.Sleep(_RestTime)
		End While
		Return False
	End Function

	Private Sub WatchLogon()
		Dim iterations As Integer = 0
		Try
			' Each timeout raised while no exception dialog is open counts as one iteration. Past
			' _maxTimeoutIterations the process is ended.
			While Not _CanContinuePastLogon
				''Periodically check for terminate signal
				''2011-03-07 - miliseconds default too small. now 3 min.
				If Not _LogonSignal.WaitOne(_loginMilisecondsTimeout) _
				AndAlso Not _HasActiveExceptionDialog Then
					iterations += 1
					If iterations > _maxTimeoutIterations Then
						Using _frmMaxTries As New FormMaxTries(_MaxDialogDisplayMilliseconds)
							_frmMaxTries.ShowDialog()
						End Using
						Throw New Exception("Max Number of Logon timeout iterations reached. System Aborted.")
					Else
						''unanswered-alert Timeout. Ask user what to do.
						Using _frmLogonTimeout As New FormSendMailInitTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient)
							Dim result As DialogResult = _frmLogonTimeout.ShowDialog()
							If result = DialogResult.No Then
								' Logon may finish while the dialog is open. In that case "No" no
								' longer aborts.
								If Not _CanContinuePastLogon Then
									Throw New Exception("Logon Timeout. User Aborted.")
								End If
							Else
								LogInformation("Outlook Logon timed-out. User chose to retry.")
							End If
						End Using
					End If
				End If
			End While
		Catch ex As Exception
			LogException(ex, "Outlook", "Logon")
			WriteLog()
			End
		End Try
	End Sub
#End Region

#Region "Send Mail"
	''Returns TRUE if successful
	''Designed to only be successful when modal message box is displayed.
	''   Any error in this subroutine is to be regarded as Modal Failure.
	''Posible happy unanswered-alert triggered if if Sent dialog isn't properly closed
	''Failure to click Send button is also indicated if this routine 
	''   does not successfully trap the modal Sent message.
	Private Function DoSend() As Boolean

		Dim outlookMsg As Object
		Dim sendTries As Integer = 0
		Dim modalWasDisplayed As Boolean
		outlookMsg = Nothing
		While Not modalWasDisplayed
			Try
				' A new item is created on every retry. An item from a failed attempt is dropped
				' at the outer Catch.
				outlookMsg = _Outlook.CreateItem(OlItemType.olMailItem)

				'Recepients (including CC and BCC)
				Dim recepients As String = ""
				Dim ccRecepients As String = ""
				Dim bccRecepients As String = ""

				For i = 0 To MailMessage.To.Count - 1
					Dim address As MailAddress = MailMessage.To(i)
					If i = 0 Then
						recepients = address.Address
					Else
						recepients = recepients & ";" & address.Address
					End If
				Next
				For i = 0 To MailMessage.CC.Count - 1
					Dim address As MailAddress = MailMessage.CC(i)
					If i = 0 Then
						ccRecepients = address.Address
					Else
						ccRecepients = ccRecepients & ";" & address.Address
					End If

				Next
				For i = 0 To MailMessage.Bcc.Count - 1
					Dim address As MailAddress = MailMessage.Bcc(i)
					If i = 0 Then
						bccRecepients = address.Address
					Else
						bccRecepients = bccRecepients & ";" & address.Address
					End If

				Next

				'Attachments
				For Each attachedFile As FileAttachment In MailMessage.Attachments
					outlookMsg.Attachments.Add(attachedFile.FilePathName)
				Next

				'----
				'Build the message
				outlookMsg.To = recepients
				outlookMsg.CC = ccRecepients
				outlookMsg.BCC = bccRecepients
				outlookMsg.Subject = MailMessage.Subject


				Dim olVersion As Integer = GetOutlookVersion()
				' The number comes from the CurVer registry value, e.g. "Outlook.Application.14"
				' gives 14. Versions 11 and lower get a plain body, later ones HTML.
				If olVersion <= 11 Then
					outlookMsg.BodyFormat = OlBodyFormat.olFormatPlain
					outlookMsg.Body = MailMessage.Body
				Else
					outlookMsg.BodyFormat = OlBodyFormat.olFormatHTML

					Dim redMessage As Redemption.SafeMailItem = RedemptionLoader.new_SafeMailItem()
					redMessage.Item = outlookMsg
					' The inspector is created and the item saved before HTMLBody is read through
					' the SafeMailItem.
					outlookMsg.GetInspector()
					outlookMsg.Save()

					Dim text As String = MailMessage.Body
					Dim html As String = redMessage.HTMLBody
					' Example: for "<html><body x>", "<body" is at 6, so insertPoint is 7. The ">"
					' is at 13, so bodyPoint is 14. The text therefore lands right after the
					' opening body tag, ahead of any existing content.
					Dim insertPoint As Integer = html.IndexOf("<body") + 1
					Dim bodyPoint As Integer = html.IndexOf(">", insertPoint) + 1
					'Body insertion works better when newlines are replaced with HTML tags, IMO is paragraph tags but those don't work.
					' At least using BR tages allows for the user to use paragraph seperated text blocks.
					text = text.Replace(ControlChars.NewLine, "<br />")
					Dim newHTML As String = html.Insert(bodyPoint, text)

					'Now Insert new body
					outlookMsg.HTMLBody = newHTML
					outlookMsg.Save()
				End If

				'==============================
				'==Send Modal 
				'==============================
				'I was unable to open the Outlook HTML.body without creating a new 
				' incpetor which must be opened for deliveribility.
				'  when an inspector is created without display=true, then it isn't "active".
				'  When it is open, but doesn't have the fosus, it IS active, but the activate(); command gets
				'  the focus.
				Dim modalWasHandled As Boolean = False
				While Not modalWasHandled
					Try
						' False makes the display non-modal, so the call returns and the user
						' sends from the open window.
						outlookMsg.Display(False)
						Dim inspector As Object = outlookMsg.GetInspector
						inspector.Activate()

						modalWasHandled = True
						modalWasDisplayed = True


					Catch ex As COMException
						If ex.ErrorCode = TargetComException.OpenDialog Then
							'----
							'Error displaying modal.  Allow caller to continue after user ok
							_HasActiveExceptionDialog = True
							Dim userAborted As Boolean = HandleOpenDialog(ex, "Modal Sending")
							_HasActiveExceptionDialog = False
							If userAborted Then
								' Leaves with modalWasHandled still False. The check after the
								' loop then exits the outer loop, and the function returns False.
								Exit While
							End If
						Else
							Throw ex
						End If

					Catch ex As Exception
						Throw ex
					End Try
				End While  'End Modal Message Loop
				If Not modalWasHandled Then Exit While
				'==============================

			Catch ex As Exception
				''Starting over with loopgin.  Don't implement terminate.
				Dim abortSend As Boolean = HandleException(ex, "Modal Sending", sendTries)
				outlookMsg = Nothing
				If abortSend Then
					Return False
				End If
			End Try

			If modalWasDisplayed Then
				_CanContinuePastSend = True
				_SendMailSignal.Set()
				Return True
			End If

			'if we get here then we haven't successfully send the message or error-figged and
			'this sleep happens to stop the modal periodicaly.
			Thread.Sleep(_RestTime)
		End While  'End Modal Display Loop

		outlookMsg = Nothing
		Return False
	End Function

	Private Sub WatchSend()
		' Captured once and shown in every periodic warning. With the invariant culture the format
		' gives e.g. "02:05 PM".
		Dim sendTime As String = Date.Now.ToString("hh:mm tt", CultureInfo.InvariantCulture)

		Try
			' There is no iteration limit here. The user is warned after every timeout until the
			' send stage signals.
			While Not _CanContinuePastSend
				''Periodically check for terminate signal
				If Not _SendMailSignal.WaitOne(_MaxModalSendWaitMilliseconds) _
				AndAlso Not _HasActiveExceptionDialog Then
					'---Timeout, user has not answered modal dialog.
					'   warn them every 3 minutes
					Using _frmSendTimeout As New FormSendMailModalTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient, sendTime)
						_frmSendTimeout.ShowDialog()
						LogInformation("Outlook sendmail modal periodic timeout message was show to user.")
					End Using
				End If
			End While

		Catch ex As Exception
			LogException(ex, "Outlook", "Send Modal Mail")
			WriteLog()
			End
		End Try
	End Sub
#End Region

#Region "Logoff"
	Private Function DoLogoff() As Boolean
		'============================
		'== Logoff
		'============================
		Dim blnLogoffOK As Boolean
		Dim logoffTries As Integer = 0
		While Not blnLogoffOK
			Try
				_NS.Logoff()
				blnLogoffOK = True
			Catch ex As Exception
				If HandleException(ex, "Logoff", logoffTries) Then
					'Exit If enough tries
					Return False
				End If
			End Try

			If blnLogoffOK Then
				_CanContinuePastLogoff = True
				_LogoffSignal.Set()
				Return True
			End If

			'Sleep thread resttime
			Thread.Sleep(_RestTime)
		End While
		Return False
	End Function

	Private Sub WatchLogoff()
		Dim iterations As Integer = 0
		Try
			While Not _CanContinuePastLogoff
				''Periodically check for terminate signal
				''2011-03-07 - miliseconds default too small. now 3 min.
				If Not _LogoffSignal.WaitOne(_loginMilisecondsTimeout) _
				AndAlso Not _HasActiveExceptionDialog Then
					iterations += 1
					If iterations > _maxTimeoutIterations Then
						Using _frmMaxTries As New FormMaxTries(_MaxDialogDisplayMilliseconds)
							_frmMaxTries.ShowDialog()
						End Using
						Throw New Exception("Logoff Timeout. Max number of timeout iterations reached. System Aborted.")
					Else
						''unanswered-alert Timeout. Ask user what to do.
						Using _frmLogoutTimeout As New FormLogoutTimeout(_MaxDialogDisplayMilliseconds, MapiInfo.DefaultMailClient)
							Dim result As DialogResult = _frmLogoutTimeout.ShowDialog()
							If result = DialogResult.No Then
								If Not _CanContinuePastLogoff Then
									Throw New Exception("Logoff Timeout. User Aborted.")
								End If
							Else
								LogInformation("Outlook Logoff timed-out. User chose to retry.")
							End If
						End Using
					End If
				End If
			End While

		Catch ex As Exception
			LogException(ex, "Outlook", "Logoff")
			WriteLog()
			End
		End Try
	End Sub
#End Region

	''' <summary>
	''' Each watch returns only after its stage's flag is set; otherwise the process is ended. This
	''' keeps the watchers in step with SendMail.
	''' </summary>
	Private Sub Watcher()
		WatchLogon()
		WatchSend()
		WatchLogoff()
	End Sub

#End Region

	Private Function GetOutlookVersion() As Integer
		Dim classesRoot As RegistryKey = Registry.ClassesRoot
		Dim curVerKey As RegistryKey = classesRoot.OpenSubKey("Outlook.Application\CurVer")
		Dim versionString As String
		Dim version As String

		'If  RegistryKey will be null if reginfo not found!
		' Without a registered version the result is 0 (the function returns a number), so the
		' plain body is used.
		If curVerKey Is Nothing Then
			Return 0
		Else
			' An empty name reads the key's default value.
			versionString = curVerKey.GetValue("")
			If versionString Is Nothing OrElse versionString.Length = 0 Then
				Return 0
			Else
				version = versionString.Replace("Outlook.Application.", "")
				Return Convert.ToInt32(version)
			End If
		End If
	End Function

End Class
End Namespace

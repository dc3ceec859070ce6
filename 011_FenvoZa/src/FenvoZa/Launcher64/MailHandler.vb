' Abstract base for the handlers that send an Email. It holds the message, the MAPI details, the
' log writer and the timeout settings, which the launcher assigns after construction, and it
' leaves SendMail to subclasses. Its helpers turn mail-client failures into top-most Windows
' message boxes and log entries. HandleException classifies an exception by COM error code, routes
' it to the matching dialog helper and returns that helper's flag. Unrecognised errors go to a
' yes/no prompt, limited by a retry counter that the caller owns.
Option Explicit On
Option Strict On

Imports FenvoZa.Messaging
Imports System.Net.Mail
Imports System.Threading

Namespace FenvoZa.Launcher64
Public MustInherit Class MailHandler
    'Timeout value used to wait for the various types of mail programs to load.
    Friend _loginMilisecondsTimeout As Integer
    ''' <summary>
    ''' The launcher copies these timeout values from MailSendManager after construction;
    ''' MailSendManager may already hold values overwritten from the transport file.
    ''' </summary>
    Friend _MaxModalSendWaitMilliseconds As Integer
    Friend _MaxUnattendedSendWaitMilliseconds As Integer
    ''' <summary>
    ''' Upper bound for currentRetryCount in HandleException; a prompt is offered while the count is
    ''' at most this value, so up to this value plus one prompts.
    ''' </summary>
    Friend _maxTimeoutIterations As Integer
    Friend _MaxDialogDisplayMilliseconds As Integer

    Friend _MailMessage As Email
    Friend _MapiInfo As SystemMAPIInfo
    ''' <summary>
    ''' Assigning Nothing gives the enum's zero value; WriteLog passes these two fields to the log
    ''' writer.
    ''' </summary>
    Friend _SendStatus As EmailSendStatus = Nothing
    Friend _SendStage As EmailSendStage = Nothing
    Friend _LogWriter As MailLogWriter
    ''' <summary>
    ''' True only while HandleException runs, including while its dialogs are open.
    ''' </summary>
    Friend _HasActiveExceptionDialog As Boolean

    Public MustOverride Sub SendMail(sendType As MailSendType)

    ''' <summary>
    ''' Stores the reference to the caller's log writer, so the handler and Launcher's error path
    ''' add entries to the same MailLogWriter.
    ''' </summary>
    Public Sub New(theMailMessage As Email, sysMapiInfo As SystemMAPIInfo, ByRef logWriter As MailLogWriter)
        _MailMessage = theMailMessage
        _MapiInfo = sysMapiInfo
        _LogWriter = logWriter
    End Sub

    Public Property MailMessage() As Email
        Get
            Return _MailMessage
        End Get
        Set(ByVal value As Email)
            _MailMessage = value
        End Set
    End Property

    Public Property MapiInfo() As SystemMAPIInfo
        Get
            Return _MapiInfo
        End Get
        Set(ByVal value As SystemMAPIInfo)
            _MapiInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same object as MapiInfo.
    ''' </summary>
    Public ReadOnly Property MapiInfoProperty() As SystemMAPIInfo
        Get
            Return MapiInfo
        End Get
    End Property

    Public ReadOnly Property LogWriter() As MailLogWriter
        Get
            Return _LogWriter
        End Get
    End Property

    Public Property MaxLoginWaitMilliseconds() As Integer
        Get
            Return _loginMilisecondsTimeout
        End Get
        Set(ByVal value As Integer)
            _loginMilisecondsTimeout = value
        End Set
    End Property

    Public Property MaxModalSendWaitMilliseconds() As Integer
        Get
            Return _MaxModalSendWaitMilliseconds
        End Get
        Set(ByVal value As Integer)
            _MaxModalSendWaitMilliseconds = value
        End Set
    End Property

    Public Property MaxUnattendedSendWaitMilliseconds() As Integer
        Get
            Return _MaxUnattendedSendWaitMilliseconds
        End Get
        Set(ByVal value As Integer)
            _MaxUnattendedSendWaitMilliseconds = value
        End Set
    End Property

    Public Property MaxTimeoutIterations() As Integer
        Get
            Return _maxTimeoutIterations
        End Get
        Set(ByVal value As Integer)
            _maxTimeoutIterations = value
        End Set
    End Property

    Public Property MaxDialogDisplayMilliseconds() As Integer
        Get
            Return _MaxDialogDisplayMilliseconds
        End Get
        Set(ByVal value As Integer)
            _MaxDialogDisplayMilliseconds = value
        End Set
    End Property

    Friend Function IsComException(ex As Exception) As Boolean
        Return (TypeOf ex Is System.Runtime.InteropServices.COMException)
    End Function

    ''' <summary>
    ''' Wraps ex in a message naming the client and the activity, using a different wording for COM
    ''' exceptions, and adds it to the log writer.
    ''' </summary>
    Friend Sub LogException(ex As Exception, mailClientDescription As String, activityDescription As String)

        If IsComException(ex) Then
            _LogWriter.AddException(New Exception("A COM Error occurred in " & mailClientDescription & ", with the " & activityDescription & " process." & Environment.NewLine, ex))
        Else
            _LogWriter.AddException(New Exception("An Error occurred in " & mailClientDescription & ", with the " & activityDescription & " process." & Environment.NewLine, ex))
        End If

    End Sub

    Friend Sub LogCustomException(ex As Exception, customMessage As String)
        _LogWriter.AddException(New Exception(customMessage, ex))
    End Sub

    Friend Sub LogInformation(info As String)
        _LogWriter.AddInformation(info)
    End Sub

    ''' <summary>
    ''' Writes the log with this handler's current _SendStatus and _SendStage.
    ''' </summary>
    Friend Sub WriteLog()
        _LogWriter.WriteLog(_SendStatus, _SendStage)
    End Sub

    ''' <summary>
    ''' Dispatches on COMException.ErrorCode. The open-dialog, unresponsive, RPC-unavailable and
    ''' busy codes each show the matching prompt and return its flag. The three damaged-installation
    ''' codes show a notice and leave the flag at its initial value. Non-COM exceptions and
    ''' unmatched codes fall through to HandleUnspecifiedError.
    ''' </summary>
    Friend Function HandleException(ex As Exception, activityDescription As String, ByRef currentRetryCount As Integer) As Boolean
        ' Starts True, so damaged installations and an exhausted retry counter both return True
        ' without a yes/no prompt.
        Dim retry As Boolean = True
        Dim exceptionWasHandled As Boolean = False
        _HasActiveExceptionDialog = True

        If TypeOf (ex) Is System.Runtime.InteropServices.COMException Then
            Dim comException As System.Runtime.InteropServices.COMException = DirectCast(ex, System.Runtime.InteropServices.COMException)

            Select Case comException.ErrorCode
                Case TargetComException.OpenDialog
                    retry = HandleOpenDialog(ex, activityDescription)
                    exceptionWasHandled = True

                Case TargetComException.MailClientUnresponsive
                    retry = HandleUnresponsiveMailClient(ex, activityDescription)
                    exceptionWasHandled = True

                Case TargetComException.RpcServerUnavailable
                    retry = HandleUnresponsiveMailClient(ex, activityDescription)
                    exceptionWasHandled = True

                Case TargetComException.ClassNotRegistered
                    HandleDamagedInstallation(DirectCast(ex, System.Runtime.InteropServices.COMException))
                    exceptionWasHandled = True

                Case TargetComException.CantLoadLibrary
                    HandleDamagedInstallation(DirectCast(ex, System.Runtime.InteropServices.COMException))
                    exceptionWasHandled = True

                Case TargetComException.InterfaceNotRegistered
                    HandleDamagedInstallation(DirectCast(ex, System.Runtime.InteropServices.COMException))
                    exceptionWasHandled = True

                Case ExtendedMapiExceptionCodes.MAPI_E_BUSY
                    retry = HandleBusyMailClientMessage(DirectCast(ex, System.Runtime.InteropServices.COMException), activityDescription)
                    exceptionWasHandled = True
            End Select

        Else
            'The Exception that was thrown was not a COM exception and is not handled by the switch statement.

        End If

        If Not exceptionWasHandled Then

            ' currentRetryCount is ByRef and rises only when HandleUnspecifiedError returns False,
            ' that is, when the user answers Yes. With _maxTimeoutIterations = 2 and a count
            ' starting at 0, Yes at counts 0, 1 and 2 raises it to 3. After that, further
            ' unspecified errors return True with no dialog.
            If currentRetryCount <= _maxTimeoutIterations Then
                retry = HandleUnspecifiedError(ex, activityDescription)

                If Not retry Then
                    currentRetryCount += 1
                End If

            End If
        End If

        _HasActiveExceptionDialog = False
        Return retry
    End Function

    ''' <summary>
    ''' Both answers log an information line and the exception; the result is True only when the
    ''' user answers No.
    ''' </summary>
    Friend Function HandleUnspecifiedError(ex As Exception, activityDescription As String) As Boolean
        Dim reportRetry As Boolean = False
        Dim message As String = MapiInfo.DefaultMailClient & " reported an error in the email " & activityDescription & " process." & Environment.NewLine & Environment.NewLine & "Details: " & ex.Message & Environment.NewLine & Environment.NewLine & "Would you like to retry?"
        Dim caption As String = "Retry Mail Action"
        ' A new top-most Form is used as the owner so the message box appears above other windows;
        ' it is disposed as soon as the box closes.
        Dim form As Form = New Form()
        form.TopMost = True
        Dim result As DialogResult = MessageBox.Show(form, message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        form.Dispose()

        If result = DialogResult.Yes Then
            LogInformation(MapiInfo.DefaultMailClient & " Retry Message was show to user after an Exception occurred in the email " & activityDescription & " process. User Retried.")
            LogException(ex, MapiInfo.DefaultMailClient, activityDescription)
        Else
            LogInformation(MapiInfo.DefaultMailClient & " Retry Message was show to user after an Exception occurred in the email " & activityDescription & " process. User Aborted.")
            LogException(ex, MapiInfo.DefaultMailClient, activityDescription)
            reportRetry = True
        End If

        Return reportRetry
    End Function

    ''' <summary>
    ''' The result is True only on Cancel; OK logs just an information line, while Cancel also logs
    ''' the exception.
    ''' </summary>
    Friend Function HandleOpenDialog(ex As Exception, activityDescription As String) As Boolean
        Dim reportRetry As Boolean = False
        Dim message As String = MapiInfo.DefaultMailClient & " has an open dialog box that is preventing your mail from being sent. Please close the dialog, then click OK."
        Dim caption As String = "Open " & MapiInfo.DefaultMailClient & " Dialog"
        Dim form As Form = New Form()
        form.TopMost = True
        Dim result As DialogResult = MessageBox.Show(form, message, caption, MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        form.Dispose()

        If result = DialogResult.OK Then
            LogInformation(MapiInfo.DefaultMailClient & " had an open modal dialog that prevented " & activityDescription & " . User Retried.")
        Else
            LogInformation(MapiInfo.DefaultMailClient & " had an open modal dialog that prevented " & activityDescription & " . User Aborted.")
            LogException(ex, MapiInfo.DefaultMailClient, activityDescription)
            reportRetry = True
        End If

        Return reportRetry
    End Function

    ''' <summary>
    ''' Same prompt pattern as the other handlers; the result is True only on No, which also logs
    ''' the exception.
    ''' </summary>
    Friend Function HandleUnresponsiveMailClient(ex As Exception, activityDescription As String) As Boolean
        Dim reportRetry As Boolean = False
        Dim message As String = MapiInfo.DefaultMailClient & " has become unresponsive. Would you like to wait and see if the issue corrects itself?"
        Dim caption As String = MapiInfo.DefaultMailClient & " is not Responding"
        Dim form As Form = New Form()
        form.TopMost = True
        Dim result As DialogResult = MessageBox.Show(form, message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        form.Dispose()

        If result = DialogResult.Yes Then
            LogInformation(MapiInfo.DefaultMailClient & " became unresponsive during " & activityDescription & ". User Waited.")
        Else
            LogInformation(MapiInfo.DefaultMailClient & " became unresponsive during " & activityDescription & ". User Aborted.")
            LogException(ex, MapiInfo.DefaultMailClient, activityDescription)
            reportRetry = True
        End If

        Return reportRetry
    End Function

    ''' <summary>
    ''' Same prompt pattern for a client that does not start; the exception is logged under the
    ''' activity name "Application Startup", and the result is True only on No.
    ''' </summary>
    Friend Function HandleMailClientWontStart(ex As Exception) As Boolean
        Dim reportRetry As Boolean = False
        Dim message As String = MapiInfo.DefaultMailClient & " is not responding to the request to Startup. Your system may be busy. Would you like to wait and see if " & MapiInfo.DefaultMailClient & " starts?"
        Dim caption As String = MapiInfo.DefaultMailClient & " is not starting"
        Dim form As Form = New Form()
        form.TopMost = True
        Dim result As DialogResult = MessageBox.Show(form, message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        form.Dispose()

        If result = DialogResult.Yes Then
            LogInformation(MapiInfo.DefaultMailClient & " did not respond to the Application Start Request. User Waited.")
        Else
            LogInformation(MapiInfo.DefaultMailClient & " did not respond to the Application Start Request. User Aborted.")
            LogException(ex, MapiInfo.DefaultMailClient, "Application Startup")
            reportRetry = True
        End If

        Return reportRetry
    End Function

    ''' <summary>
    ''' Shows an OK-only notice and logs both an information line and the exception; it returns
    ''' nothing, so HandleException keeps its initial True.
    ''' </summary>
    Friend Sub HandleDamagedInstallation(ex As System.Runtime.InteropServices.COMException)
        Dim message As String = "Your installation of " & MapiInfo.DefaultMailClient & " is damaged and needs to be repaired before Draderex will be able to use it to send mail. Please contact your IT department or Draderex Tech Support for assistance."
        Dim caption As String = MapiInfo.DefaultMailClient & " needs to be repaired"
        Dim form As Form = New Form()
        form.TopMost = True
        MessageBox.Show(form, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        form.Dispose()
        LogInformation(MapiInfo.DefaultMailClient & "needs to be repaired.")
        LogCustomException(ex, MapiInfo.DefaultMailClient & "needs to be repaired.")
    End Sub

    ''' <summary>
    ''' The result is True only on No, which also logs the exception; Yes logs just an information
    ''' line.
    ''' </summary>
    Friend Function HandleBusyMailClientMessage(ex As System.Runtime.InteropServices.COMException, activityDescription As String) As Boolean
        Dim reportRetry As Boolean = False
        Dim message As String = MapiInfo.DefaultMailClient & " is busy. Would you like to wait for it to finish it's current task?"
        Dim caption As String = MapiInfo.DefaultMailClient & " is Busy"
        Dim form As Form = New Form()
        form.TopMost = True
        Dim result As DialogResult = MessageBox.Show(form, message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        form.Dispose()

        If result = DialogResult.Yes Then
            LogInformation(MapiInfo.DefaultMailClient & " was busy during " & activityDescription & " Request. User Waited.")
        Else
            LogInformation(MapiInfo.DefaultMailClient & " was busy during " & activityDescription & " Request. User Aborted.")
            LogException(ex, MapiInfo.DefaultMailClient, activityDescription)
            reportRetry = True
        End If

        Return reportRetry
    End Function

End Class
End Namespace

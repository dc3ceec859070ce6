' Four timeout and retry dialogs build on the shared message form. Each passes the auto-close
' interval, the mail client name and the start time to its three-argument base constructor, then
' sets the message text and chooses which of the Wait, Cancel and OK buttons to show. That choice
' also sets the timeout result: dialogs that show Wait close with Yes when time runs out, as if
' Wait were clicked, and dialogs that show only OK close with OK.
Imports System.Windows.Forms

Public Class FormSendMailInitTimeout

  Public Sub New(ByVal dialogDisplayMillisecBeforeQuit As Integer, ByVal theDefaultMailClient As String)

    ' This message names only the mail client, so the start time is passed empty.
    MyBase.New(dialogDisplayMillisecBeforeQuit, theDefaultMailClient, String.Empty)

    Me.UserMessageText.Text = "AMS is attempting to initialize connection with " & theDefaultMailClient & ", but the process is taking longer than reasonably expected. " & theDefaultMailClient & " may be waiting on you to interact with a hidden dialog window, or it may be in an unresponsive state. Would you like to continue waiting and see if this will clear itself up, or do you want to cancel the process?"
    Me.BtnCancel.Enabled = True
    Me.BtnCancel.Visible = True
    ' The base timer checks BtnWait.Enabled, so when the interval ends this dialog closes with
    ' Yes, the same as choosing to keep waiting.
    Me.BtnWait.Enabled = True
    Me.BtnWait.Visible = True
    Me.BtnOk.Enabled = False
    Me.BtnOk.Visible = False

  End Sub

End Class 'FormSendMailInitTimeout

Public Class FormSendMailUnattendedTimeout

  Public Sub New(ByVal dialogDisplayMillisecBeforeQuit As Integer, ByVal theDefaultMailClient As String, ByVal theOperationStartTime As String)

    MyBase.New(dialogDisplayMillisecBeforeQuit, theDefaultMailClient, theOperationStartTime)

    Me.UserMessageText.Text = "Dear user, the AMS client has been attempting to email your document through " & theDefaultMailClient & ", since " & theOperationStartTime & ". We are still waiting for a status reply from your email client. It may be waiting " _
                              & "on you to interact with a hidden dialog window, or it may be in an unresponsive state. " _
                              & "Would you like to continue waiting for this process to finish, or would you like to cancel out?"
    Me.BtnCancel.Enabled = True
    Me.BtnCancel.Visible = True

    Me.BtnWait.Enabled = True
    Me.BtnWait.Visible = True

    Me.BtnOk.Enabled = False
    Me.BtnOk.Visible = False

  End Sub

End Class 'FormSendMailUnattendedTimeout

Public Class FormMaxTries

  Public Sub New(ByVal dialogDisplayMillisecBeforeQuit As Integer)

    ' Only the display interval matters here, because the text mentions neither the client nor a
    ' start time.
    MyBase.New(dialogDisplayMillisecBeforeQuit, String.Empty, String.Empty)

    Me.UserMessageText.Text = "Maximum number of retries exceeded. Returning control back to AMS."
    Me.BtnCancel.Enabled = False
    Me.BtnCancel.Visible = False

    ' With Wait disabled, the base timer closes this dialog with OK, matching a click on the only
    ' button shown.
    Me.BtnWait.Enabled = False
    Me.BtnWait.Visible = False

    Me.BtnOk.Enabled = True
    Me.BtnOk.Visible = True

  End Sub

End Class 'FormMaxTries

Public Class FormSendMailModalTimeout

  Public Sub New(ByVal dialogDisplayMillisecBeforeQuit As Integer, ByVal theDefaultMailClient As String, ByVal theOperationStartTime As String)

    MyBase.New(dialogDisplayMillisecBeforeQuit, theDefaultMailClient, theOperationStartTime)

    Me.UserMessageText.Text = "Dear user, the AMS client has been waiting for a return status from " & theDefaultMailClient & ", since " & theOperationStartTime & ", " _
                              & "telling us that your request has gone as expected. Sometimes email clients pop up behind other windows " _
                              & "in a way that is not immediately obvious. If you are still working on your email, please make sure to " _
                              & "finish the process by sending it, or saving it and closing the mail window. If there are other AMS " _
                              & "Mail Send requests, they cannot be processed until this one is finished."
    ' Only OK is offered, so clicking it and letting the timer expire both return OK.
    Me.BtnCancel.Enabled = False
    Me.BtnCancel.Visible = False

    Me.BtnWait.Enabled = False
    Me.BtnWait.Visible = False

    Me.BtnOk.Enabled = True
    Me.BtnOk.Visible = True

  End Sub

End Class 'FormSendMailModalTimeout

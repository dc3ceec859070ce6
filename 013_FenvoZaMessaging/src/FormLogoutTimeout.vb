Imports System.Windows.Forms

''' <summary>
''' Shown when logging off from the mail client takes too long. Same Wait and Cancel behaviour as
''' the init dialog: Wait (or letting it time out) returns Yes and keeps waiting, Cancel returns No.
''' </summary>
Public Class FormLogoutTimeout
  Inherits FormUserReturnMessageFormBase

  Public Sub New(ByVal dialogDisplayMillisecBeforeQuit As Integer, ByVal theDefaultMailClient As String)

    MyBase.New(dialogDisplayMillisecBeforeQuit, theDefaultMailClient, String.Empty)

    Me.UserMessageText.Text = "AMS is attempting to log off from " & theDefaultMailClient & ", but the process is taking longer than reasonably expected. " & theDefaultMailClient & " may be waiting on you to interact with a hidden dialog window, or it may be in an unresponsive state. Would you like to continue waiting and see if this will clear itself up, or do you want to cancel the process?"
    Me.BtnCancel.Enabled = True
    Me.BtnCancel.Visible = True
    Me.BtnWait.Enabled = True
    Me.BtnWait.Visible = True
    Me.BtnOk.Enabled = False
    Me.BtnOk.Visible = False

  End Sub

End Class 'FormLogoutTimeout

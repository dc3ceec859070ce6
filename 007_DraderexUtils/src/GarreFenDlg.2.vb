Imports System.Threading

''' <summary>
''' The shared set-up of GarreFenDlg and the rule that decides whether an error may still open
''' a dialog (the message itself is always logged by the callers first).
''' </summary>
Partial Public Class GarreFenDlg

    ''' <summary>
    ''' A dialog for the same text as the last one shown is skipped while it is younger than this.
    ''' </summary>
    Private Const SameErrorSeconds As Integer = 10
    ''' <summary>
    ''' At most this many dialogs are opened in one burst of errors.
    ''' </summary>
    Private Const MaxErrorsShownInBurst As Integer = 10
    ''' <summary>
    ''' A burst ends when no dialog was opened for this long; the count then starts again.
    ''' </summary>
    Private Const BurstEndsAfterSeconds As Integer = 60

    ''' <summary>
    ''' Creates the dialog queue and the log record queue, and points the marshaler that
    ''' ShowError hands to the main form's BeginInvoke at ShowErrorOnMainThread.
    ''' </summary>
    Shared Sub New()
        mErrorQue = New Queue
        mErrorLoggerQue = New Queue
        mShowErrorMarshaler = New ShowErrorDelegate(AddressOf ShowErrorOnMainThread)
        mLastErrorMsg = String.Empty
        ' A string instance of its own, so no other code can lock on it by accident.
        mLastErrorMsgLock = New String("L"c, 1)
    End Sub

    ''' <summary>
    ''' True when the error may open a dialog. False for the same text as the last dialog within
    ''' SameErrorSeconds (it is still on screen or was just closed), and False once
    ''' MaxErrorsShownInBurst dialogs were opened without a pause of BurstEndsAfterSeconds, so a
    ''' loop of failures cannot bury the user in dialogs. Callers log the error either way.
    ''' </summary>
    Private Shared Function CheckErrorThreshold(ByVal errorString As String) As Boolean
        If errorString Is Nothing Then errorString = String.Empty
        SyncLock mLastErrorMsgLock
            Dim rightNow As Date = GetDateTime()
            Dim secondsSinceLastShown As Double = rightNow.Subtract(mLastTimeErrorShown).TotalSeconds

            If mErrorCount > 0 AndAlso secondsSinceLastShown < SameErrorSeconds AndAlso errorString = mLastErrorMsg Then
                Return False
            End If

            If secondsSinceLastShown >= BurstEndsAfterSeconds Then mErrorCount = 0
            If mErrorCount >= MaxErrorsShownInBurst Then Return False

            mErrorCount += 1
            mLastErrorMsg = errorString
            mLastTimeErrorShown = rightNow
            Return True
        End SyncLock
    End Function

End Class

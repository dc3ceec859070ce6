' Collects application error reports, writes them to a timestamped log file and shows them to the
' user in GarreFenFrm dialogs. StartErrorLogging picks the log file once and starts a background
' thread, LogMessage and EnQueueLogFileRecord push lines into a shared locked queue, and
' DeQueLogFileRecords drains that queue to the file about every two seconds. The ShowError
' overloads always log first. Then, unless the app is closing or CheckErrorThreshold refuses, they
' post the error to the main form's thread through mShowErrorMarshaler, or show a modal dialog
' directly when no main form is usable. Non-modal dialogs go through mErrorQue so that only one is
' visible at a time, and GarreFen_Closed advances that queue; nothing at all is logged until
' StartErrorLogging has run.
Imports System
Imports System.IO
Imports System.Text
Imports System.Threading
Imports Draderex
Imports Draderex.Utils

Partial Public Class GarreFenDlg : Implements IDisposable

    ''' <summary>
    ''' Its parameter order matches the four slots of the aoError array built in ShowError: message,
    ''' exception, menu option, screen.
    ''' </summary>
    Public Delegate Sub ShowErrorDelegate( _
                        ByVal errorString As String, _
                        ByVal errorObject As Exception, _
                        ByVal CurrentMenuOption As String, _
                        ByVal CurrentScreen As String)

    Public Delegate Sub ShowErrorMessageBox(ByVal Message As String, ByVal ex As Exception)

    ''' <summary>
    ''' Time of the previous LogMessage call, used to print the seconds elapsed since then; its
    ''' default value has year 1, which LogMessage treats as "never logged".
    ''' </summary>
    Friend Shared mLastTimeErrorLogged As DateTime
    ''' <summary>
    ''' True while the dialog at the head of mErrorQue has been shown and is still open, so
    ''' GarreFen_Closed knows the head must be removed.
    ''' </summary>
    Private Shared mQueuedAndShown As Boolean
    Private Shared mErrorCount As Integer
    Private Shared mLastTimeErrorShown As DateTime
    Private Shared mLastErrorMsg As String
    Private Shared mLastErrorMsgLock As String
    ''' <summary>
    ''' Non-modal error dialogs waiting to be shown; the head of the queue is the one on screen.
    ''' </summary>
    Private Shared mErrorQue As Queue
    ''' <summary>
    ''' Pending log lines; the queue object is also the lock shared by EnQueueLogFileRecord and
    ''' DeQueLogFileRecords.
    ''' </summary>
    Private Shared mErrorLoggerQue As Queue
    Private Shared mErrorLoggerThread As Thread
    Private Shared mShowErrorMarshaler As ShowErrorDelegate
    ''' <summary>
    ''' Stays Nothing until StartErrorLogging runs, and LogMessage uses that to drop messages before
    ''' logging starts.
    ''' </summary>
    Private Shared mLogFileName As String

    ''' <summary>
    ''' Returns Nothing before StartErrorLogging has been called.
    ''' </summary>
    Public Shared ReadOnly Property LogFileName() As String
        Get
            Return mLogFileName
        End Get
    End Property

    ''' <summary>
    ''' Runs its setup only once, because the log file name doubles as the "already started" flag;
    ''' later calls do nothing.
    ''' </summary>
    Public Shared Sub StartErrorLogging()
        Try
            If mLogFileName Is Nothing Then
                Dim MyAppDir As New Utils.DRADEREXApplicationDirectory
                ' Millisecond precision in the name keeps two runs started in the same second from
                ' sharing a file.
                mLogFileName = MyAppDir.Directory & "\" & Format(Now, "yyyyMMdd_HHmmssfff") & ".log"
                mErrorLoggerThread = New Thread(AddressOf LogFileRecordDequer)
                ' As a background thread the writer does not keep the process alive at exit.
                mErrorLoggerThread.IsBackground = True
                mErrorLoggerThread.Name = "GarreFenDlgQueDequer"
                mErrorLoggerThread.Start()
            End If
        Catch exError As Exception
            MessageBox.Show("An error occurred in StartErrorLogging." & vbCrLf & exError.Message & vbCrLf & exError.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The same error is either shown normally or only logged, depending on the user's Windows
    ''' domain.
    ''' </summary>
    Public Shared Sub ErrorToServerOnly(ByVal sMessage As String)
        Dim NewErrDlg As New GarreFenFrm
        Try
            Dim DomainName As String = System.Environment.GetEnvironmentVariable("UserDomain")
            ' ToUpper makes the domain comparison case-insensitive; a missing UserDomain variable
            ' takes the "not shown" branch.
            If DomainName IsNot Nothing AndAlso DomainName.ToUpper = "ZALVALIN" Then
                ShowError(sMessage)
            Else
                Dim ErrorMsg As String = "Not shown: " & sMessage
                LogMessage(ErrorMsg)
                With NewErrDlg
                    .ErrText = ErrorMsg
                    .LogFileName = mLogFileName
                    ' The form here only writes the unshown error log and is never displayed; the
                    ' Finally disposes it on both branches.
                    .CreateUnShownErrorLogForServerPickup()
                End With
            End If
        Catch ex As Exception
            LogMessage("An error occurred in ErrorToServerOnly." & vbCrLf & ex.Message)
        Finally
            NewErrDlg.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Logging happens before the closing and threshold checks, so suppressed errors still reach
    ''' the log file.
    ''' </summary>
    Public Shared Sub ShowError(ByVal errorString As String)
        Try
            LogMessage(errorString)
            If cUtils.AppIsClosing Then
                Exit Sub
            End If
            If Not CheckErrorThreshold(errorString) Then
                Exit Sub
            End If

            ' Four slots, indexes 0 to 3, in the order of ShowErrorDelegate's parameters, since
            ' BeginInvoke passes the array elements as those arguments.
            Dim aoError(3) As Object

            If errorString Is Nothing Then
            Else
                aoError(0) = errorString
            End If
            aoError(1) = Nothing
            aoError(2) = Nothing
            aoError(3) = Nothing

            ' BeginInvoke is asynchronous: the dialog is built later on the main form's UI thread,
            ' and this call returns at once.
            If (Utils.cUtils.MdiMainForm Is Nothing OrElse Utils.cUtils.MdiMainForm.IsDisposed) = False Then
                Utils.cUtils.MdiMainForm.BeginInvoke(mShowErrorMarshaler, aoError)
            Else
                ' Without a usable main form, the dialog is shown modally on the calling thread
                ' instead.
                ShowErrorWithoutMDI(errorString, Nothing, "", "")
            End If
        Catch exError As Exception
            MessageBox.Show("An exception occurred in ShowError1." & vbCrLf & exError.Message & vbCrLf & exError.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the one-argument overload, and it also logs the exception's message and stack
    ''' trace as separate lines.
    ''' </summary>
    Public Shared Sub ShowError(ByVal errorString As String, ByVal errorObject As Exception)
        Try
            LogMessage(errorString)
            If errorObject IsNot Nothing Then
                LogMessage(errorObject.Message)
                LogMessage(errorObject.StackTrace)
            End If
            If cUtils.AppIsClosing Then
                Exit Sub
            End If
            If Not CheckErrorThreshold(errorString) Then
                Exit Sub
            End If

            Dim aoError(3) As Object

            If errorString Is Nothing Then
            Else
                aoError(0) = errorString
            End If
            If errorObject IsNot Nothing Then
                aoError(1) = errorObject
            End If
            aoError(2) = Nothing
            aoError(3) = Nothing

            If (Utils.cUtils.MdiMainForm Is Nothing OrElse Utils.cUtils.MdiMainForm.IsDisposed) = False Then
                Utils.cUtils.MdiMainForm.BeginInvoke(mShowErrorMarshaler, aoError)
            Else
                ShowErrorWithoutMDI(errorString, errorObject, "", "")
            End If
        Catch exError As Exception
            MessageBox.Show("An exception occurred in ShowError2." & vbCrLf & exError.Message & vbCrLf & exError.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The log line joins the message and menu option with a space; a Nothing menu option adds only
    ''' the trailing space.
    ''' </summary>
    Public Shared Sub ShowError(ByVal errorString As String, ByVal errorObject As Exception, ByVal CurrentMenuOption As String)
        Try
            LogMessage(errorString & " " & CurrentMenuOption)
            If errorObject IsNot Nothing Then
                LogMessage(errorObject.Message)
                LogMessage(errorObject.StackTrace)
            End If
            If cUtils.AppIsClosing Then
                Exit Sub
            End If
            If Not CheckErrorThreshold(errorString) Then
                Exit Sub
            End If

            Dim aoError(3) As Object

            If errorString Is Nothing Then
            Else
                aoError(0) = errorString
            End If
            If errorObject IsNot Nothing Then
                aoError(1) = errorObject
            End If
            If CurrentMenuOption IsNot Nothing AndAlso CurrentMenuOption.Length > 0 Then
                aoError(2) = CurrentMenuOption
            Else
                ' An empty or Nothing menu option is replaced by the current form file name before
                ' marshaling.
                aoError(2) = Utils.cUtils.CrntFormFileName
            End If
            aoError(3) = Nothing

            If (Utils.cUtils.MdiMainForm Is Nothing OrElse Utils.cUtils.MdiMainForm.IsDisposed) = False Then
                Utils.cUtils.MdiMainForm.BeginInvoke(mShowErrorMarshaler, aoError)
            Else
                ' The raw arguments are passed here, and ShowErrorWithoutMDI applies its own
                ' fallbacks for empty values.
                ShowErrorWithoutMDI(errorString, errorObject, CurrentMenuOption, "")
            End If
        Catch exError As Exception
            MessageBox.Show("An exception occurred in ShowError3." & vbCrLf & exError.Message & vbCrLf & exError.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Fullest overload: both the menu option and the screen fall back to the values held in cUtils
    ''' when they are empty or Nothing.
    ''' </summary>
    Public Shared Sub ShowError(ByVal errorString As String, ByVal errorObject As Exception, ByVal CurrentMenuOption As String, ByVal CurrentScreen As String)
        Try
            LogMessage(errorString & " " & CurrentMenuOption & " " & CurrentScreen)
            If errorObject IsNot Nothing Then
                LogMessage(errorObject.Message)
                LogMessage(errorObject.StackTrace)
            End If
            If cUtils.AppIsClosing Then
                Exit Sub
            End If
            If Not CheckErrorThreshold(errorString) Then
                Exit Sub
            End If

            Dim aoError(3) As Object

            If errorString Is Nothing Then
            Else
                aoError(0) = errorString
            End If
            If errorObject IsNot Nothing Then
                aoError(1) = errorObject
            End If
            If CurrentMenuOption IsNot Nothing AndAlso CurrentMenuOption.Length > 0 Then
                aoError(2) = CurrentMenuOption
            Else
                aoError(2) = Utils.cUtils.CrntFormFileName
            End If
            If CurrentScreen IsNot Nothing AndAlso CurrentScreen.Length > 0 Then
                aoError(3) = CurrentScreen
            Else
                aoError(3) = Utils.cUtils.CrntScreenName
            End If

            If (Utils.cUtils.MdiMainForm Is Nothing OrElse Utils.cUtils.MdiMainForm.IsDisposed) = False Then
                Utils.cUtils.MdiMainForm.BeginInvoke(mShowErrorMarshaler, aoError)
            Else
                ShowErrorWithoutMDI(errorString, errorObject, CurrentMenuOption, CurrentScreen)
            End If
        Catch exError As Exception
            MessageBox.Show("An exception occurred in ShowError4." & vbCrLf & exError.Message & vbCrLf & exError.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds a non-modal dialog and queues it. Unlike the other paths, an empty menu option falls
    ''' back to CrntMenuOpt here, while the form file name is set separately.
    ''' </summary>
    Private Shared Sub ShowErrorOnMainThread(ByVal errorString As String, ByVal errorObject As Exception, ByVal CurrentMenuOption As String, ByVal CurrentScreen As String)
        Try
            Dim NewErrDlg As New GarreFenFrm
            AddHandler NewErrDlg.Closed, AddressOf GarreFen_Closed
            With NewErrDlg
                .ErrString = errorString
                If errorObject IsNot Nothing Then
                    .ErrObject = errorObject
                End If
                If CurrentMenuOption IsNot Nothing AndAlso CurrentMenuOption.Length > 0 Then
                    .MenuOption = CurrentMenuOption
                Else
                    .MenuOption = Utils.cUtils.CrntMenuOpt
                End If
                .FormFileName = Utils.cUtils.CrntFormFileName
                If CurrentScreen IsNot Nothing AndAlso CurrentScreen.Length > 0 Then
                    .Screen = CurrentScreen
                Else
                    .Screen = Utils.cUtils.CrntScreenName
                End If

                .LogFileName = mLogFileName

            End With
            ' Only the first dialog queued is shown at once. For A, B and C queued together: A is
            ' shown. When A closes, it is removed, and B is shown. When B closes, it is removed,
            ' and C is shown.
            mErrorQue.Enqueue(NewErrDlg)
            ' A count of 1 means no other queued dialog is on screen, so this one is shown now;
            ' otherwise GarreFen_Closed shows it later.
            If mErrorQue.Count = 1 Then
                mQueuedAndShown = True
                NewErrDlg.Show()
            End If

        Catch ex As Exception
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg = msg & "  Inner Exception: " & ex.InnerException.Message
            End If
            LogMessage("An exception occurred in ShowErrorOnMainThread." & vbCrLf & msg & vbCrLf & ex.StackTrace)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Blocks the caller until the user closes the dialog, then disposes it.
    ''' </summary>
    Private Shared Sub ShowErrorWithoutMDI(ByVal errorString As String, ByVal errorObject As Exception, ByVal CurrentMenuOption As String, ByVal CurrentScreen As String)
        Try
            Dim NewErrDlg As New GarreFenFrm
            ' Closing this dialog also fires GarreFen_Closed. This path never sets
            ' mQueuedAndShown, so the handler removes nothing from the queue and only shows its
            ' current head, if it has one.
            AddHandler NewErrDlg.Closed, AddressOf GarreFen_Closed
            With NewErrDlg
                .ErrString = errorString
                If errorObject IsNot Nothing Then
                    .ErrObject = errorObject
                End If
                If CurrentMenuOption IsNot Nothing AndAlso CurrentMenuOption.Length > 0 Then
                    .MenuOption = CurrentMenuOption
                Else
                    .MenuOption = Utils.cUtils.CrntFormFileName
                End If
                If CurrentScreen IsNot Nothing AndAlso CurrentScreen.Length > 0 Then
                    .Screen = CurrentScreen
                Else
                    .Screen = Utils.cUtils.CrntScreenName
                End If

                .LogFileName = mLogFileName

                .ShowDialog()
                .Dispose()
            End With
        Catch ex As Exception
            LogMessage("An exception occurred in ShowError." & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Advances the dialog queue each time a dialog closes.
    ''' </summary>
    Private Shared Sub GarreFen_Closed(ByVal sender As Object, e As System.EventArgs)
        Try
            ' The flag means the dialog being shown is still at the head of the queue. A dialog
            ' started by the code below stays at the head until it closes.
            If mQueuedAndShown AndAlso mErrorQue.Count > 0 Then
                mErrorQue.Dequeue()
                mQueuedAndShown = False
            End If
            If mErrorQue.Count > 0 Then
                ' Peek rather than Dequeue keeps the next dialog at the head, so its own close
                ' removes it. Example: with B and C waiting after A closes, B is shown and stays
                ' queued, and closing B removes it and shows C.
                Dim oErrDlg As GarreFenFrm = CType(mErrorQue.Peek(), GarreFenFrm)
                mQueuedAndShown = True
                oErrDlg.Show()
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred in GarreFen:Closing" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The timestamp is taken before the early exit, but nothing is recorded until
    ''' StartErrorLogging has set the log file name.
    ''' </summary>
    Public Shared Sub LogMessage(sMessage As String)
        Dim timestamp As DateTime
        timestamp = Now
        If mLogFileName Is Nothing Then
            Exit Sub
        End If
        Try
            ' The year check separates the first call, where mLastTimeErrorLogged still holds its
            ' default, from later ones. For example, a call 1.5 s after the previous one writes
            ' "…:fff, 1.500 > message (thread id)".
            If mLastTimeErrorLogged.Year = Now.Year Then
                Dim dTimeLapse As Double = Now.Subtract(mLastTimeErrorLogged).TotalMilliseconds
                EnQueueLogFileRecord(timestamp.ToString("MM-dd-yy HH:mm:ss:fff") & ", " & Format(dTimeLapse / 1000, "#0.000") & " > " & sMessage & " (" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & ")")
            Else
                ' The literal spaces in the format pad the line where the elapsed-seconds column
                ' would be.
                EnQueueLogFileRecord(timestamp.ToString("MM-dd-yy HH:mm:ss:fff       ") & " > " & sMessage & " (" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & ")")
            End If
            mLastTimeErrorLogged = Now
        Catch exError As Exception
            MessageBox.Show("An exception occurred in LogMessage." & vbCrLf & exError.Message & vbCrLf & exError.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared Sub EnQueueLogFileRecord(ErrorMessage As String)
        Try
            ' Locks the same object the flush drains under, so lines cannot be added halfway
            ' through a drain.
            SyncLock (mErrorLoggerQue)
                mErrorLoggerQue.Enqueue(ErrorMessage)
            End SyncLock
        Catch exError As Exception
            MessageBox.Show("An exception occurred in EnQueueLogFileRecord." & vbCrLf & exError.Message & vbCrLf & exError.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Flushes pending lines about every two seconds for the life of the process, so entries reach
    ''' the file in batches with up to that much delay.
    ''' </summary>
    Private Shared Sub LogFileRecordDequer()
        Try
            Do While (1 <> 0)
                Thread.Sleep(2000)
                DeQueLogFileRecords()
            Loop
        Catch ex As Exception
            MessageBox.Show("An error occurred in GarreFenDlg.GarreFenDlgQueDequer", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Public so a caller can also force a flush; it returns at once when nothing is queued.
    ''' </summary>
    Public Shared Sub DeQueLogFileRecords()
        Dim objFileStr As FileStream
        Dim myOutStream As StreamWriter
        Dim sbErrors As StringBuilder
        Try
            If mErrorLoggerQue.Count = 0 Then
                Exit Sub
            Else
                sbErrors = New StringBuilder
            End If

            ' All queued lines are taken in one lock, so a whole batch becomes a single write and
            ' producers wait only for the copy.
            SyncLock (mErrorLoggerQue)
                Do While mErrorLoggerQue.Count > 0
                    sbErrors.Append(mErrorLoggerQue.Dequeue & vbCrLf)
                Loop
            End SyncLock

            If sbErrors.Length > 0 Then
                ' Append mode adds to the file created for this run, and FileShare.ReadWrite lets
                ' other processes open the log while it is being written.
                objFileStr = New FileStream(mLogFileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                myOutStream = New StreamWriter(objFileStr)
                myOutStream.Write(sbErrors.ToString)
            End If

        Catch exIO As IOException
            ' On an IO failure the whole batch goes back into the queue as one record, to be
            ' retried on the next cycle.
            EnQueueLogFileRecord(sbErrors.ToString)
        Catch exError As Exception
            MessageBox.Show("An exception occurred in DeQueLogFileRecord." & vbCrLf & exError.Message & vbCrLf & exError.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                If myOutStream IsNot Nothing Then
                    ' Closing the StreamWriter also closes the FileStream under it; any error on
                    ' close is ignored.
                    myOutStream.Close()
                End If
            Catch ex As Exception

            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Disposes every dialog still queued, including one that may be on screen. mErrorQue is
    ''' Shared, so disposing any instance empties the queue for the whole class.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If mErrorQue.Count > 0 Then
                Do While mErrorQue.Count > 0
                    Dim oErrDlg As GarreFenFrm = CType(mErrorQue.Dequeue(), GarreFenFrm)
                    oErrDlg.Dispose()
                    oErrDlg = Nothing
                Loop
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred in GarreFenDlg:Dispose. Please save a copy of this error message and notify DRADEREX." _
                            & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "GarreFen!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

End Class

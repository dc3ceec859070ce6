Imports System.Threading
Imports AppDirectory
Imports DevExpress.XtraEditors

''*****************************************************************************
''' /// <remarks>
''' /// Class Name:
''' ///      GarreFenDlg
''' ///
''' /// Summary of the class functionality:
''' ///      Unhanded exception handler
''' ///
''' /// Classes referred to by this class:
''' ///       GarreFenFrm
''' ///
''' /// Version:
''' ///      1.0
''' ///
''' </remarks>
''*****************************************************************************
Partial Public Class GarreFenDlg
    Implements IDisposable

    Delegate Sub ShowErrorDelegate(ByVal errorString As String, ByVal errorObject As Exception, ByVal CurrentMenuOption As String, ByVal CurrentScreen As String)
    Private Shared mShowErrorMarshaler As ShowErrorDelegate
    Private Shared mLogFileName As String
    ''' <summary>
    ''' This is also used to compute the elapsed-time field of each log line, not only to record
    ''' when an error was logged.
    ''' </summary>
    Friend Shared mLastTimeErrorLogged As Date

#Region " Public Methods "

    ''' <summary>
    ''' This is Nothing until StartErrorLogging has run.
    ''' </summary>
    Public Shared ReadOnly Property LogFileName() As String
        Get
            Return mLogFileName
        End Get
    End Property

    ''*****************************************************************************
    ''' /// <summary>
    ''' /// Start error logging by creating the log file name
    ''' /// </summary>
    ''*****************************************************************************
    Public Shared Sub StartErrorLogging()
        Try
            ' Only the first call creates the file name and starts the writer thread, so later
            ' calls change nothing. EnQueueLogFileRecord and DeQueLogFileRecords both lock on
            ' mErrorLoggerQue, so that queue must exist before any logging.
            If mLogFileName Is Nothing Then
                Dim AdpAppDirectory As New DRADEREXApplicationDirectory()
                ' The name includes milliseconds, so each start gets its own file name in the
                ' application directory.
                mLogFileName = AdpAppDirectory.Directory & "\" & Format(GetDateTime(), "yyyyMMdd_HHmmssfff") & ".log"
                mErrorLoggerThread = New Thread(New ThreadStart(AddressOf LogFileRecordDequer))
                mErrorLoggerThread.IsBackground = True
                mErrorLoggerThread.Name = "GarreFenDlgQueDequer"
                mErrorLoggerThread.Start()
            End If
        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in StartErrorLogging." & ControlChars.CrLf & _
                   errExc.Message & ControlChars.CrLf & _
                   errExc.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub

    ''*****************************************************************************
    ''' /// <summary>
    ''' /// Function Name:
    ''' ///      ErrorToServerOnly
    ''' /// Summary of function functionality:
    ''' ///      Logs the message and leaves an unshown error log for server pickup.
    ''' /// </summary>
    ''*****************************************************************************
    Public Shared Sub ErrorToServerOnly(ByVal sMessage As String)
        Dim frmGarreFenFrm As New GarreFenFrm
        Try
            Dim CurrentUserDomain As String = Environment.GetEnvironmentVariable("UserDomain")
            ' When the user's Windows domain matches the fixed name checked here, the error is
            ' shown instead of being recorded only for the server.
            If (CurrentUserDomain IsNot Nothing) AndAlso (CurrentUserDomain.ToUpper() = "AMSSOFTWARE") Then
                ShowError(sMessage)
            Else
                ' The "Not shown: " prefix separates these records in the log from errors that
                ' reached a dialog.
                Dim UnShowErrorMsg = "Not shown: " & sMessage
                LogMessage(UnShowErrorMsg)
                With frmGarreFenFrm
                    .ErrText = UnShowErrorMsg
                    .LogFileName = mLogFileName
                    .CreateUnShownErrorLogForServerPickup()
                End With
            End If
        Catch errExc As Exception
            LogMessage("An error occurred in ErrorToServerOnly." & ControlChars.CrLf & errExc.Message)
        Finally
            frmGarreFenFrm.Dispose()
        End Try
    End Sub


    ''*****************************************************************************
    ''' /// <summary>
    ''' /// Function Name:
    ''' ///      ShowError
    ''' ///
    ''' /// Summary of function functionality:
    ''' ///      Handler for 1 parameter ShowError function.  Logs and shows
    ''' ///      a one-line error message.
    ''' ///
    ''' /// How the Function works:
    ''' /// Inputs:
    ''' ///  string errorString -- error string to display/log
    ''' /// Outputs:
    ''' ///   None
    ''' /// </summary>
    ''' /// <param name="errorString"></param>
    ''*****************************************************************************
    Public Shared Sub ShowError(ByVal errorString As String)
        ' The message is logged before the closing and threshold checks, so it reaches the log
        ' even when no dialog is shown.
        Try
            ' Log the error first
            LogMessage(errorString)

            ' backout if we are closing the application
            If AppIsClosing Then Exit Sub   ' this ensures no window is created
            ' CheckErrorThreshold decides whether this error may still be shown, and logging
            ' has already happened either way.
            If Not CheckErrorThreshold(errorString) Then Exit Sub ' backout if too many errors
            ' Set up arguments to ShowError so it doesn't compete
            ' with other parent thread things like catching Error events.
            Dim args(3) As Object
            If Not errorString Is Nothing Then
                args(0) = errorString
            End If
            args(1) = Nothing
            args(2) = Nothing
            args(3) = Nothing

            ' marshal the call to ShowErrorOnMainThread onto the main form's thread.
            Dim CrntMdiForm As Form = MdiMainForm
            If CrntMdiForm IsNot Nothing AndAlso Not CrntMdiForm.IsDisposed Then
                ' BeginInvoke returns without waiting, so the caller is not blocked by the
                ' dialog. The four elements of args become the four ShowErrorDelegate
                ' parameters in order, so args must keep exactly four slots in that order.
                CrntMdiForm.BeginInvoke(mShowErrorMarshaler, args)
            Else
                'This is a control, but there is no MDI form to marshal.  Show it anyway.
                ShowErrorWithoutMDI(errorString, Nothing, "", "")
            End If
        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An exception occurred in ShowError1." & ControlChars.CrLf & _
                   errExc.Message & ControlChars.CrLf & _
                   errExc.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try

    End Sub

    Public Shared Sub ShowError(ByVal errorString As String, ByVal errorObject As System.Exception)
        Try
            ' Log the error/exception first
            LogMessage(errorString)
            If errorObject IsNot Nothing Then
                LogMessage(errorObject.Message)
                LogMessage(errorObject.StackTrace)
            End If

            ' backout if we are closing the application
            If AppIsClosing Then Exit Sub   ' this ensures no window is created
            If Not CheckErrorThreshold(errorString) Then Exit Sub ' backout if too many errors
            ' Set up arguments to ShowError so it doesn't compete
            ' with other parent thread things like catching Error events.
            Dim args(3) As Object
            If Not errorString Is Nothing Then
                args(0) = errorString
            End If
            If errorObject IsNot Nothing Then args(1) = errorObject
            args(2) = Nothing
            args(3) = Nothing

            ' marshal the call to ShowErrorOnMainThread onto the main form's thread.
            Dim CrntMdiForm As Form = MdiMainForm
            If CrntMdiForm IsNot Nothing AndAlso Not CrntMdiForm.IsDisposed Then
                CrntMdiForm.BeginInvoke(mShowErrorMarshaler, args)
            Else
                'This is a control, but there is no MDI form to marshal.  Show it anyway.
                ShowErrorWithoutMDI(errorString, errorObject, "", "")
            End If
        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An exception occurred in ShowError2." & ControlChars.CrLf & _
                   errExc.Message & ControlChars.CrLf & _
                   errExc.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try

    End Sub

    ''*****************************************************************************
    ''' /// <summary>
    ''' /// Function Name:
    ''' ///      ShowError
    ''' ///
    ''' /// Summary of function functionality:
    ''' ///      Handler for 3 parameter ShowError function.  Logs and shows
    ''' ///      a one-line error message with exception.
    ''' ///
    ''' /// How the Function works:
    ''' /// Inputs:
    ''' ///  string errorString -- error string to display/log
    ''' ///     System.Exception errorObject - error exception to dump to the log
    ''' ///       string CurrentMenuOption
    ''' /// Outputs:
    ''' ///   None
    ''' /// </summary>
    ''' <param name="errorString"></param>
    ''*****************************************************************************
    Public Shared Sub ShowError(ByVal errorString As String, ByVal errorObject As System.Exception, ByVal CurrentMenuOption As String)
        Try
            ' Log the error/exception first
            LogMessage(errorString & " " & CurrentMenuOption)
            If errorObject IsNot Nothing Then
                LogMessage(errorObject.Message)
                LogMessage(errorObject.StackTrace)
            End If

            ' backout if we are closing the application
            If AppIsClosing Then Exit Sub   ' this ensures no window is created
            If Not CheckErrorThreshold(errorString) Then Exit Sub ' backout if too many errors
            ' Set up arguments to ShowError so it doesn't compete
            ' with other parent thread things like catching Error events.
            Dim args(3) As Object
            If Not errorString Is Nothing Then
                args(0) = errorString
            End If
            If errorObject IsNot Nothing Then args(1) = errorObject
            If (CurrentMenuOption IsNot Nothing) AndAlso (CurrentMenuOption.Length > 0) Then
                args(2) = CurrentMenuOption
            Else
                ' When no menu option is given, CrntFormFileName fills this slot.
                ' ShowErrorOnMainThread then falls back to CrntMenuOpt only when this value is
                ' also empty.
                args(2) = CrntFormFileName
            End If
            args(3) = Nothing

            ' marshal the call to ShowErrorOnMainThread onto the main form's thread.
            Dim CrntMdiForm As Form = MdiMainForm
            If CrntMdiForm IsNot Nothing AndAlso Not CrntMdiForm.IsDisposed Then
                CrntMdiForm.BeginInvoke(mShowErrorMarshaler, args)
            Else
                'This is a control, but there is no MDI form to marshal.  Show it anyway.
                ShowErrorWithoutMDI(errorString, errorObject, CurrentMenuOption, "")
            End If
        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An exception occurred in ShowError3." & ControlChars.CrLf & _
                   errExc.Message & ControlChars.CrLf & _
                   errExc.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub

    ''*****************************************************************************
    ''' /// <summary>
    ''' /// Function Name:
    ''' ///      ShowError
    ''' ///
    ''' /// Summary of function functionality:
    ''' ///      Handler for 4 parameter ShowError function.  Logs and shows
    ''' ///      a one-line error message with exception.
    ''' ///
    ''' /// How the Function works:
    ''' /// Inputs:
    ''' ///  string errorString -- error string to display/log
    ''' ///     System.Exception errorObject - error exception to dump to the log
    ''' ///       string CurrentMenuOption
    ''' ///       string CurrentScreen
    ''' /// Outputs:
    ''' ///   None
    ''' /// </summary>
    ''' <param name="errorString"></param>
    ''*****************************************************************************
    Public Shared Sub ShowError(ByVal errorString As String, ByVal errorObject As System.Exception, ByVal CurrentMenuOption As String, ByVal CurrentScreen As String)
        Try
            ' Log the error/exception first
            LogMessage(errorString & " " & CurrentMenuOption & " " & CurrentScreen)
            If errorObject IsNot Nothing Then
                LogMessage(errorObject.Message)
                LogMessage(errorObject.StackTrace)
            End If

            ' backout if we are closing the application
            If AppIsClosing Then Exit Sub   ' this ensures no window is created
            If Not CheckErrorThreshold(errorString) Then Exit Sub ' backout if too many errors
            ' Set up arguments to ShowError so it doesn't compete
            ' with other parent thread things like catching Error events.
            Dim args(3) As Object
            If Not errorString Is Nothing Then
                args(0) = errorString
            End If
            If errorObject IsNot Nothing Then args(1) = errorObject
            If CurrentMenuOption IsNot Nothing AndAlso CurrentMenuOption.Length > 0 Then
                args(2) = CurrentMenuOption
            Else
                args(2) = CrntFormFileName
            End If
            If CurrentScreen IsNot Nothing AndAlso CurrentScreen.Length > 0 Then
                args(3) = CurrentScreen
            Else
                ' An empty screen argument is replaced by CrntScreenName here, before the call
                ' crosses to the main thread.
                args(3) = CrntScreenName
            End If

            ' marshal the call to ShowErrorOnMainThread onto the main form's thread.
            Dim CrntMdiForm As Form = MdiMainForm
            If CrntMdiForm IsNot Nothing AndAlso Not CrntMdiForm.IsDisposed Then
                CrntMdiForm.BeginInvoke(mShowErrorMarshaler, args)
            Else
                'This is a control, but there is no MDI form to marshal.  Show it anyway.
                ShowErrorWithoutMDI(errorString, errorObject, CurrentMenuOption, CurrentScreen)
            End If
        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An exception occurred in ShowError4." & ControlChars.CrLf & _
                   errExc.Message & ControlChars.CrLf & _
                   errExc.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub
#End Region

#Region " Private Methods "

    ''*****************************************************************************
    ''' /// <summary>
    ''' /// Function Name:
    ''' ///      ShowErrorOnMainThread
    ''' ///
    ''' /// Summary of function functionality:
    ''' ///      This is the main executive function of the class.
    ''' ///       It should never be called directly by a client while the program is running.
    ''' ///       It will be called indirectly through the BeginInvoke method of the main form of the
    ''' ///       program.
    ''' ///
    ''' /// How the Function works:
    ''' /// Inputs:
    ''' ///  string errorString -- error string to display/log
    ''' ///     System.Exception errorObject - error exception to dump to the log
    ''' ///       string CurrentMenuOption - menu option we were processing when the error occurred
    ''' /// Outputs:
    ''' ///   None
    ''' /// </summary>
    ''' <param name="errorString"></param>
    ''' <param name="errorObject"></param>
    ''' <param name="CurrentMenuOption"></param>
    ''' <param name="CurrentScreen"></param>
    ''*****************************************************************************
    Private Shared Sub ShowErrorOnMainThread(ByVal errorString As String, ByVal errorObject As System.Exception, ByVal CurrentMenuOption As String, ByVal CurrentScreen As String)
        Try

            Dim newErrDlg As New GarreFenFrm()
            ' The Closed handler is what advances the queue, so every error form must have it
            ' attached or waiting forms are never shown.
            AddHandler newErrDlg.Closed, AddressOf GarreFen_Closed
            With newErrDlg
                .ErrString = errorString
                If errorObject IsNot Nothing Then .ErrObject = errorObject
                If (CurrentMenuOption IsNot Nothing) AndAlso (CurrentMenuOption.Length > 0) Then
                    .MenuOption = CurrentMenuOption
                Else
                    .MenuOption = CrntMenuOpt
                End If
                .FormFileName = CrntFormFileName
                If CurrentScreen IsNot Nothing AndAlso CurrentScreen.Length > 0 Then
                    .Screen = CurrentScreen
                Else
                    .Screen = CrntScreenName
                End If

                .LogFileName = mLogFileName
            End With

            ' enqueue the failing screen object
            mErrorQue.Enqueue(newErrDlg)
            ' Only the form that finds the queue empty is shown here. Later forms wait in
            ' mErrorQue until GarreFen_Closed shows them, so a burst of errors produces a
            ' chain of dialogs rather than a stack of them.
            If mErrorQue.Count = 1 Then
                ' This marks the queue head as the form on screen, so GarreFen_Closed
                ' removes it before showing the next one.
                mQueuedAndShown = True
                newErrDlg.Show()
            End If
        Catch errExc As Exception
            Dim Msg As String
            Msg = errExc.Message
            If errExc.InnerException IsNot Nothing Then
                Msg = Msg & "  Inner Exception: " & errExc.InnerException.Message
            End If
            LogMessage("An exception occurred in ShowErrorOnMainThread." & ControlChars.CrLf & Msg & ControlChars.CrLf & errExc.StackTrace)
        Finally
        End Try
    End Sub

    ''*****************************************************************************
    ''' /// <summary>
    ''' /// Function Name:
    ''' ///      ShowErrorWithoutMDI
    ''' ///
    ''' /// Summary of function functionality:
    ''' ///      This is intended for use when an MDI main form is NOT present.
    ''' ///      It shows the error in the current thread and does not allow
    ''' ///      gathering info in background.  This can cause a GUI and information
    ''' ///      race condition.
    ''' /// Inputs:
    ''' ///  string errorString -- error string to display/log
    ''' ///     System.Exception errorObject - error exception to dump to the log
    ''' ///       string CurrentMenuOption - menu option we were processing when the error occurred
    ''' /// Outputs:
    ''' ///   None
    ''' /// </summary>
    ''' <param name="errorString"></param>
    ''' <param name="errorObject"></param>
    ''' <param name="CurrentMenuOption"></param>
    ''' <param name="CurrentScreen"></param>
    ''*****************************************************************************
    Private Shared Sub ShowErrorWithoutMDI(ByVal errorString As String, ByVal errorObject As System.Exception, ByVal CurrentMenuOption As String, ByVal CurrentScreen As String)
        Try
            Dim errDlg As New GarreFenFrm()
            ' Closing this modal form also runs GarreFen_Closed, which can show a form
            ' waiting in mErrorQue.
            AddHandler errDlg.Closed, AddressOf GarreFen_Closed
            With errDlg
                .ErrString = errorString
                If errorObject IsNot Nothing Then .ErrObject = errorObject
                If (CurrentMenuOption IsNot Nothing) AndAlso (CurrentMenuOption.Length > 0) Then
                    .MenuOption = CurrentMenuOption
                Else
                    .MenuOption = CrntFormFileName
                End If
                If CurrentScreen IsNot Nothing AndAlso CurrentScreen.Length > 0 Then
                    .Screen = CurrentScreen
                Else
                    .Screen = CrntScreenName
                End If
                .LogFileName = mLogFileName
                .StartPosition = FormStartPosition.CenterScreen
                ' ShowDialog blocks this thread until the user closes the form, and this form
                ' is never placed in mErrorQue.
                .ShowDialog()
                .Dispose()
            End With
        Catch errExc As Exception
            LogMessage("An exception occurred in ShowError." & ControlChars.CrLf & errExc.Message)
        End Try
    End Sub
#End Region

#Region " GarreFen Form Events "
    Private Shared Sub GarreFen_Closed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' if we are here then clicking the X on the last window caused the closing event to
            ' bubble back to us.
            If mQueuedAndShown AndAlso mErrorQue.Count > 0 Then
                ' remove the window that was shown and go back to normal mode.
                mErrorQue.Dequeue() ' hokey way of doing it, but it works.
                mQueuedAndShown = False
            End If

            If mErrorQue.Count > 0 Then
                ' Worked example with forms A, B and C queued and A on screen: closing A
                ' removes A from the queue and shows B, which stays at the head of the queue
                ' while it is on screen. Closing B then shows C in the same way. The form on
                ' screen is always the queue head, so mQueuedAndShown is set again below.
                If Not (MdiMainForm Is Nothing) Then
                    Dim frmGarreFen As GarreFenFrm = CType(mErrorQue.Peek(), GarreFenFrm)
                    ' With a main form present, it is passed as the owner of the next dialog.
                    mQueuedAndShown = True
                    frmGarreFen.Show(MdiMainForm)
                Else
                    ' show it
                    Dim frmGarreFen As GarreFenFrm = CType(mErrorQue.Peek(), GarreFenFrm)
                    mQueuedAndShown = True
                    frmGarreFen.Show()
                End If
            End If
        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in GarreFen:Closing" & ControlChars.CrLf & errExc.Message & ControlChars.CrLf & errExc.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub
#End Region

    Public Shared Sub LogMessage(ByVal sMessage As String)
        Dim dDateTime As Date
        Dim dLastTime As Date
        Dim dElapsed As Double
        Dim sTime As String
        Dim iMssgLen As Integer
        Dim iStart As Integer
        Dim iLen As Integer
        Dim sExtra As String

        dDateTime = GetDateTime()

        ' Until StartErrorLogging has set the file name, messages are dropped without being
        ' queued.
        If mLogFileName Is Nothing Then Exit Sub

        Try
            ' get the elapsed time since our last timestamp.  This difference indicates
            ' where time is being spent in processing. It also helps catch general suspend
            ' errors like closing the laptop when the program was in the background or
            ' when we printed or did a ShowDialog(); 
            If mLastTimeErrorLogged.Year = GetDateTime().Year Then
                dLastTime = GetDateTime()
                Dim elapsed = dLastTime.Subtract(mLastTimeErrorLogged)
                dElapsed = elapsed.TotalMilliseconds
                ' For example, 1500 ms since the last message on thread 7 gives "..., 1.500
                ' (07) ".
                sTime = dDateTime.ToString("MM-dd-yy HH:mm:ss:fff") & ", " & Format(dElapsed / 1000, "#0.000") & " (" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString("00") & ") "
            Else
                ' The seven literal spaces take the place of the ", 0.000" elapsed field so
                ' the message text stays aligned.
                sTime = dDateTime.ToString("MM-dd-yy HH:mm:ss:fff       ") & " (" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString("00") & ") "
            End If

            If sMessage Is Nothing Then sMessage = String.Empty
            iMssgLen = sMessage.Length
            If iMssgLen = 0 Then
                ' An empty or Nothing message still writes a record containing only the time
                ' prefix.
                EnQueueLogFileRecord(sTime)
            Else
                iStart = 0
                sExtra = ""
                While iMssgLen > 0
                    ' log the message a chunk at a time.
                    If iMssgLen > 256 Then
                        iLen = 256
                    Else
                        iLen = iMssgLen
                    End If
                    EnQueueLogFileRecord(sTime & sExtra & sMessage.Substring(iStart, iLen))
                    iMssgLen -= iLen
                    iStart += iLen
                    ' these chunks need indententation to look pretty. However, this causes
                    ' an issue with Windows Event logs -- they generate blank areas instead of
                    ' just showing the next line.
                    sExtra = "   > "
                End While
            End If
            ' The timestamp is taken after enqueuing, so the next message's elapsed time is
            ' measured from the end of this call.
            mLastTimeErrorLogged = GetDateTime()
        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An exception occurred in LogMessage." & ControlChars.CrLf & _
                   errExc.Message & ControlChars.CrLf & _
                   errExc.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#Region " Log File Record Queing/Dequeing code "
    Public Shared Sub EnQueueLogFileRecord(ByVal ErrorMessage As String)
        Try
            SyncLock (mErrorLoggerQue)
                mErrorLoggerQue.Enqueue(ErrorMessage)
            End SyncLock
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An exception occurred in EnQueueLogFileRecord." & ControlChars.CrLf & _
              ex.Message & ControlChars.CrLf & _
              ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Shared Sub LogFileRecordDequer()
        Try
            While True
                ' Records reach the file at most once every two seconds. This is a background
                ' thread, so the process does not wait for it at exit. Records still queued at
                ' that point are written only if DeQueLogFileRecords is called directly.
                Thread.Sleep(2000)
                DeQueLogFileRecords()
            End While

        Catch errExc As ThreadAbortException
            ' Mono aborts this background thread when the process ends: that is no error to show.
        Catch errExc As Exception
            ' Any exception leaves the loop and ends the thread, and after that nothing more
            ' is written to the log file.
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in GarreFenDlg.GarreFenDlgQueDequer", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            ' this ends the dequeing so be 100% sure we catch all errors
        End Try
    End Sub

    Public Shared Sub DeQueLogFileRecords()
        Dim LogFileRecordTotal As System.Text.StringBuilder
        Dim fFile As IO.FileStream
        Dim streamWriter As IO.StreamWriter
        Try

            ' This count is read without the lock, so a record added just after the check is
            ' picked up on the next pass.
            If mErrorLoggerQue.Count = 0 Then Exit Sub  ' any error logging appends to this file, so just return

            LogFileRecordTotal = New System.Text.StringBuilder
            ' The lock is held only while draining into the StringBuilder, and the file write
            ' happens outside it. Producers calling EnQueueLogFileRecord never wait on disk
            ' I/O, and each record ends up in exactly one batch.
            SyncLock (mErrorLoggerQue)
                While mErrorLoggerQue.Count > 0
                    ' add the data in the order of the queue
                    LogFileRecordTotal.Append(mErrorLoggerQue.Dequeue() & ControlChars.CrLf)
                End While
            End SyncLock

            ' dequeued and compiled to string builder. Write it to file as fast as possible
            ' to reduce the chance of a corruption due to user clicking reset.
            If LogFileRecordTotal.Length > 0 Then
                ' Append mode adds to an existing file. FileShare.ReadWrite lets other readers
                ' and writers keep the file open at the same time.
                fFile = New IO.FileStream(mLogFileName, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)
                streamWriter = New IO.StreamWriter(fFile)
                streamWriter.Write(LogFileRecordTotal.ToString)

                If RunningUnderDebug Then
                    ' if we are doing our own debugging, set a breakpoint here
                    ' after this next write, then just check to ensure
                    ' nothing was missed.

                    ' NOTE: writes may not be instantaneous here for 
                    ' two programs writing to the same file...
                    ' this is not so much an issue unless the buffer is full
                    ' as in the code executed above.
                End If
            End If

        Catch e As System.IO.IOException
            ' may just be a case where two threads are trying to write to the file at once.
            ' the encapsulation of mErrorLoggerQue should preclude this at the thread level, but
            ' writes to other log files can result in conflicts.
            ' just put the item back at the tail of the queue and see if it works next time.
            EnQueueLogFileRecord(LogFileRecordTotal.ToString)
        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(
              "An exception occurred in DeQueLogFileRecord." & ControlChars.CrLf & _
              errExc.Message & ControlChars.CrLf & _
              errExc.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            Try
                If Not streamWriter Is Nothing Then
                    ' Closing the writer flushes the batch and closes the FileStream
                    ' underneath it.
                    streamWriter.Close()
                End If
            Catch ex As Exception
                ' fail silently
            End Try

        End Try
    End Sub
#End Region

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            ' dequeue and dispose all items that were not shown
            While mErrorQue.Count > 0
                Dim errDlg As GarreFenFrm = CType(mErrorQue.Dequeue(), GarreFenFrm)
                errDlg.Dispose()
            End While

        Catch errExc As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in GarreFenDlg:Dispose. Please save a copy of this error message and notify DRADEREX." & ControlChars.CrLf & _
  errExc.Message & ControlChars.CrLf & _
  errExc.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Sub

    Delegate Sub ShowErrorMessageBox(ByVal Message As String, ByVal ex As Exception)

#Region " Data Members "
    ''' <summary>
    ''' When True, the head of mErrorQue is the form currently on screen.
    ''' </summary>
    Private Shared mQueuedAndShown As Boolean
    Private Shared mErrorCount As Integer
    Private Shared mLastTimeErrorShown As Date
    Private Shared mLastErrorMsg As String
    Private Shared mLastErrorMsgLock As String
    ''' <summary>
    ''' This holds GarreFenFrm instances waiting to be shown, and it is touched only on the
    ''' main form's thread or the thread showing a modal error.
    ''' </summary>
    Private Shared mErrorQue As Queue
    ''' <summary>
    ''' This holds log lines waiting for the writer thread, and every Enqueue and drain is done
    ''' under a lock on this object.
    ''' </summary>
    Private Shared mErrorLoggerQue As Queue
    Private Shared mErrorLoggerThread As Thread
#End Region

End Class

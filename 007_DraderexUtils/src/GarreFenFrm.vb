Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ComponentModel
Imports System.Text
Imports Microsoft.Win32
Imports System.Threading
Imports DevExpress.XtraEditors
Imports System.Drawing.Printing
Imports Draderex.Framework

''' <summary>
''' Class GarreFenFrm.
''' </summary>
''' <remarks></remarks>
Partial Public Class GarreFenFrm

    Private mMB As draderexMessageBox = New draderexMessageBox
    Private mErrString As String 'Err.Description
    Private mErrObject As Exception 'Object Err
    Private mLogFileName As String = "not set yet"
    Private mExtendedServerError As String = ""
    Private mErrText As String = ""
    Private mMenuOption As String = ""
    Private mFormFileName As String = ""
    Private mScreen As String = ""
    Private mUserNotes As String
    Private mMailTo As String
    Private mGetStandardError As String
    Private mErrorToDisplay As String
    Private mSystemInfo As String
    Private mDirFileInfo As String
    ''' <summary>
    ''' Shared by all instances for the life of the process. It caps how many logs one run
    ''' writes.
    ''' </summary>
    Private Shared mTotalErrorCount As Integer
    ''' <summary>
    ''' While this is empty, each report looks up the address through DNS.
    ''' </summary>
    Private Shared mLastUsedLocalIp As String = ""
    Private Shared mLastWirelessSID As String = "N/A"
    ''' <summary>
    ''' Hooks set by the host. Nothing means the step is skipped.
    ''' </summary>
    Private Shared mSendNotificationToServerOfErrorLog As SendNotificationToServerOfErrorLogDel = Nothing
    Private Shared mFunctionToCallForListOfRunningMenuOpts As GetListOfProcsDel = Nothing
    Private Shared mFunctionToCallToGetConnectionStatsAsString As GetConnectionStatsDel = Nothing

    Public Delegate Sub SendNotificationToServerOfErrorLogDel()
    Public Delegate Function GetListOfProcsDel() As String
    Public Delegate Function GetConnectionStatsDel() As String

    Public Enum Proto As Integer
        AUTOMODE = 0
        SMTP = 1
        MAPI = 2
    End Enum

    ''' <summary>
    ''' Gets or sets the err string.
    ''' </summary>
    ''' <value>The err string.</value>
    Public Property ErrString() As String
        Get
            Return mErrString
        End Get
        Set(ByVal value As String)
            mErrString = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the err object.
    ''' </summary>
    ''' <value>The err object.</value>
    Public Property ErrObject() As Exception
        Get
            Return mErrObject
        End Get
        Set(ByVal value As Exception)
            mErrObject = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of the log file.
    ''' </summary>
    ''' <value>The name of the log file.</value>
    Public Property LogFileName() As String
        Get
            Return mLogFileName
        End Get
        Set(ByVal value As String)
            mLogFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the extended server error.
    ''' </summary>
    ''' <value>The extended server error.</value>
    Public Property ExtendedServerError() As String
        Get
            Return mExtendedServerError
        End Get
        Set(ByVal value As String)
            mExtendedServerError = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the err text.
    ''' </summary>
    ''' <value>The err text.</value>
    Public Property ErrText() As String
        Get
            Return mErrText
        End Get
        Set(ByVal value As String)
            mErrText = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the menu option.
    ''' </summary>
    ''' <value>The menu option.</value>
    Public Property MenuOption() As String
        Get
            Return mMenuOption
        End Get
        Set(ByVal value As String)
            mMenuOption = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of the form file.
    ''' </summary>
    ''' <value>The name of the form file.</value>
    Public Property FormFileName() As String
        Get
            Return mFormFileName
        End Get
        Set(ByVal value As String)
            mFormFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the screen.
    ''' </summary>
    ''' <value>The screen.</value>
    Public Property Screen() As String
        Get
            Return mScreen
        End Get
        Set(ByVal value As String)
            mScreen = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the last used local ip.
    ''' </summary>
    ''' <value>The last used local ip.</value>
    Public Shared Property LastUsedLocalIp() As String
        Get
            Return mLastUsedLocalIp
        End Get
        Set(ByVal value As String)
            mLastUsedLocalIp = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the last wireless SID.
    ''' </summary>
    ''' <value>The last wireless SID.</value>
    Public Shared Property LastWirelessSID() As String
        Get
            Return mLastWirelessSID
        End Get
        Set(ByVal value As String)
            mLastWirelessSID = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the routine that notifies the server of a new error log.
    ''' </summary>
    Public Shared Property SendNotificationToServerOfErrorLog() As SendNotificationToServerOfErrorLogDel
        Get
            Return mSendNotificationToServerOfErrorLog
        End Get
        Set(ByVal value As SendNotificationToServerOfErrorLogDel)
            mSendNotificationToServerOfErrorLog = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the routine that lists the running menu options.
    ''' </summary>
    Public Shared Property FunctionToCallForListOfRunningMenuOpts() As GetListOfProcsDel
        Get
            Return mFunctionToCallForListOfRunningMenuOpts
        End Get
        Set(ByVal value As GetListOfProcsDel)
            mFunctionToCallForListOfRunningMenuOpts = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the routine that returns the connection statistics.
    ''' </summary>
    Public Shared Property FunctionToCallToGetConnectionStatsAsString() As GetConnectionStatsDel
        Get
            Return mFunctionToCallToGetConnectionStatsAsString
        End Get
        Set(ByVal value As GetConnectionStatsDel)
            mFunctionToCallToGetConnectionStatsAsString = value
        End Set
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="GarreFenFrm"/> class.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            mErrText = ""
            mMenuOption = ""
            mFormFileName = ""
            mScreen = ""

            ' Gives every instance its own Name.
            Me.Name = Guid.NewGuid.ToString()
            ' Manual overrides the designer's CenterParent, so the Location set in Load is
            ' kept.
            StartPosition = FormStartPosition.Manual

        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred iniitalizing " & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the Load event of the GarreFen control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"></see> instance containing the event data.</param>
    Private Sub GarreFen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim isAnotherException As Boolean

        Try
            ' I want to center the error message dialog in the main parent window.
            ' That way it is easier to see the error ie. middle of screen is the least likely
            ' to be covered by other WINDOWs.
            Dim mdiMain As Form = cUtils.MdiMainForm
            If mdiMain IsNot Nothing Then
                If mdiMain.WindowState = FormWindowState.Minimized Then
                    mdiMain.WindowState = FormWindowState.Maximized
                End If
                ' Keeps the dialog above the main form. The Closing handler removes it again.
                mdiMain.AddOwnedForm(Me)
                ' Centers over the main form. The / operator gives a Double that is rounded
                ' back to an Integer. Example: main form Left 100, Width 1000 and dialog Width
                ' 560 give X = 100 + 220 = 320.
                Me.Location = New Point(mdiMain.Left + (mdiMain.Width - Me.Width) / 2,
                                        mdiMain.Top + (mdiMain.Height - Me.Height) / 2)
            End If

            txtErrMsg.BackColor = Color.White
            ' Cleared here because the loop below only appends to it with &=.
            mExtendedServerError = "" 'nned for reblow since extended error is now on app server lements
            txtErrMsg.Text = "An Error has occurred."

            ' A missing message still yields a dialog with text.
            If mErrString Is Nothing Then mErrString = "Unknown Error!"

            ' ErrString may hold two parts split by a null character. The text before it
            ' becomes mErrText and the text after it is parsed as server detail. With no
            ' separator, or an empty second part, there is no server detail. Parts after the
            ' second are ignored.
            Dim tmpSplit() As String = mErrString.Split(vbNullChar)

            If tmpSplit.Length > 1 Then
                If tmpSplit(1).Length > 0 Then
                    mErrText = tmpSplit(0)
                    Dim reverseIdx As Integer

                    Dim tmpSplit2() As String = tmpSplit(1).Split(vbLf)
                    ' Walks the server detail backwards and flips isAnotherException at each
                    ' line starting with "---", so lines between a pair of markers are
                    ' skipped. For lines A, ---x, B, ---y, C the result is C then A, each on
                    ' its own line, so kept lines come out in reverse order.
                    For reverseIdx = tmpSplit2.Length - 1 To 0 Step -1
                        If tmpSplit2(reverseIdx).StartsWith("---") Then
                            If isAnotherException Then
                                isAnotherException = False
                            Else
                                isAnotherException = True
                            End If
                        Else
                            If Not isAnotherException Then
                                If tmpSplit2(reverseIdx).Length > 0 Then
                                    ' Each kept line loses its last two characters; a
                                    ' shorter line becomes empty.
                                    mExtendedServerError &= tmpSplit2(reverseIdx).Substring(0, Math.Max(0, tmpSplit2(reverseIdx).Length - 2)) & vbCrLf
                                End If
                            End If
                        End If
                    Next
                Else
                    mErrText = tmpSplit(0)
                End If
            Else
                mErrText = tmpSplit(0)
            End If

            ' These run after the split because they read mErrText and mExtendedServerError.
            ' The results are cached for More/Less, Print and the log file, so all three show
            ' the state at load time.
            mGetStandardError = GetStandardErrorMsg()
            txtErrMsg.Text = mGetStandardError

            mErrorToDisplay = GetErrorMessage()
            mSystemInfo = GetMoreTextMessage()

            mDirFileInfo = GetFileInfoFromDirs()
        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error has occurred loading the error handler!" & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the cmdCloseAndSend control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"></see> instance containing the event data.</param>
    Private Sub cmdCloseAndSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCloseAndSend.Click
        Try

            ' The log is written on a pool thread so the dialog closes at once. Close sits in
            ' Finally, so the dialog closes even if queuing fails. Enter and Esc also land
            ' here, because the designer makes this button both AcceptButton and CancelButton.
            ThreadPool.QueueUserWorkItem(Sub() CreateErrorLogFileForServerToGetViaAgent())

        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred in cmdOk_Click", "Error!", MsgBoxStyle.Critical)
        Finally
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Create a log file that will be picked-up by a background
    ''' process on the server.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateUnShownErrorLogForServerPickup()
        Try

            ' Here the form is not shown, so Load never runs and ErrString is not split. The
            ' worker builds the report from ErrText and ErrObject only.
            ThreadPool.QueueUserWorkItem(Sub() CreateErrorLogFileForServerToGetViaAgent())

        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred in CreateUnSentError", "Error!", MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Creates the error log file for server to get via agent.
    ''' </summary>
    Private Sub CreateErrorLogFileForServerToGetViaAgent()

        Dim app As New DRADEREXApplicationDirectory

        Dim unsent_logs_subdir As String = app.Directory & "\UnSentLogs"
        Dim errorWasSent As Boolean = False

        Dim logToSend As String = "Failed to read log file!"
        Dim logReader As StreamReader
        Dim logFilestream As FileStream
        Dim logReadStream As FileStream
        Dim unsent_name As String = ""
        Dim oLogWriter As StreamWriter
        Dim mercuryHeader As String

        Try
            ' Counts across all instances for the life of the process. It counts before any
            ' other check, so skipped and failed logs count too. On the 101st call the
            ' application exits instead of writing.
            Dim errorCount As Integer = Interlocked.Increment(mTotalErrorCount)
            If errorCount > 100 Then
                Application.Exit()
                Return
            End If

            ' Without a main form no log is written and no notification is sent.
            If cUtils.MdiMainForm Is Nothing Then Return

            If Not Directory.Exists(unsent_logs_subdir) Then
                Directory.CreateDirectory(unsent_logs_subdir)
            End If

            Dim diUnsentLogs As New DirectoryInfo(unsent_logs_subdir)
            Dim aryFiles As FileInfo() = diUnsentLogs.GetFiles("*")

            ' At most 10 files may wait in UnSentLogs. While the folder holds 10 or more files
            ' of any kind, new logs are dropped.
            If aryFiles.Length >= 10 Then Return

            ' Filled here when Load did not run or a builder returned nothing.
            If mErrorToDisplay Is Nothing OrElse mErrorToDisplay.Length = 0 Then mErrorToDisplay = GetErrorMessage()
            If mSystemInfo Is Nothing OrElse mSystemInfo.Length = 0 Then mSystemInfo = GetMoreTextMessage()
            If mDirFileInfo Is Nothing OrElse mDirFileInfo.Length = 0 Then mDirFileInfo = GetFileInfoFromDirs()

            ' Named by timestamp down to milliseconds. Two logs in the same millisecond share
            ' a name, and FileMode.Create then replaces the earlier file, or fails while it is
            ' still open.
            unsent_name = unsent_logs_subdir & "\" & Format(cUtils.GetDateTime, "yyyyMMdd_HHmmssfff") & ".log"

            ' Due to a OREAD error, breaking out here and posting it to the server to aid in determining what is happening.
            Try
                ' If the file cannot be opened, the Return still runs Finally. errorWasSent is
                ' False there, so the server is not notified.
                logFilestream = New FileStream(unsent_name, FileMode.Create, FileAccess.Write, FileShare.None)
                oLogWriter = New StreamWriter(logFilestream)
            Catch fsEx As Exception

                'This should not happen but if it does there is not much i can do.
                Return

            End Try

            Try

                ' Since all the log file messages are put in a log file queue to reduce I/O, 
                ' we need to make sure the log file queue is empty by dequeing everything in the queue.
                ' Since we have another thread watching messages put into the queue and deques and writes to the log file, we must wait until all the items in the queue have been dequened.
                ' This would cause a deadlock if the logfile thread fail, so we use this loop to make sure we don't end up locking up the ENTIRE error handler process.

                GarreFenDlg.DeQueLogFileRecords()

                ' ReadWrite sharing lets this read the log while the logger still holds it
                ' open for writing. If the read fails, logToSend keeps its placeholder text
                ' and the file is still written.
                logReadStream = New FileStream(mLogFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                logReader = New StreamReader(logReadStream)
                logToSend = logReader.ReadToEnd()

            Catch ex As Exception

            End Try

            Dim appinfo As FileInfo = New FileInfo(Application.ExecutablePath)
            mercuryHeader = "Version: " & Application.ProductVersion & " (" & appinfo.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss") & ")"

            ' File layout: error details, version header, system info, folder listing, then
            ' "Log:" and the full client log.
            oLogWriter.WriteLine(mErrorToDisplay & mercuryHeader & vbNewLine & mSystemInfo & mDirFileInfo & vbNewLine & "Log:" & vbNewLine & logToSend)

            If logReader IsNot Nothing Then logReader.Close()

            ' Setting this so the server gets notified of the new log.
            errorWasSent = True

        Catch ex As Exception
        Finally

            Try
                If oLogWriter IsNot Nothing Then
                    oLogWriter.Close()
                End If

                If logReader IsNot Nothing Then
                    logReader.Close()
                End If

                ' The server is told only after the file was written, and only if the host set
                ' the hook. The call runs on this pool thread.
                If errorWasSent AndAlso mSendNotificationToServerOfErrorLog IsNot Nothing Then
                    mSendNotificationToServerOfErrorLog.Invoke()
                End If

            Catch ex As Exception
                XtraMessageBox.Show("An error occurred in CreateUnsentLog closing files." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Try

    End Sub


    ''' <summary>
    ''' Handles the Click event of the cmdPrint control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"></see> instance containing the event data.</param>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Try
            ' PRINT MESSAGE.
            PrintErrorMessage()

        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred in cmdPrint." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the cmdMoreLess control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"></see> instance containing the event data.</param>
    Private Sub cmdMoreLess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoreLess.Click
        Try
            'Toggle
            If cmdMoreLess.Text = "&More" Then
                ' The details view shows the error and the system info. The folder listing in
                ' mDirFileInfo only goes into the log file.
                txtErrMsg.Text = mErrorToDisplay
                txtErrMsg.Text &= mSystemInfo
                cmdMoreLess.Text = "&Less"
            Else
                'Using GetStandardMsg() instead of GetErrorMessage()
                'This is the same used to show the error message to the user
                'so hiis old message needs to be changed too from Less to More
                txtErrMsg.Text = mGetStandardError
                cmdMoreLess.Text = "&More"
            End If

        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred switching more to less or vice versa" & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Gets the standard error MSG.
    ''' </summary>
    ''' <returns>System.String.</returns>
    Private Function GetStandardErrorMsg() As String
        Dim errString As String

        Try
            ' Shape: server detail, blank line, error text, blank line, exception message.
            ' Each part is left out when absent.
            If mExtendedServerError.Length > 0 Then
                errString = mExtendedServerError & vbNewLine & vbNewLine & mErrText
            Else
                errString = mErrText
            End If

            If mErrObject Is Nothing Then Return errString
            Return errString & vbNewLine & vbNewLine & mErrObject.Message
        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred in GetStandardErrorMsg." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
        Finally
        End Try
        ' Reached only when the Try failed.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Gets the file info from dirs.
    ''' </summary>
    ''' <returns>System.String.</returns>
    Private Function GetFileInfoFromDirs() As String
        Dim sb As StringBuilder
        Dim NotAvailable As String = "Unknown"

        Try

            sb = New StringBuilder()

            Dim appDir As New DRADEREXApplicationDirectory

            'get app dir
            sb.Append(vbNewLine & vbNewLine & "ZalsaVio Folder:" & vbNewLine)
            Dim di As New DirectoryInfo(appDir.Directory)
            Dim aryFI As FileInfo() = di.GetFiles()

            For Each fi As FileInfo In aryFI
                ' Only .exe and .dll files without an underscore in their name are listed. The
                ' extension test ignores case.
                If fi.Name.IndexOf("_") = -1 And (fi.Extension.ToLower = ".exe" Or fi.Extension.ToLower = ".dll") Then
                    Dim oFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(fi.FullName)

                    ' FileVersion is Nothing for a file with no version resource; such files
                    ' are listed as "Unknown".
                    If oFileVersionInfo.FileVersion Is Nothing Then
                        ' Columns are 35 and 20 wide. PadRight never cuts, so longer names
                        ' push the later columns to the right.
                        sb.Append(fi.Name.PadRight(35) & NotAvailable.PadRight(20) & fi.LastWriteTime & vbNewLine)
                    Else
                        sb.Append(fi.Name.PadRight(35) & oFileVersionInfo.FileVersion.PadRight(20) & fi.LastWriteTime & vbNewLine)
                    End If
                End If
            Next

            sb.Append(vbNewLine & "ZalsaVio\Updates Folder:" & vbNewLine)

            'get updates dir, just for server info since the dir gets deleted once draderex client starts
            di = New DirectoryInfo(appDir.Directory & "\Updates")
            ' If the Updates folder is absent, its section is left empty.
            aryFI = If(di.Exists, di.GetFiles(), New FileInfo() {})

            For Each fi As FileInfo In aryFI
                Dim oFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(fi.FullName)

                If oFileVersionInfo.FileVersion Is Nothing Then
                    sb.Append(fi.Name.PadRight(35) & NotAvailable.PadRight(20) & fi.LastWriteTime & vbNewLine)
                Else
                    sb.Append(fi.Name.PadRight(35) & oFileVersionInfo.FileVersion.PadRight(20) & fi.LastWriteTime & vbNewLine)
                End If
            Next

            Dim fiFilesUpdated As New FileInfo(appDir.Directory & "\FilesUpdated.txt")

            If fiFilesUpdated.Exists Then
                sb.Append(vbNewLine & "FilesUpdated: " & vbNewLine)
                Dim filesUpdatedReader As StreamReader = fiFilesUpdated.OpenText
                Dim TheLine As String
                While filesUpdatedReader.Peek <> -1
                    TheLine = filesUpdatedReader.ReadLine
                    ' Lines ending in "EXISTS!" are left out.
                    If Not TheLine.EndsWith("EXISTS!") Then sb.Append(TheLine & vbNewLine)

                End While

                filesUpdatedReader.Close()
            End If

            Return sb.ToString()
        Catch ex As Exception
            Try
                ' With no main form the error is swallowed, no box is shown and Nothing is
                ' returned.
                If cUtils.MdiMainForm Is Nothing Then
                    Return Nothing
                End If
                mMB.MsgBox(Handle.ToInt32, "An error occurred in GetFileInfoFromDirs." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
            Catch ignore As Exception
            End Try
            ' Keeps the sections gathered before the failure.
            If sb IsNot Nothing Then
                Return sb.ToString()
            End If
        Finally
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Gets the error message.
    ''' </summary>
    ''' <returns>System.String.</returns>
    Private Function GetErrorMessage() As String

        Try
            Dim sb As New StringBuilder()

            ' Layout: server detail, error text, exception message, source, stack trace, then
            ' every inner exception.
            If mExtendedServerError.Length > 0 Then sb.Append(mExtendedServerError & vbNewLine & vbNewLine)

            sb.Append(mErrText & vbNewLine & vbNewLine)

            If mErrObject IsNot Nothing Then
                If mErrObject.Message IsNot Nothing Then
                    sb.Append(mErrObject.Message & vbNewLine)
                End If

                ' An exception that was created but never thrown has neither a stack trace nor
                ' a target site, so those parts are skipped.
                If mErrObject.Source IsNot Nothing AndAlso mErrObject.TargetSite IsNot Nothing Then
                    sb.Append("Source: " & vbNewLine & mErrObject.Source & ":" & mErrObject.TargetSite.Name & vbNewLine & vbNewLine)
                End If

                If mErrObject.StackTrace IsNot Nothing Then
                    sb.Append("Stack Trace: " & vbNewLine & mErrObject.StackTrace & vbNewLine & vbNewLine)
                End If

                Dim inEx As Exception = mErrObject.InnerException
                ' Follows the whole InnerException chain, innermost last.
                While inEx IsNot Nothing
                    sb.Append("Inner Exception: " & vbNewLine & inEx.Message & vbNewLine & vbNewLine)
                    If inEx.Source IsNot Nothing AndAlso inEx.TargetSite IsNot Nothing Then
                        sb.Append("Source: " & vbNewLine & inEx.Source & ":" & inEx.TargetSite.Name & vbNewLine & vbNewLine)
                    End If

                    If inEx.StackTrace IsNot Nothing Then
                        sb.Append("Stack Trace: " & vbNewLine & inEx.StackTrace & vbNewLine & vbNewLine)
                    End If

                    inEx = inEx.InnerException
                End While
            End If

            sb.Append(vbNewLine)
            Return sb.ToString()
        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred in GetErrorMessage." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
        Finally
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Gets the more text message.
    ''' </summary>
    ''' <returns>System.String.</returns>
    Private Function GetMoreTextMessage() As String
        Dim FoundIp As String
        Dim sb As StringBuilder
        Dim serverIPAddress As String = ""

        Try
            sb = New StringBuilder()

            ' Blank fields are filled from the current screen state and written back, so a
            ' later call keeps these values.
            If mMenuOption Is Nothing OrElse mMenuOption.Length = 0 Then
                If cUtils.CrntMenuOpt IsNot Nothing Then
                    mMenuOption = cUtils.CrntMenuOpt
                Else
                    mMenuOption = "Unknown/not loaded"
                End If
            End If

            If mFormFileName Is Nothing OrElse mFormFileName.Length = 0 Then
                If cUtils.CrntFormFileName IsNot Nothing Then
                    mFormFileName = cUtils.CrntFormFileName
                Else
                    mFormFileName = "Unknown/not loaded"
                End If
            End If

            If mScreen Is Nothing OrElse mScreen.Length = 0 Then
                If cUtils.CrntScreenName IsNot Nothing Then
                    mScreen = cUtils.CrntScreenName
                Else
                    mScreen = "Unknown/not loaded"
                End If
            End If

            If UserSettingsSavedInDatabaseOnServer.ConnInfo IsNot Nothing AndAlso
                UserSettingsSavedInDatabaseOnServer.ConnInfo.IPAddress IsNot Nothing Then serverIPAddress = UserSettingsSavedInDatabaseOnServer.ConnInfo.IPAddress.ToString()

            FoundIp = "Unknown"

            If mLastUsedLocalIp.Length = 0 Then
                For Each hostAddress As IPAddress In Dns.GetHostEntry(Dns.GetHostName()).AddressList

                    If hostAddress.AddressFamily = AddressFamily.InterNetwork Then
                        FoundIp = hostAddress.ToString()

                        If FoundIp <> "127.0.0.1" Then
                            Exit For
                        End If
                    End If

                Next
            Else
                FoundIp = mLastUsedLocalIp
            End If

            sb.Append(vbNewLine & "System Information..." & vbNewLine)

            ' Both ConnInfo and UserSettings must be present for the session details to be
            ' printed.
            If UserSettingsSavedInDatabaseOnServer.ConnInfo Is Nothing OrElse UserSettingsSavedInDatabaseOnServer.UserSettings Is Nothing Then
                sb.Append("Date/Time                  : " & cUtils.GetDateTime & vbNewLine &
                          "Server                     : Not logged in" & vbNewLine &
                          "Company                    : Not logged in" & vbNewLine &
                          "User                       : Not logged in" & vbNewLine &
                          "Workstation IPAddress      : " & FoundIp & vbNewLine &
                          "Last wireless SID used     : " & mLastWirelessSID & vbNewLine &
                          "DRADEREX Server IPAddress       : Not logged in" & vbNewLine &
                          "Menu Option                : " & mMenuOption & vbNewLine &
                          "Formfile                   : " & mFormFileName & vbNewLine &
                          "Screen                     : " & mScreen & vbNewLine &
                          "Session                    : Not logged in" & vbNewLine)
            Else
                sb.Append("Date/Time                  : " & cUtils.GetDateTime & vbNewLine &
                          "Server                     : " & UserSettingsSavedInDatabaseOnServer.ConnInfo.ServerName & vbNewLine &
                          "Company                    : " & UserSettingsSavedInDatabaseOnServer.ConnInfo.Company & vbNewLine &
                          "User                       : " & UserSettingsSavedInDatabaseOnServer.ConnInfo.UserID & vbNewLine &
                          "Workstation IPAddress      : " & FoundIp & vbNewLine &
                          "Last wireless SID used     : " & mLastWirelessSID & vbNewLine &
                          "DRADEREX Server IPAddress       : " & serverIPAddress & vbNewLine &
                          "Menu Option                : " & mMenuOption & vbNewLine &
                          "Formfile                   : " & mFormFileName & vbNewLine &
                          "Screen                     : " & mScreen & vbNewLine &
                          "Session                    : " & UserSettingsSavedInDatabaseOnServer.UserSettings.SessionName & vbNewLine)
            End If

            sb.Append(GetComputerInfo())

            ' Optional hooks set by the host. Their text is appended exactly as returned.
            If mFunctionToCallForListOfRunningMenuOpts IsNot Nothing Then sb.Append(mFunctionToCallForListOfRunningMenuOpts.Invoke())

            If mFunctionToCallToGetConnectionStatsAsString IsNot Nothing Then sb.Append(mFunctionToCallToGetConnectionStatsAsString.Invoke())

            sb.Append(GetLoadedMods())

            Return sb.ToString()

        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred getting more text for message." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
            ' sb is created first in the Try, so the partial report can always be appended to
            ' the error text.
            Return vbNewLine & "*** An error orccured in GetMoreTextMessage ***" & vbNewLine & ex.Message & vbNewLine & ex.StackTrace & vbNewLine & sb.ToString()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Gets the loaded mods.
    ''' </summary>
    ''' <returns>System.String.</returns>
    Private Function GetLoadedMods() As String
        Try
            Dim currentDomain As AppDomain = System.AppDomain.CurrentDomain
            Dim indx As Integer
            Dim sb As New StringBuilder()
            Dim alMods As New ArrayList

            sb.Append(vbNewLine)
            sb.Append("Loaded Modules... " & vbNewLine)

            For Each currentAssembly As System.Reflection.Assembly In currentDomain.GetAssemblies()
                Try

                    ' Dynamic assemblies and those loaded from memory have no file location, so
                    ' only name and version are listed for them.
                    If currentAssembly.IsDynamic OrElse String.IsNullOrEmpty(currentAssembly.Location) Then
                        alMods.Add(currentAssembly.GetName().Name.PadRight(35) & currentAssembly.GetName().Version.ToString() & vbNewLine)
                    Else
                        alMods.Add(currentAssembly.GetName().Name.PadRight(35) & currentAssembly.GetName().Version.ToString().PadRight(20) & File.GetLastWriteTime(currentAssembly.Location).ToString() & vbNewLine)
                    End If

                Catch nsEx As NotSupportedException

                End Try
            Next

            ' Each entry starts with the assembly name, so sorting orders the list by name.
            alMods.Sort()

            For indx = 0 To alMods.Count - 1
                sb.Append(alMods(indx))
            Next

            Return sb.ToString()

        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred getting loaded mods" & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
        Finally
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Gets the computer info.
    ''' </summary>
    ''' <returns>System.String.</returns>
    Private Function GetComputerInfo() As String
        Dim Win32 As Win32
        Dim WindowObject As WindowStuff
        Dim runningUnderWow64 As Boolean
        Dim dotNetInstalled As String
        Dim frameworkVersionChecker As FrameworkVersion

        Dim sb As StringBuilder
        Dim aryScreens() As System.Windows.Forms.Screen

        Dim oOutlookIsInstalled As Boolean

        Try
            sb = New StringBuilder
            Win32 = New Win32
            WindowObject = New WindowStuff

            ' True for a 32-bit process on 64-bit Windows. The WOW64 line is printed only in
            ' that case.
            If SixtyFourBit.IsWow64() Then
                runningUnderWow64 = True
            Else
                runningUnderWow64 = False
            End If

            dotNetInstalled = ""

            ' Each check returns an empty string when that version is absent. A failure here
            ' keeps the versions found so far and the report goes on. The 4.0 client value
            ' gets a leading "c" and the full value an "f".
            Try
                frameworkVersionChecker = New FrameworkVersion

                Dim framework As String

                framework = frameworkVersionChecker.Netfx20Installed()
                If framework.Length > 0 Then
                    If dotNetInstalled.Length > 0 Then dotNetInstalled &= ", "
                    dotNetInstalled &= framework
                End If

                framework = frameworkVersionChecker.Netfx30Installed()
                If framework.Length > 0 Then
                    If dotNetInstalled.Length > 0 Then dotNetInstalled &= ", "
                    dotNetInstalled &= framework
                End If

                framework = frameworkVersionChecker.Netfx35Installed()
                If framework.Length > 0 Then
                    If dotNetInstalled.Length > 0 Then dotNetInstalled &= ", "
                    dotNetInstalled &= framework
                End If

                framework = frameworkVersionChecker.Netfx40ClientInstalled()
                If framework.Length > 0 Then
                    If dotNetInstalled.Length > 0 Then dotNetInstalled &= ", "
                    dotNetInstalled &= "c" & framework
                End If

                framework = frameworkVersionChecker.Netfx40FullInstalled()
                If framework.Length > 0 Then
                    If dotNetInstalled.Length > 0 Then dotNetInstalled &= ", "
                    dotNetInstalled &= "f" & framework
                End If
            Catch ex As Exception
                'Ignore
            End Try

            sb.Append(vbNewLine)
            sb.Append("Computer Information... " & vbNewLine)
            sb.Append("User Name                  : " & Win32.GetUserName() & vbNewLine)
            sb.Append("Domain Name                : " & Win32.GetDomainName() & vbNewLine)
            sb.Append("Machine Name               : " & Win32.GetMachineName() & vbNewLine)
            sb.Append("System Directory           : " & Win32.GetSystemDirectory() & vbNewLine)
            ' IsNTAdmin returns nonzero for an administrator, which is printed as True or
            ' False.
            sb.Append("Admin of Workstation       : " & (Win32.IsNTAdmin(0, 0) > 0) & vbNewLine)
            sb.Append("Processor Type             : " & Win32.ProcessorType & vbNewLine)
            sb.Append("Number Of Processors       : " & Win32.NumberOfProcessors & vbNewLine)

            aryScreens = System.Windows.Forms.Screen.AllScreens

            Dim iCount As Integer = aryScreens.GetLength(0)
            sb.Append("Number Of Screens          : " & iCount & vbNewLine)

            For Each displayScreen As System.Windows.Forms.Screen In aryScreens
                sb.Append("Screen bounds              : " & displayScreen.Bounds.ToString() & vbNewLine)
            Next

            sb.Append("Operating System           : " & Win32.OperatingSystem & vbNewLine)

            If runningUnderWow64 Then sb.Append("WOW64                      : " & runningUnderWow64.ToString() & vbNewLine)

            sb.Append("Os Version                 : " & Win32.OSVersion & vbNewLine)
            sb.Append("Service Pack               : " & Win32.ServicePack & vbNewLine)
            sb.Append("DOT NET Frameworks         : " & dotNetInstalled & vbNewLine)
            ' The pattern groups thousands, e.g. 8589934592 shows as 8,589,934,592. A zero
            ' value shows as blank.
            sb.Append("Physical Memory Total      : " & Format(Win32.PhysicalMemoryTotal, "###,###,###,###,###") & vbNewLine)
            sb.Append("Physical Memory Available  : " & Format(Win32.PhysicalMemroryAvailable, "###,###,###,###,###") & vbNewLine)
            sb.Append("Page File Memory Total     : " & Format(Win32.PageFileTotal, "###,###,###,###,###") & vbNewLine)
            sb.Append("Page File Memory Available : " & Format((Win32.PageFileAvailable), "###,###,###,###,###") & vbNewLine)
            sb.Append("Virtual Memory Total       : " & Format(Win32.VirtualMemoryTotal, "###,###,###,###,###") & vbNewLine)
            sb.Append("Virtual Memory Available   : " & Format(Win32.VirtualMemoryAvailable, "###,###,###,###,###") & vbNewLine)
            sb.Append("Memory Load                : " & Win32.MemoryLoad & "%" & vbNewLine)
            sb.Append("GDI Objects                : " & Win32.GetGDIObjects() & vbNewLine)
            sb.Append("User Objects               : " & Win32.GetUserObjects() & vbNewLine)
            sb.Append("Word Installed             : " & WindowObject.IsWordInstalled & vbNewLine)
            sb.Append("Excel Installed            : " & WindowObject.IsExcelInstalled & vbNewLine)

            oOutlookIsInstalled = WindowObject.IsOutlookInstalled

            sb.Append("Outlook Installed          : " & oOutlookIsInstalled & vbNewLine)
            ' The version is only queried when Outlook is installed.
            If oOutlookIsInstalled Then sb.Append("Outlook version            : " & WindowObject.GetOutlookVersion & vbNewLine)

            Return sb.ToString()

        Catch ex As Exception
            Try
                ' With no main form the error is swallowed and Nothing is returned.
                If cUtils.MdiMainForm Is Nothing Then
                    Return Nothing
                End If

                mMB.MsgBox(Handle.ToInt32, "An error occurred getting computer info" & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
            Catch ignore As Exception
            End Try
        Finally

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Prints the error message.
    ''' </summary>
    Private Sub PrintErrorMessage()
        Try
            Dim aPrintingDocs As New PrintingDocs

            ' Prints the same text as the details view, without the folder listing.
            aPrintingDocs.StringToPrintWithDialog(mErrorToDisplay & mSystemInfo, 10)
        Catch ex As Exception
            mMB.MsgBox(Handle.ToInt32, "An error occurred printing error message" & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Closing event of the GarreFen control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"></see> instance containing the event data.</param>
    Private Sub GarreFen_Closing(sender As [Object], e As CancelEventArgs) Handles MyBase.Closing
        Try
            If cUtils.MdiMainForm IsNot Nothing Then
                ' Pairs with AddOwnedForm in Load.
                cUtils.MdiMainForm.RemoveOwnedForm(Me)
            End If
        Catch ex As Exception
            Try
                If cUtils.MdiMainForm Is Nothing Then
                    Return
                End If

                mMB.MsgBox(Handle.ToInt32, "An error occurred closing GarreFen form." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error!", MsgBoxStyle.Critical)
            Catch ignore As Exception
            End Try
        End Try
    End Sub

End Class

' An error-report dialog that turns an error string and an optional exception into readable text.
' It shows a short message with a More/Less toggle, and can print the report or write it as a log
' file for a background agent to collect. On Load, the incoming string is split into user text and
' extended server text. Four text blocks are then built once and cached in fields: the standard
' message, the full exception chain, system information, and version listings of the application
' folders. The toggle, print and log-writing paths all read those cached blocks, and the log
' writer rebuilds any that are still empty. Shared members hold the last local IP, the last
' wireless SID, and three optional callbacks that the host application sets.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Draderex.Utils

Public Class GarreFenFrm

#Region " Constructors "

  ''' <summary>
  ''' Clears the text fields that callers fill in later and gives the instance a unique Name. When
  ''' an MDI main form exists, it restores that form from minimized, centers this dialog over it and
  ''' registers the dialog as an owned form so it stays above its owner.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    InitializeComponent()

    Try
      mErrText = ""
      mMenuOption = ""
      mFormFileName = ""
      mScreen = ""
      ' A fresh GUID string gives each instance a distinct Name, even when several error dialogs
      ' are open under the same owner.
      Me.Name = Guid.NewGuid.ToString
      ' Manual placement lets the position set by CenterFormOnForm stand instead of being replaced
      ' by the default start-position logic.
      Me.StartPosition = FormStartPosition.Manual

      'Call the following to center us on the mdimain.
      If Not cUtils.MdiMainForm Is Nothing Then
        ' The owner is maximized before centering so the dialog is placed over a visible window
        ' rather than over a minimized one.
        If cUtils.MdiMainForm.WindowState = FormWindowState.Minimized Then
          cUtils.MdiMainForm.WindowState = FormWindowState.Maximized
        End If
        If Not cUtils.MdiMainForm Is Nothing AndAlso Not cUtils.MdiMainForm.Name Is Nothing Then
          oUtils.CenterFormOnForm(Me, cUtils.MdiMainForm)
          cUtils.MdiMainForm.AddOwnedForm(Me)
        End If
      End If
    Catch ex As Exception
      ' Failures here are shown in a message box instead of being thrown, so creating the form
      ' does not raise to the caller.
      mMB.MsgBox(Me.Handle.ToInt32, "An error occurred iniitalizing GarreFen." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    End Try
  End Sub

#End Region


  'Static variables
  Private Shared mLastUsedLocalIp As String = ""
  ''' <summary>
  ''' The "N/A" default is printed in the report until the host sets a SID. An empty LastUsedLocalIp
  ''' makes GetMoreTextMessage look the workstation address up through DNS instead.
  ''' </summary>
  Private Shared mLastWirelessSID As String = "N/A"

  ''' <summary>
  ''' Shared, so a value set once by the host applies to every error dialog created afterwards.
  ''' </summary>
  Public Shared Property LastUsedLocalIp() As String
    Get
      Return mLastUsedLocalIp
    End Get
    Set(ByVal Value As String)
      mLastUsedLocalIp = Value
    End Set
  End Property

  Public Shared Property LastWirelessSID() As String
    Get
      Return mLastWirelessSID
    End Get
    Set(ByVal Value As String)
      mLastWirelessSID = Value
    End Set
  End Property

#Region " Delegates "

  ''' <summary>
  ''' Invoked only after CreateErrorLogFileForServerToGetViaAgent has fully written a report; when
  ''' left as Nothing, no notification is sent.
  ''' </summary>
  Public Delegate Sub SendNotificationToServerOfErrorLogDel()
  Public Shared Property SendNotificationToServerOfErrorLog() As SendNotificationToServerOfErrorLogDel
    Get
      Return mSendNotificationToServerOfErrorLog
    End Get
    Set(ByVal Value As SendNotificationToServerOfErrorLogDel)
      mSendNotificationToServerOfErrorLog = Value
    End Set
  End Property
  Private Shared mSendNotificationToServerOfErrorLog As SendNotificationToServerOfErrorLogDel = Nothing

  ''' <summary>
  ''' When set, the string it returns is appended to the system-information block after the computer
  ''' information.
  ''' </summary>
  Public Delegate Function GetListOfProcsDel() As String
  Public Shared Property FunctionToCallForListOfRunningMenuOpts() As GetListOfProcsDel
    Get
      Return mFunctionToCallForListOfRunningMenuOpts
    End Get
    Set(ByVal Value As GetListOfProcsDel)
      mFunctionToCallForListOfRunningMenuOpts = Value
    End Set
  End Property
  Private Shared mFunctionToCallForListOfRunningMenuOpts As GetListOfProcsDel = Nothing

  ''' <summary>
  ''' When set, the string it returns is appended to the system-information block right after the
  ''' running-menu-options text.
  ''' </summary>
  Public Delegate Function GetConnectionStatsDel() As String
  Public Shared Property FunctionToCallToGetConnectionStatsAsString() As GetConnectionStatsDel
    Get
      Return mFunctionToCallToGetConnectionStatsAsString
    End Get
    Set(ByVal Value As GetConnectionStatsDel)
      mFunctionToCallToGetConnectionStatsAsString = Value
    End Set
  End Property
  Private Shared mFunctionToCallToGetConnectionStatsAsString As GetConnectionStatsDel = Nothing

#End Region

  Public Enum Proto
    AUTOMODE
    SMTP
    MAPI
  End Enum


#Region " Members "

  Private oUtils As New cUtils
  Private mMB As New Draderex.Utils.draderexMessageBox
  ''' <summary>
  ''' Raw error input: user text, optionally followed by a NUL character and extended server text
  ''' whose lines are separated by line feeds.
  ''' </summary>
  Private mErrString As String
  Private mErrObject As System.Exception
  Private mLogFileName As String = "not set yet"
  ''' <summary>
  ''' Rebuilt from the part after the NUL on every Load; when non-empty it is placed ahead of the
  ''' user text in both the standard and the detailed message.
  ''' </summary>
  Private mExtendedServerError As String = ""
  Private mErrText As String = ""
  Private mMenuOption As String = ""
  Private mFormFileName As String = ""
  Private mScreen As String = ""
  Private mUserNotes As String
  Private mMailTo As String
  ''' <summary>
  ''' This field and the three below cache the blocks built on Load, so toggling, printing and log
  ''' writing reuse them instead of recollecting system data.
  ''' </summary>
  Private mGetStandardError As String
  Private mErrorToDisplay As String
  Private mSystemInfo As String
  Private mDirFileInfo As String


#End Region

#Region " Properties "

  ''' <summary>
  ''' Must be set before the form loads, because Load is where the value is parsed into ErrText and
  ''' the extended server error.
  ''' </summary>
  Public Property ErrString() As String
    Get
      Return mErrString
    End Get
    Set(ByVal Value As String)
      mErrString = Value
    End Set
  End Property

  ''' <summary>
  ''' Optional; when set, its message is added to the standard message and its whole inner-exception
  ''' chain to the detailed report.
  ''' </summary>
  Public Property ErrObject() As System.Exception
    Get
      Return mErrObject
    End Get
    Set(ByVal Value As System.Exception)
      mErrObject = Value
    End Set
  End Property

  ''' <summary>
  ''' The whole file is appended under "Log:" in the written report. If it cannot be opened,
  ''' including with the "not set yet" default, the report carries a failure placeholder instead.
  ''' </summary>
  Public Property LogFileName() As String
    Get
      Return mLogFileName
    End Get
    Set(ByVal Value As String)
      mLogFileName = Value
    End Set
  End Property

  Public Property ExtendedServerError() As String
    Get
      Return mExtendedServerError
    End Get
    Set(ByVal Value As String)
      mExtendedServerError = Value
    End Set
  End Property

  ''' <summary>
  ''' Overwritten by Load from ErrString. For a report written through
  ''' CreateUnShownErrorLogForServerPickup, Load does not run, so this is the only user text used.
  ''' </summary>
  Public Property ErrText() As String
    Get
      Return mErrText
    End Get
    Set(ByVal Value As String)
      mErrText = Value
    End Set
  End Property

  ''' <summary>
  ''' When MenuOption, FormFileName or Screen is empty, GetMoreTextMessage fills it from the
  ''' matching cUtils current value, or else with "Unknown/not loaded". After that, the property
  ''' returns the filled value.
  ''' </summary>
  Public Property MenuOption() As String
    Get
      Return mMenuOption
    End Get
    Set(ByVal Value As String)
      mMenuOption = Value
    End Set
  End Property

  Public Property FormFileName() As String
    Get
      Return mFormFileName
    End Get
    Set(ByVal Value As String)
      mFormFileName = Value
    End Set
  End Property

  Public Property [Screen]() As String
    Get
      Return mScreen
    End Get
    Set(ByVal Value As String)
      mScreen = Value
    End Set
  End Property

#End Region

#Region " Event Handlers "

  ''' <summary>
  ''' Parses ErrString into the user text and the extended server error, then builds and caches all
  ''' four report blocks. The standard message is shown in the text box.
  ''' </summary>
  Private Sub GarreFen_Load( _
                    ByVal sender As System.Object _
                    , ByVal e As System.EventArgs _
                  ) Handles MyBase.Load

    Dim blnStar As Boolean
    Dim i As Integer
    Dim sErrs() As String
    Dim sErrLine() As String

    Try
      If Not cUtils.MdiMainForm Is Nothing AndAlso cUtils.MdiMainForm.WindowState = FormWindowState.Minimized Then
        cUtils.MdiMainForm.WindowState = FormWindowState.Maximized
      End If
      Beep()
      Me.txtErrMsg.BackColor = Color.White
      ' Cleared first because the loop below only appends to it.
      mExtendedServerError = ""
      Me.txtErrMsg.Text = "An Error has occured."
      ' A missing error string becomes "Unknown Error!", so the Split below always has text to
      ' work on.
      If mErrString Is Nothing Then
        mErrString = "Unknown Error!"
      End If
      ' Splits on the NUL character: element 0 is the user text, and element 1, if present and
      ' non-empty, is the server detail.
      sErrLine = mErrString.Split(Convert.ToChar(0))
      If sErrLine.Length > 1 Then
        If sErrLine(1).Length > 0 Then
          mErrText = sErrLine(0)
          ' The detail is split on line feeds only, so each line still ends with its carriage
          ' return when the detail uses CR-LF line endings.
          sErrs = sErrLine(1).Split(Convert.ToChar(&HA))
          ' Walks the lines from last to first. Each line starting with "---" flips blnStar, so
          ' lines between a pair of markers are skipped. For example, A, ---, B, ---, C gives C
          ' then A, each with a new line break.
          For i = sErrs.Length - 1 To 0 Step -1
            If sErrs(i).StartsWith("---") Then
              If blnStar = True Then
                blnStar = False
              Else
                blnStar = True
              End If
            Else
              If Not blnStar Then
                ' Drops the last two characters of each non-empty line; Math.Max stops a
                ' one-character line from giving a negative length.
                If sErrs(i).Length > 0 Then mExtendedServerError &= sErrs(i).Substring(0, Math.Max(0, sErrs(i).Length - 2)) & vbCrLf
              End If
            End If
          Next
        Else
          mErrText = sErrLine(0)
        End If
      Else
        mErrText = sErrLine(0)
      End If

      ' The standard message is shown at once. The detailed, system and folder blocks are built
      ' now, so the toggle and print need no further collecting, and GetMoreTextMessage also fills
      ' the empty context fields.
      mGetStandardError = Me.GetStandardErrorMsg()
      Me.txtErrMsg.Text = mGetStandardError
      mErrorToDisplay = Me.GetErrorMessage()
      mSystemInfo = Me.GetMoreTextMessage()
      mDirFileInfo = Me.GetFileInfoFromDirs()
    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32, "An error has occurred loading the error handler!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    End Try

  End Sub

  ''' <summary>
  ''' Queues the log writer on a thread-pool thread and closes the dialog. Exit Sub inside Try still
  ''' runs Finally, so the form closes whether or not queuing fails. The worker reads the cached
  ''' fields after the form has closed.
  ''' </summary>
  Private Sub cmdCloseAndSend_Click( _
                    ByVal sender As System.Object _
                    , ByVal e As System.EventArgs _
                  ) Handles cmdCloseAndSend.Click
    Try
      ThreadPool.QueueUserWorkItem(AddressOf CreateErrorLogFileForServerToGetViaAgent)
      Exit Sub

    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32(), "An error occurred in GarreFen.cmdOk_Click", "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    Finally
      Me.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Writes a report without showing the dialog. Because Load does not run, the cached blocks are
  ''' empty and are built on the worker thread, and ErrString is never parsed.
  ''' </summary>
  Public Sub CreateUnShownErrorLogForServerPickup()
    Try
      ThreadPool.QueueUserWorkItem(AddressOf CreateErrorLogFileForServerToGetViaAgent)
      Exit Sub
    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32(), "An error occurred in GarreFen.CreateUnSentError", "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    Finally
    End Try
  End Sub

  ''' <summary>
  ''' Writes one report file into the UnSentLogs folder and, only on a complete write, invokes the
  ''' notification callback. Every failure ends quietly apart from a box for errors raised while
  ''' closing files.
  ''' </summary>
  Private Sub CreateErrorLogFileForServerToGetViaAgent()
    Dim fs As IO.FileStream
    Dim fs2 As IO.FileStream
    Dim sr As IO.StreamReader
    Dim sw As IO.StreamWriter
    Dim logfile As String
    Dim outputfile As String
    Dim procinfo As String

    'Directory
    Dim sAppDir As New DRADEREXApplicationDirectory
    ' Reports are queued in an UnSentLogs subfolder of the application directory, which is created
    ' on first use.
    Dim sUnsentLogDir As String = sAppDir.Directory & "\UnSentLogs"
    Dim bWriteSuccess As Boolean = False
    ' This placeholder stays in the report whenever the log file cannot be read.
    logfile = "Failed to read log file!"


    Try

      ' With no MDI main form, nothing is written and no notification is sent.
      If cUtils.MdiMainForm Is Nothing Then
        Exit Sub
      End If
      If Directory.Exists(sUnsentLogDir) = False Then
        Directory.CreateDirectory(sUnsentLogDir)
      End If

      Dim diUnSent As New DirectoryInfo(sUnsentLogDir)
      ' Counts every file in the folder; once 10 or more are waiting, no new report is created
      ' until some are removed.
      If diUnSent.GetFiles("*").Length >= 10 Then
        'Only allow 10 logs to be created as this may point to a developer error
        'or a failure in one of the files.
        Exit Sub
      End If

      ' Each empty block is rebuilt here, which is what lets the unshown path produce a full
      ' report.
      If mErrorToDisplay Is Nothing OrElse mErrorToDisplay.Length = 0 Then
        mErrorToDisplay = GetErrorMessage()
      End If
      If mSystemInfo Is Nothing OrElse mSystemInfo.Length = 0 Then
        mSystemInfo = GetMoreTextMessage()
      End If
      If mDirFileInfo Is Nothing OrElse mDirFileInfo.Length = 0 Then
        mDirFileInfo = GetFileInfoFromDirs()
      End If

      ' The name comes from the current time down to milliseconds. Two reports in the same
      ' millisecond would get the same name, and FileMode.Create would overwrite the first.
      outputfile = sUnsentLogDir & "\" & Format(Now(), "yyyyMMdd_HHmmssfff") & ".log"

      Try
        ' If the output file cannot be opened exclusively, the method ends with nothing written
        ' and no notification.
        fs2 = New IO.FileStream(outputfile, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
        sw = New IO.StreamWriter(fs2)
      Catch ex As Exception
        Exit Sub
      End Try

      Try
        ' Called right before the log is opened. Any exception from it or from reading is
        ' swallowed and leaves the placeholder text in the report.
        GarreFen.GarreFenDlg.DeQueLogFileRecords()
        ' FileShare.ReadWrite lets the read succeed while another stream still has the log open
        ' for writing.
        fs = New IO.FileStream(mLogFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(fs)
        logfile = sr.ReadToEnd()
      Catch ex As Exception
      End Try

      Dim executingInfo As New IO.FileInfo(Application.ExecutablePath)
      ' Adds the product version and the executable's last write time, formatted as year-month-day
      ' and 24-hour time.
      procinfo = "Version: " & Application.ProductVersion & " (" & executingInfo.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss") & ")"

      ' Report layout: detailed error text, version line, system information, folder listings,
      ' then "Log:" and the log contents.
      sw.WriteLine(mErrorToDisplay & procinfo & vbCrLf & mSystemInfo & mDirFileInfo & vbCrLf & "Log:" & vbCrLf & logfile)
      If Not sr Is Nothing Then sr.Close()
      ' Set only after the write call returns, so the callback below fires only for a report whose
      ' body was written.
      bWriteSuccess = True

    Catch ex As Exception
      'Do nothing!
    Finally
      Try
        If Not sw Is Nothing Then sw.Close()
        If Not sr Is Nothing Then sr.Close()
        If bWriteSuccess AndAlso Not mSendNotificationToServerOfErrorLog Is Nothing Then
          mSendNotificationToServerOfErrorLog.Invoke()
        End If
      Catch ex As Exception
        ' Uses the standard MessageBox, which does not need this form's window handle.
        MessageBox.Show("An error occured in CreateUnsentLog closing files." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End Try
  End Sub

  Private Sub cmdPrint_Click( _
                    ByVal sender As System.Object _
                    , ByVal e As System.EventArgs _
                  ) Handles cmdPrint.Click
    Try
      Me.PrintErrorMessage()
    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32, "An error occurred in GarreFen.cmdPrint." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    End Try
  End Sub

  ''' <summary>
  ''' Toggles on the caption, including its "&amp;" accelerator marker. More shows the full
  ''' exception chain followed by the system information, and Less restores the standard message.
  ''' The folder listing appears only in written reports.
  ''' </summary>
  Private Sub cmdMoreLess_Click( _
                    ByVal sender As System.Object _
                    , ByVal e As System.EventArgs _
                  ) Handles cmdMoreLess.Click
    Try
      Try
        If Me.cmdMoreLess.Text = "&More" Then
          Me.txtErrMsg.Text = mErrorToDisplay
          Me.txtErrMsg.Text &= mSystemInfo
          Me.cmdMoreLess.Text = "&Less"
        Else
          Me.txtErrMsg.Text = mGetStandardError
          Me.cmdMoreLess.Text = "&More"
        End If
      Catch ex As Exception
        mMB.MsgBox(Me.Handle.ToInt32, "An error occurred switching more to less or vice versa" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
      End Try
    Finally
    End Try
  End Sub

#End Region

#Region " Private methods "
  ''' <summary>
  ''' Builds the short message: the extended server error and a blank line if present, then the user
  ''' text, then a blank line and the exception message when ErrObject is set. With only user text
  ''' "Y" and an exception "Z", the result is Y, a blank line, Z.
  ''' </summary>
  Private Function GetStandardErrorMsg() As String
    Dim stdError As String

    Try
      If mExtendedServerError.Length > 0 Then
        stdError = mExtendedServerError & vbCrLf & vbCrLf & mErrText
      Else
        stdError = mErrText
      End If

      If mErrObject Is Nothing Then
        Return stdError
      Else
        Return stdError & vbCrLf & vbCrLf & mErrObject.Message
      End If
    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32, "An error occurred in GetStandardErrorMsg." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    Finally

    End Try
    ' Reached only after an exception was caught above.
    Return String.Empty
  End Function

  ''' <summary>
  ''' Lists name, file version and last write time for files in the application folder and its
  ''' Updates subfolder. It then adds the contents of FilesUpdated.txt when that file exists.
  ''' </summary>
  Private Function GetFileInfoFromDirs() As String
    Dim sbDirFileInfo As Text.StringBuilder
    Dim appDir As DRADEREXApplicationDirectory
    Dim sVerStr As String = "Unknown"

    Try
      sbDirFileInfo = New Text.StringBuilder
      appDir = New DRADEREXApplicationDirectory
      sbDirFileInfo.Append(vbCrLf & vbCrLf & "ZalsaVio Folder:" & vbCrLf)
      Dim oDI As New DirectoryInfo(appDir.Directory)
      For Each oFI As FileInfo In oDI.GetFiles()
        ' In the main folder, only .exe and .dll files whose names contain no underscore are
        ' listed; the Updates folder lists every file.
        If (oFI.Name.IndexOf("_")) = -1 And (oFI.Extension.ToLower = ".exe" Or oFI.Extension.ToLower = ".dll") Then
          Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(oFI.FullName)
          If versionInfo.FileVersion Is Nothing Then
            ' The name is padded to 35 columns and the version to 20 so rows line up. Files
            ' without a version resource show "Unknown".
            sbDirFileInfo.Append(oFI.Name.PadRight(35) & sVerStr.PadRight(20) & oFI.LastWriteTime & vbCrLf)
          Else
            sbDirFileInfo.Append(oFI.Name.PadRight(35) & versionInfo.FileVersion.PadRight(20) & oFI.LastWriteTime & vbCrLf)
          End If
        End If
      Next

      sbDirFileInfo.Append(vbCrLf & "ZalsaVio\Updates Folder:" & vbCrLf)
      ' The Updates folder is gone once the client has started; a missing folder lists nothing.
      oDI = New DirectoryInfo(appDir.Directory & "\Updates")
      For Each oFI As FileInfo In If(oDI.Exists, oDI.GetFiles(), New FileInfo() {})
        Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(oFI.FullName)
        If versionInfo.FileVersion Is Nothing Then
          sbDirFileInfo.Append(oFI.Name.PadRight(35) & sVerStr.PadRight(20) & oFI.LastWriteTime & vbCrLf)
        Else
          sbDirFileInfo.Append(oFI.Name.PadRight(35) & versionInfo.FileVersion.PadRight(20) & oFI.LastWriteTime & vbCrLf)
        End If
      Next

      ' Lines ending in "EXISTS!" are skipped; every other line of the file is copied as is.
      Dim oFI2 As New IO.FileInfo(appDir.Directory & "\FilesUpdated.txt")
      If oFI2.Exists Then

        Dim sr As StreamReader
        Dim stringFromFile As String

        sbDirFileInfo.Append(vbCrLf & "FilesUpdated: " & vbCrLf)
        sr = oFI2.OpenText()
        ' Peek returns -1 at the end of the stream, which stops the loop.
        Do While sr.Peek() <> -1
          stringFromFile = sr.ReadLine()
          If Not stringFromFile.EndsWith("EXISTS!") Then sbDirFileInfo.Append(stringFromFile & vbCrLf)
        Loop
        sr.Close()

      End If
      Return sbDirFileInfo.ToString

    Catch ex As Exception
      Try
        ' Without an MDI main form, no message box is shown and Nothing is returned. The log
        ' writer treats Nothing as empty and rebuilds the block, and string concatenation treats
        ' it as empty text.
        If cUtils.MdiMainForm Is Nothing Then Return Nothing
        mMB.MsgBox(Me.Handle.ToInt32(), "An error occurred in GetFileInfoFromDirs." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
      Catch
      Finally
      End Try
      ' Returns whatever rows were gathered before the failure.
      If Not sbDirFileInfo Is Nothing Then
        Return sbDirFileInfo.ToString()
      End If
    Finally
    End Try
    Return String.Empty
  End Function

  ''' <summary>
  ''' Builds the detailed text: extended server error, user text, then the exception's message,
  ''' source and failing method, and stack trace. The same three parts follow for each inner
  ''' exception, outermost first.
  ''' </summary>
  Private Function GetErrorMessage() As String
    Try
      Dim sbError As Text.StringBuilder = New Text.StringBuilder
      Dim ex As Exception


      If mExtendedServerError.Length > 0 Then sbError.Append(mExtendedServerError & vbCrLf & vbCrLf)
      sbError.Append(mErrText & vbCrLf & vbCrLf)
      If Not mErrObject Is Nothing Then
        If Not mErrObject.Message Is Nothing Then
          sbError.Append(mErrObject.Message & vbCrLf)
        End If

        ' Source and method are printed only when both are present, as "Source:method".
        If Not mErrObject.Source Is Nothing AndAlso Not mErrObject.TargetSite Is Nothing Then
          sbError.Append("Source: " & vbCrLf & mErrObject.Source & ":" & mErrObject.TargetSite.Name & vbCrLf & vbCrLf)
        End If

        If Not mErrObject.StackTrace Is Nothing Then
          sbError.Append("Stack Trace: " & vbCrLf & mErrObject.StackTrace & vbCrLf & vbCrLf)
        End If

        ex = mErrObject.InnerException
        ' Follows InnerException links until the innermost exception has been appended.
        While Not ex Is Nothing
          sbError.Append("Inner Exception: " & vbCrLf & ex.Message & vbCrLf & vbCrLf)

          If Not ex.Source Is Nothing AndAlso Not ex.TargetSite Is Nothing Then
            sbError.Append("Source: " & vbCrLf & ex.Source & ":" & ex.TargetSite.Name & vbCrLf & vbCrLf)
          End If

          If Not ex.StackTrace Is Nothing Then
            sbError.Append("Stack Trace: " & vbCrLf & ex.StackTrace & vbCrLf & vbCrLf)
          End If

          ex = ex.InnerException

        End While
      End If
      sbError.Append(vbCrLf)
      Return sbError.ToString
    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32, "An error occurred in GetErrorMessage." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    Finally

    End Try
    Return String.Empty
  End Function

  ''' <summary>
  ''' Builds the system-information block. It includes login and context details, the workstation
  ''' IPv4 address, computer information, optional host callback text, and the loaded assemblies.
  ''' </summary>
  Private Function GetMoreTextMessage() As String
    Dim sbMoreText As Text.StringBuilder
    Dim location As String
    Dim IPAddr As String = ""
    Dim i As Int32

    Try
      sbMoreText = New Text.StringBuilder
      ' Fills each empty context field once, so later calls and the public properties see the
      ' resolved value.
      If mMenuOption Is Nothing OrElse mMenuOption.Length = 0 Then
        If Not cUtils.CrntMenuOpt Is Nothing Then
          mMenuOption = cUtils.CrntMenuOpt
        Else
          mMenuOption = "Unknown/not loaded"
        End If
      End If
      If mFormFileName Is Nothing OrElse mFormFileName.Length = 0 Then
        If Not cUtils.CrntFormFileName Is Nothing Then
          mFormFileName = cUtils.CrntFormFileName
        Else
          mFormFileName = "Unknown/not loaded"
        End If
      End If
      If mScreen Is Nothing OrElse mScreen.Length = 0 Then
        If Not cUtils.CrntScreenName Is Nothing Then
          mScreen = cUtils.CrntScreenName
        Else
          mScreen = "Unknown/not loaded"
        End If
      End If
      ' The server address is read only when connection info exists and exposes an address;
      ' otherwise it stays empty.
      If Not SystemSettings.ConnInfo Is Nothing AndAlso Not CType(SystemSettings.ConnInfo, Login).IPAddress Is Nothing Then IPAddr = CType(SystemSettings.ConnInfo, Login).IPAddress.ToString
      location = "Unknown"
      If mLastUsedLocalIp.Length = 0 Then
        Dim IPHostEntry As System.Net.IPAddress() = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).AddressList
        For i = 0 To IPHostEntry.Length - 1
          If IPHostEntry(i).AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
            location = IPHostEntry(i).ToString()
            If Not location = "127.0.0.1" Then
              Exit For
            End If
          End If
        Next
      Else
        location = mLastUsedLocalIp
      End If

      sbMoreText.Append(vbCrLf & "System Information..." & vbCrLf)
      ' Without both connection info and system settings, the login-dependent rows read "Not
      ' logged in".
      If SystemSettings.ConnInfo Is Nothing OrElse SystemSettings.SysSettings Is Nothing Then
        sbMoreText.Append("Date/Time                  : " & Now & vbCrLf &
                          "Server                     : Not logged in" & vbCrLf &
                          "Company                    : Not logged in" & vbCrLf &
                          "User                       : Not logged in" & vbCrLf &
                          "Workstation IPAddress      : " & location & vbCrLf &
                          "Last wireless SID used     : " & mLastWirelessSID & vbCrLf &
                          "DRADEREX Server IPAddress       : Not logged in" & vbCrLf &
                          "Menu Option                : " & mMenuOption & vbCrLf &
                          "Formfile                   : " & mFormFileName & vbCrLf &
                          "Screen                     : " & mScreen & vbCrLf &
                          "Session                    : Not logged in" & vbCrLf)
      Else
        sbMoreText.Append(
                          "Date/Time                  : " & Now & vbCrLf &
                          "Server                     : " & CType(SystemSettings.ConnInfo, Login).ServerName & vbCrLf &
                          "Company                    : " & CType(SystemSettings.ConnInfo, Login).Company & vbCrLf &
                          "User                       : " & CType(SystemSettings.ConnInfo, Login).UserID & vbCrLf &
                          "Workstation IPAddress      : " & location & vbCrLf &
                          "Last wireless SID used     : " & mLastWirelessSID & vbCrLf &
                          "DRADEREX Server IPAddress       : " & IPAddr & vbCrLf &
                          "Menu Option                : " & mMenuOption & vbCrLf &
                          "Formfile                   : " & mFormFileName & vbCrLf &
                          "Screen                     : " & mScreen & vbCrLf &
                          "Session                    : " & SystemSettings.SysSettings.SessionName & vbCrLf)
      End If

      'Get system info
      sbMoreText.Append(GetComputerInfo())


      ' Callback output is appended in a fixed order: running menu options, then connection
      ' statistics.
      If mFunctionToCallForListOfRunningMenuOpts IsNot Nothing Then
        sbMoreText.Append(mFunctionToCallForListOfRunningMenuOpts.Invoke)
      End If

      If mFunctionToCallToGetConnectionStatsAsString IsNot Nothing Then
        sbMoreText.Append(mFunctionToCallToGetConnectionStatsAsString.Invoke)
      End If

      sbMoreText.Append(GetLoadedMods())

      ' Assigning to the function name sets the return value.
      GetMoreTextMessage = sbMoreText.ToString

    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32, "An error occurred getting more text for message." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
      ' On failure, an error banner is placed before the partial text, so the report still carries
      ' whatever was collected.
      GetMoreTextMessage = vbCrLf & "*** An error orccured in GetMoreTextMessage ***" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & sbMoreText.ToString
    Finally
    End Try
  End Function

  ''' <summary>
  ''' Lists each assembly in the current application domain with name, version and file date. Rows
  ''' are sorted as strings, and since each row starts with the padded name, they come out ordered
  ''' by name.
  ''' </summary>
  Private Function GetLoadedMods() As String

    Try
      Dim thisDomain As AppDomain = AppDomain.CurrentDomain
      Dim currAssem As Assembly
      Dim sbTxt As New Text.StringBuilder
      Dim modArrayList As New ArrayList
      sbTxt.Append(vbCrLf)
      sbTxt.Append("Loaded Modules... " & vbCrLf)

      For Each currAssem In thisDomain.GetAssemblies
        Try
          ' Location throws NotSupportedException for assemblies that have no file and is empty
          ' for one loaded from memory (GetLastWriteTime then throws ArgumentException); those rows
          ' are listed without a date.
          modArrayList.Add(currAssem.GetName.Name.PadRight(35) & currAssem.GetName.Version.ToString.PadRight(20) & IO.File.GetLastWriteTime(currAssem.Location).ToString & vbCrLf)
        Catch ex As Exception When TypeOf ex Is NotSupportedException OrElse TypeOf ex Is ArgumentException
          modArrayList.Add(currAssem.GetName.Name.PadRight(35) & currAssem.GetName.Version.ToString & vbCrLf)
        End Try
      Next
      modArrayList.Sort()
      Dim i As Int32
      For i = 0 To modArrayList.Count - 1
        sbTxt.Append(modArrayList(i))
      Next
      Return sbTxt.ToString
    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32, "An error occurred getting loaded mods" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    Finally
    End Try
    Return String.Empty
  End Function

  ''' <summary>
  ''' Gathers user, machine, screen, operating system, .NET and memory details plus
  ''' installed-application checks into aligned "label : value" rows.
  ''' </summary>
  Private Function GetComputerInfo() As String

    Try
      Dim hasOutlook As Boolean
      Dim sbTxt As New Text.StringBuilder
      Dim w32 As New Win32
      Dim w As New WindowStuff

      Dim Wow64 As Boolean
      If SixtyFourBit.IsWow64() Then
        Wow64 = True
      Else
        Wow64 = False
      End If

      Dim netFrameWorks As String = ""
      Dim tstFxVer As String
      ' Each non-empty detection result is joined with ", ". The 4.0 client result is prefixed
      ' with "c" and the full result with "f", so detected 2.0 and 4.0 full would show as, say,
      ' "2.0, f4.0".
      Try
        Dim dnVersion As New FrameworkVersion()
        tstFxVer = dnVersion.Netfx20Installed()
        If tstFxVer.Length > 0 Then
          If netFrameWorks.Length > 0 Then
            netFrameWorks &= ", "
          End If
          netFrameWorks &= tstFxVer
        End If

        tstFxVer = dnVersion.Netfx30Installed()
        If tstFxVer.Length > 0 Then
          If netFrameWorks.Length > 0 Then
            netFrameWorks &= ", "
          End If
          netFrameWorks &= tstFxVer
        End If

        tstFxVer = dnVersion.Netfx35Installed()
        If tstFxVer.Length > 0 Then
          If netFrameWorks.Length > 0 Then
            netFrameWorks &= ", "
          End If
          netFrameWorks &= tstFxVer
        End If

        tstFxVer = dnVersion.Netfx40ClientInstalled()
        If tstFxVer.Length > 0 Then
          If netFrameWorks.Length > 0 Then
            netFrameWorks &= ", "
          End If
          netFrameWorks &= "c" & tstFxVer
        End If

        tstFxVer = dnVersion.Netfx40FullInstalled()
        If tstFxVer.Length > 0 Then
          If netFrameWorks.Length > 0 Then
            netFrameWorks &= ", "
          End If
          netFrameWorks &= "f" & tstFxVer
        End If

      Catch ex As Exception
      End Try

      sbTxt.Append(vbCrLf)
      sbTxt.Append("Computer Information... " & vbCrLf)
      sbTxt.Append("User Name                  : " & w32.GetUserName & vbCrLf)
      sbTxt.Append("Domain Name                : " & w32.GetDomainName & vbCrLf)
      sbTxt.Append("Machine Name               : " & w32.GetMachineName & vbCrLf)
      sbTxt.Append("System Directory           : " & w32.GetSystemDirectory & vbCrLf)
      ' The result of IsNTAdmin is shown as True when it returns a positive value.
      sbTxt.Append("Admin of Workstation       : " & (Win32.IsNTAdmin(0, 0) > 0) & vbCrLf)
      sbTxt.Append("Processor Type             : " & w32.ProcessorType & vbCrLf)
      sbTxt.Append("Number Of Processors       : " & w32.NumberOfProcessors & vbCrLf)
      Dim myScreen As System.Windows.Forms.Screen() = System.Windows.Forms.Screen.AllScreens
      ' Prints the screen count and then the bounds of each screen in the order AllScreens returns
      ' them.
      sbTxt.Append("Number Of Screens          : " & myScreen.GetLength(0) & vbCrLf)
      For Each scr As System.Windows.Forms.Screen In myScreen
        sbTxt.Append("Screen bounds              : " & scr.Bounds.ToString() & vbCrLf)
      Next
      sbTxt.Append("Operating System           : " & w32.OperatingSystem & vbCrLf)
      ' The WOW64 row is written only when it is true.
      If Wow64 = True Then
        sbTxt.Append("WOW64                      : " & Wow64.ToString & vbCrLf)
      End If
      sbTxt.Append("Os Version                 : " & w32.OSVersion & vbCrLf)
      sbTxt.Append("Service Pack               : " & w32.ServicePack & vbCrLf)
      sbTxt.Append("DOT NET Frameworks         : " & netFrameWorks & vbCrLf)
      sbTxt.Append("Physical Memory Total      : " & Format(w32.PhysicalMemoryTotal, "###,###,###,###,###") & vbCrLf)
      sbTxt.Append("Physical Memory Available  : " & Format(w32.PhysicalMemroryAvailable, "###,###,###,###,###") & vbCrLf)
      sbTxt.Append("Page File Memory Total     : " & Format(w32.PageFileTotal, "###,###,###,###,###") & vbCrLf)
      sbTxt.Append("Page File Memory Available : " & Format(w32.PageFileAvailable, "###,###,###,###,###") & vbCrLf)
      sbTxt.Append("Virtual Memory Total       : " & Format(w32.VirtualMemoryTotal, "###,###,###,###,###") & vbCrLf)
      sbTxt.Append("Virtual Memory Available   : " & Format(w32.VirtualMemoryAvailable, "###,###,###,###,###") & vbCrLf)
      sbTxt.Append("Memory Load                : " & w32.MemoryLoad & "%" & vbCrLf)
      sbTxt.Append("GDI Objects                : " & Win32.GetGDIObjects & vbCrLf)
      sbTxt.Append("User Objects               : " & Win32.GetUserObjects & vbCrLf)
      sbTxt.Append("Word Installed             : " & w.IsWordInstalled & vbCrLf)
      sbTxt.Append("Excel Installed            : " & w.IsExcelInstalled & vbCrLf)
      hasOutlook = w.IsOutlookInstalled
      sbTxt.Append("Outlook Installed          : " & hasOutlook & vbCrLf)
      ' The version row is added only when the installed check returns true.
      If hasOutlook = True Then sbTxt.Append("Outlook version            : " & w.GetOutlookVersion & vbCrLf)
      Return sbTxt.ToString

    Catch ex As Exception
      Try
        ' Without an MDI main form, Nothing is returned; string concatenation by the caller treats
        ' it as empty.
        If cUtils.MdiMainForm Is Nothing Then Return Nothing
        mMB.MsgBox(Me.Handle.ToInt32, "An error occurred getting computer info" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
      Catch
      Finally
      End Try
    Finally
    End Try
    Return String.Empty
  End Function

  Private Sub PrintErrorMessage()
    Dim oPrint As PrintingDocs

    Try
      oPrint = New PrintingDocs()
      ' Prints the same text that the More view shows: the detailed error followed by the system
      ' information.
      oPrint.StringToPrintWithDialog(mErrorToDisplay & mSystemInfo, PrintLength.OTHER)

    Catch ex As Exception
      mMB.MsgBox(Me.Handle.ToInt32, "An error occurred printing error message" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
    Finally
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Removes this dialog from the MDI main form's owned forms, reversing the registration made in
  ''' the constructor.
  ''' </summary>
  Private Sub GarreFen_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
    Try
      If Not oUtils Is Nothing Then cUtils.MdiMainForm.RemoveOwnedForm(Me)
    Catch ex As Exception
      Try
        If cUtils.MdiMainForm Is Nothing Then Return
        mMB.MsgBox(Me.Handle.ToInt32, "An error occurred closing GarreFen form." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", draderexMessageBox.mbFlags.TASKMODAL)
      Catch
      End Try
    End Try
  End Sub

End Class

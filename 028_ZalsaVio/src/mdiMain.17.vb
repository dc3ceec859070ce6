' Runs text typed into the main window's status-bar command box. The text is cleaned, split on
' spaces into a first word and at most six following arguments, and then dispatched on that first
' word. Built-in words run session, window, diagnostic and test actions. They share form state
' such as the current server process, the running menu-option collection, the inactivity limits
' and the session timer. Any other word goes to menu-option processing. After a successful
' dispatch the command box is cleared. Exceptions go to ShowError, and the Finally block resets
' the cursor whatever happens.
#Region "  Imports  "

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security.Cryptography
Imports SyyTunlc
Imports FenvoZa.Messaging
Imports PelteRel
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports DevExpress.XtraEditors
Imports Draderex.Utils
Imports TelvaRen
Imports IMainInterface
Imports DalreLix
Imports DalraNex
Imports System.Reflection

#End Region

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "  Mdi control events and functions"

#Region "  StatusBarMdiMain1_Command Event  "

    'Main Routine for handling command line input
    'There is an error in VS.2005 whereby one cannot split the partial class here for some reason
    'It gives you a an error saying the Command event is already defined in the other partial class
    Private Sub StatusBarMdiMain1_Command(ByVal CommandLine As String) Handles StatusBarMdiMain1.Command
        ' A single Try wraps the whole dispatch, so an exception in any branch skips the clearing
        ' of the command box at the end and is reported by the Catch block instead.
        Try

            ' FirstArg holds the command word; JoinedArgs holds the arguments after it, rebuilt as
            ' one string with each argument preceded by a space.
            Dim FirstArg As String
            Dim JoinedArgs As String
            Dim Args As Integer
            GarreFenDlg.LogMessage("In mdiMain:StatusBarMdiMain1_Command. User typed: " & CommandLine)
            Dim arrCommandLine() As String
            'After the menu option on the command line, you can put anything you want if you separate it by at least one space from the menu option.
            'Thus text will NOT be truncated after space.
            HideKeyboard()
            ' Chr(149) marks the start of text that is not part of the command. When the marker is
            ' absent or in the first position the line is left as is; otherwise the line is cut
            ' short ahead of the marker and trimmed.
            Dim PositionOfIllegalCLChar As Integer = CommandLine.IndexOf(Chr(149))

            If PositionOfIllegalCLChar > 0 Then
                CommandLine = CommandLine.Substring(0, PositionOfIllegalCLChar - 1).Trim()
            End If

            CommandLine = CommandLine.Trim()
            ' Removes spaces between a leading plus sign and the word after it, so that the split
            ' below keeps them as one token. For example "+   PSCUM 5" becomes "+PSCUM 5". A bare
            ' "+" is left alone because of the length test.
            If CommandLine.StartsWith("+") AndAlso CommandLine.Length > 2 Then
                CommandLine = "+" & CommandLine.Substring(1).TrimStart
            End If
            'Break the command line into it's main elements, luckily parameters are numbers so no spaces there!
            arrCommandLine = CommandLine.Trim.Split(" ")
            ' Split on a single space keeps empty entries, so "PS  5" with two spaces gives {"PS",
            ' "", "5"}, and the empty entry counts as an argument.
            FirstArg = arrCommandLine(0)
            ' JoinedArgs starts as Nothing, which concatenation treats as empty, so "PS 5 7" gives
            ' " 5 7" with a leading space. A command with no arguments leaves JoinedArgs as
            ' Nothing.
            If arrCommandLine.Length > 1 And arrCommandLine.Length <= 6 Then
                For Args = 1 To arrCommandLine.Length - 1
                    JoinedArgs = JoinedArgs & " " & arrCommandLine(Args)
                Next
            ElseIf arrCommandLine.Length > 6 Then
                ' With more than six arguments, only indexes 1 to 6 are joined. For example, eight
                ' arguments lose the seventh and eighth from JoinedArgs, though CommandLine and
                ' arrCommandLine still hold them.
                XtraMessageBox.Show(Me, "There is a limit of six arguments following the menu option on the command line. Any additional arguments will be truncated.", "Too many arguments!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                For Args = 1 To 6
                    JoinedArgs = JoinedArgs & " " & arrCommandLine(Args)
                Next
            End If
            ' Dispatch compares the whole first token against the fixed words below; anything
            ' unmatched falls to Case Else.
            Select Case FirstArg
                '***************** Exits the AMS system  *************************
                Case "BYE", "EXIT"
                    Me.Close()
                ' Disconnects only when a session is still connected and the user agrees to
                ' abandon any open windows that are not ready to close.
                Case "OFF"
                    If mUserDisconnected = False Then
                        If UserWantsToAbandonAnyNonCloseReadyOpenWindows() = True Then
                            KillSession()
                        End If
                    End If
                Case "HELLO", "CONNECT"
                    'Displays the connection dialog window from which the user may select a server.
                    mnuConnectionsManage_Click(Me, Nothing)
                Case "AS"
                    'Collapses all menu nodes in the Menu treeview.
                    tvMenu.CollapseAll()
                    ' Clears both current-node references before the highlight calls, so that no
                    ' node stays highlighted after the collapse; tree menus and flat menus each
                    ' use their own highlight routine.
                    mCrntMenuNode = Nothing
                    mCrntNode = Nothing
                    If mFlatMenu = False Then
                        HighlightMenuOptNode(tvMenu.Nodes, Nothing)
                        HighlightParentNode()
                    Else
                        HighlightFlatMenuNodes(Nothing)
                    End If

                Case "SYABORT"
                    '-----------------------------------------------------------------------------
                    'Handle aborting a function from a active screen's toolbar
                    '-----------------------------------------------------------------------------
                    If mCrntClientForServerProcess Is Nothing = False Then
                        ' SYABORT does something only when a server process is current; it shuts
                        ' down that process's module, identified by both its menu option and its
                        ' port number.
                        GarreFenDlg.LogMessage("mdiMain:StatusBarMdiMain1 - SYABORT")
                        ShutDownModule(mCrntClientForServerProcess.MenuOption, False, mCrntClientForServerProcess.PortNumber)
                    End If


                Case "SYSDOWN"

                    ' The SYSDOWN, MENUSYSSTOP and USERTIMEOUT branches each hand
                    ' ProcessServersErrorCommand a four-element array. The code sits in the first
                    ' two slots and the last two are empty, imitating the same command arriving
                    ' from a server.
                    ProcessServersErrorCommand(New String() {"SYSDOWN", "SYSDOWN", "", ""})

                Case "MENUSYSSTOP"

                    ProcessServersErrorCommand(New String() {"MENUSYSSTOP", "MENUSYSSTOP", "", ""})

                Case "USERTIMEOUT"

                    ProcessServersErrorCommand(New String() {"USERTIMEOUT", "USERTIMEOUT", "", ""})

                Case "SHOWERROR"

                    ' The count defaults to 1. "SHOWERROR 3" shows the test error three times, and
                    ' a count of zero or less shows nothing because the loop does not run.
                    Dim Cnt As Integer = 1
                    If arrCommandLine.Length > 1 AndAlso IsNumeric(arrCommandLine(1)) Then
                        Cnt = Val(arrCommandLine(1))
                    End If
                    For n As Integer = 1 To Cnt
                        GarreFenDlg.ShowError("This is not an error.  ShowError was entered on the Ams client command line to test the generated error message.", New OverflowException)
                    Next

                Case "SHOWSYSTEMINFO"

                    GarreFenDlg.ShowError("System Information...Click the 'MORE' button to see all info, click the 'SEND' button to send this information to AMS.")
                Case "SENDLOGS"
                    ' SENDLOGS only copies files here; the message shown afterwards depends on
                    ' whether a connection object exists.
                    Dim SinceDateShort As Integer
                    Dim LogFile As String
                    Dim ModDateAndTime As Date
                    Dim LogFilesCopied As Integer
                    Dim TimeDiff As TimeSpan
                    ' The day window defaults to 1. "SENDLOGS 3" copies any .log file whose last
                    ' write is at most three days before the current time. For example, a file
                    ' written 2.5 days ago gives TotalDays 2.5, which is within 3.
                    SinceDateShort = 1
                    If arrCommandLine.Length > 1 AndAlso IsNumeric(arrCommandLine(1)) Then
                        SinceDateShort = CInt(arrCommandLine(1))
                    End If
                    ' Dir with a pattern starts the enumeration of the startup folder and Dir()
                    ' with no arguments continues it, so nothing inside the loop may call Dir with
                    ' another pattern.
                    LogFile = Dir(Application.StartupPath & "\*" & ".log")    ' Retrieve the first entry.
                    Do While LogFile <> ""   ' Start the loop.
                        ModDateAndTime = cUtils.GetDateTime
                        TimeDiff = ModDateAndTime.Subtract(File.GetLastWriteTime(Application.StartupPath & "\" & LogFile))
                        If TimeDiff.TotalDays <= SinceDateShort Then      ' extract only those files that have been modified since the date 
                            ' The copy overwrites any file of the same name already in UnSentLogs,
                            ' so running the command twice does not fail.
                            File.Copy(Application.StartupPath & "\" & LogFile, Application.StartupPath & "\UnSentLogs\" & LogFile, True)
                            LogFilesCopied += 1
                        End If
                        LogFile = Dir()           ' Get next entry.
                    Loop
                    ' The count covers only files copied in this run, so a folder with only older
                    ' logs reports that none were found.
                    If LogFilesCopied > 0 Then
                        If oConn Is Nothing Then
                            XtraMessageBox.Show(Me, "Session log files will be sent to AMS once you have Signed in. Please Sign-in now to send the Session logs.", "Log files not yet sent", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            XtraMessageBox.Show(Me, "Session log files have been sent to AMS.", "Log files sent", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    Else
                        XtraMessageBox.Show(Me, "There were no Session log files found to send to AMS.", "Log files not found", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                Case "NONCRITICALERROR"
                    ' Writes a test error that is not shown to the user, then confirms with a
                    ' message box.
                    GarreFenDlg.ErrorToServerOnly("This is a test of a non-critical error which is not shown to the user but only sent to the server via the UnSentLogs folder.")
                    XtraMessageBox.Show(Me, "The Non-Critical error log has been created and will be sent to the server.", "Test", MessageBoxButtons.OK)

                Case "SESSIONTIMEOUT"
                    'Tests for the appropriate type of screen and timer to turn on.
                    'Specify number of seconds in the command line to reduce wait times:
                    If arrCommandLine.Length > 1 AndAlso IsNumeric(arrCommandLine(1)) Then
                        If IsNumeric(arrCommandLine(1)) Then
                            If Convert.ToInt32(arrCommandLine(1)) = 0 Then
                                mMaxSecondsInactiveTillLockSession = -1
                            Else
                                mMaxSecondsInactiveTillLockSession = Convert.ToInt32(arrCommandLine(1))
                            End If
                        Else
                            mMaxSecondsInactiveTillLockSession = -1
                        End If
                    End If
                    If arrCommandLine.Length > 2 AndAlso IsNumeric(arrCommandLine(2)) Then
                        If IsNumeric(arrCommandLine(2)) Then
                            If Convert.ToInt32(arrCommandLine(2)) = 0 Then
                                mMaxSecondsInactiveTillLogoff = -1
                            Else
                                mMaxSecondsInactiveTillLogoff = Convert.ToInt32(arrCommandLine(2))
                            End If
                        Else
                            mMaxSecondsInactiveTillLogoff = -1
                        End If
                    End If
                    If mMaxSecondsInactiveTillLockSession = -1 Then mMaxSecondsInactiveTillLockSession = DEF_SECONDS_INACTIVE_TILL_LOCK_SESSION
                    If mMaxSecondsInactiveTillLogoff = -1 Then mMaxSecondsInactiveTillLogoff = DEF_SECONDS_INACTIVE_TILL_LOGOFF

                    ' When a non-default lock time is larger than the logoff time, both limits go
                    ' back to their defaults and the timer is not started. For example,
                    ' "SESSIONTIMEOUT 60 30" is rejected, while "SESSIONTIMEOUT 30 60" starts the
                    ' timer. A lock time equal to the default passes this test whatever the logoff
                    ' time.
                    If mMaxSecondsInactiveTillLockSession <> DEF_SECONDS_INACTIVE_TILL_LOCK_SESSION AndAlso
                        mMaxSecondsInactiveTillLockSession > mMaxSecondsInactiveTillLogoff Then

                        mMaxSecondsInactiveTillLockSession = DEF_SECONDS_INACTIVE_TILL_LOCK_SESSION
                        mMaxSecondsInactiveTillLogoff = DEF_SECONDS_INACTIVE_TILL_LOGOFF
                        XtraMessageBox.Show("Seconds till lock must not be larger than seconds till off.",
                                            "Wrong values",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error)
                    Else
                        mSessionTimer.Start()
                    End If

                Case "KILLREFERENCES"
                    ' Disposes the shared active child form and the current server process and
                    ' clears both references. Later commands that check these references for
                    ' Nothing, such as SYABORT or LOCKSCREEN, then do nothing.
                    If TelvaRenMDIChildForm.CurrentActiveForm IsNot Nothing Then
                        TelvaRenMDIChildForm.CurrentActiveForm.Dispose()
                        TelvaRenMDIChildForm.CurrentActiveForm = Nothing
                    End If
                    If mCrntClientForServerProcess IsNot Nothing Then
                        mCrntClientForServerProcess.Dispose()
                        mCrntClientForServerProcess = Nothing
                    End If

                Case "MENUOPTREPORT" 'Displays information about the refresh/count of non-running menu options
                    Dim strReport As String = ""
                    ' Builds one line per entry, giving its menu option, token and start time; an
                    ' empty or missing collection gives a fixed message instead.
                    If mRequestedAndRunningMenuOpts IsNot Nothing AndAlso mRequestedAndRunningMenuOpts.Count > 0 Then
                        For Each opt As RequestedAndRunningMenuOptsInfo In
                            mRequestedAndRunningMenuOpts
                            'Do not add: opt.screen.name, 
                            strReport = strReport & opt.MenuOption & ", " & opt.Token & ", " & opt.TimeStarted & vbNewLine
                        Next
                    Else
                        strReport = "Nothing to report because the collection is empty."
                    End If
                    XtraMessageBox.Show(Me, strReport, "Menu Option Report", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "DEBUG"
                    ' This branch only shows the message; no timer is touched in it.
                    XtraMessageBox.Show(Me, "Debug mode for the Client is now on and will remain on for the session." & vbNewLine & "This will disable the Client's system timers to allow you to test without timng out.", "Debug On", MessageBoxButtons.OK)


                Case "FINDFORMS"
                    ShowMdiChildrenInfo()

                Case "FORMINFO" 'Displays a window with information about form
                    ' FORMINFO needs the active MDI child to be an amsFormBase, because
                    ' InitializeFormInfo takes that type.
                    If Me.ActiveMdiChild IsNot Nothing AndAlso TypeOf (Me.ActiveMdiChild) Is amsFormBase Then
                        Dim info As FormInfo = New FormInfo
                        info.InitializeFormInfo(DirectCast(Me.ActiveMdiChild, amsFormBase))
                        info.Show()
                    Else
                        XtraMessageBox.Show(Me, "There is no active form of type amsFormBase", "Command is for amsFormBase forms only", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Case "SHOWCL"
                    Dim pathToNotepadPP As String =
                        "C:\Program Files (x86)\Notepad++\notepad++.exe"

                    ' The client log opens only if the editor exists at that fixed path; otherwise
                    ' the command silently does nothing. Shell with Wait set to False returns at
                    ' once.
                    If System.IO.File.Exists(pathToNotepadPP) Then
                        Shell("""" & pathToNotepadPP & """ """ & GarreFenDlg.LogFileName & """", AppWinStyle.NormalFocus, False, -1)
                    End If

                Case "SHOWSF"
                    Dim SessFolder As String
                    ' A Nothing result means no session folder was found, and nothing is opened.
                    SessFolder = TryToFindSessionFolderOnServer()
                    If SessFolder IsNot Nothing Then
                        Shell("""Explorer.EXE"" """ & SessFolder & """", AppWinStyle.NormalFocus, False, -1)
                    End If
                Case "SHOWSL"
                    Dim SessFileName As String
                    Dim JobLogFileName As String = Nothing
                    SessFileName = TryToFindSessionFolderOnServer()

                    ' A job log is looked for only when both a session folder and a current server
                    ' process exist, and the process must have an entry in the running-options
                    ' collection, looked up by port and menu option.
                    If (SessFileName IsNot Nothing And mCrntClientForServerProcess IsNot Nothing) Then

                        Dim oParms As RequestedAndRunningMenuOptsInfo = mRequestedAndRunningMenuOpts.Item(mCrntClientForServerProcess.PortNumber, mCrntClientForServerProcess.MenuOption)
                        If oParms IsNot Nothing Then
                            Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(SessFileName)
                            Dim aryFi As IO.DirectoryInfo() = di.GetDirectories()
                            Dim DateTimeFromLogFileName As DateTime
                            Dim DirSegments() As String
                            Dim Diff As TimeSpan
                            For Each fi As IO.DirectoryInfo In aryFi
                                ' A subfolder qualifies only if splitting its name on underscores
                                ' gives exactly three parts and the third equals the process's
                                ' menu option in upper case.
                                DirSegments = fi.Name.Split("_")
                                'DirSegments(1) = Date(6)_Time(6)_MenuOptionCanContainUnderscores (dir: 13pcfvjh, file: 13pcfvjh.log)
                                If DirSegments.Length = 3 AndAlso DirSegments(2) = oParms.MenuOption.ToUpper Then
                                    ' The first segment, read as pairs AA BB CC, is rebuilt as
                                    ' "BB/CC/AA", and the second as hours, minutes and seconds.
                                    ' CDate parses the result with the current culture.
                                    DateTimeFromLogFileName = CDate(DirSegments(0).Substring(2, 2) & "/" &
                                                                    DirSegments(0).Substring(4, 2) & "/" &
                                                                    DirSegments(0).Substring(0, 2) & " " &
                                                                    DirSegments(1).Substring(0, 2) & ":" &
                                                                    DirSegments(1).Substring(2, 2) & ":" &
                                                                    DirSegments(1).Substring(4, 2))
                                    Diff = DateTimeFromLogFileName.Subtract(oParms.TimeStarted)
                                    ' The folder is accepted only when its time is within 15
                                    ' seconds of the option's recorded start time, on either side;
                                    ' the first match ends the search.
                                    If Math.Abs(Diff.TotalSeconds) < 15 Then
                                        JobLogFileName = fi.FullName & "\JobLog.TXT"
                                        Exit For  'If New subfolder naming is found stop here
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' When a job log was found it opens in the editor if the editor is installed;
                    ' otherwise the session folder opens in Explorer.
                    If JobLogFileName IsNot Nothing Then
                        Dim pathToNotepadPP As String =
                        "C:\Program Files (x86)\Notepad++\notepad++.exe"

                        If System.IO.File.Exists(pathToNotepadPP) Then
                            Shell("""" & pathToNotepadPP & """ """ & JobLogFileName & """", AppWinStyle.NormalFocus, False, -1)
                        End If
                    Else
                        Shell("""Explorer.EXE"" """ & SessFileName & """", AppWinStyle.NormalFocus, False, -1)
                    End If


                Case "MEMAX"
                    ' These six commands switch maximized mode and automatic full-screen mode,
                    ' each toggled or set on or off through its own routine.
                    ToggleMax()

                Case "MEMAXON"
                    MaxOn()

                Case "MEMAXOFF"
                    MaxOff()

                Case "AUTOFULLSCREEN"
                    ToggleAutoFullScreen()

                Case "AUTOFULLSCREENON"
                    AutoFullScreenOn()

                Case "AUTOFULLSCREENOFF"
                    AutoFullScreenOff()

                Case "LOCKSCREEN"
                    ' Locking and unlocking need a current server process that has a form
                    ' attached; without one the command does nothing.
                    If CrntClientForServerProcess IsNot Nothing AndAlso
                        CrntClientForServerProcess.DraderexFormPropertyExtention.Form IsNot Nothing Then
                        CrntClientForServerProcess.LockOrUnlockFormsControls(ClientForServerProcess.LockScreen.LockTheFields)
                    End If
                Case "UNLOCKSCREEN"
                    If CrntClientForServerProcess IsNot Nothing AndAlso
                        CrntClientForServerProcess.DraderexFormPropertyExtention.Form IsNot Nothing Then
                        CrntClientForServerProcess.LockOrUnlockFormsControls(ClientForServerProcess.LockScreen.UnlockTheFields)
                    End If

                Case "BROWSE"
                    If CrntClientForServerProcess IsNot Nothing Then
                        ' BROWSE sends a fixed set of browse arguments to the current process for
                        ' testing, and does nothing when no process is current.
                        Dim CommandArgsBrowse() As String = {"OPEN", "Y", "Text for Title"}
                        CrntClientForServerProcess.ProcessServersBrowseCommand(CommandArgsBrowse)
                    End If

                Case "SYSTEMEXCEPTION"
                    'debug and Exceptions - add na'ed exception type as required
                    Throw New SystemException("Testing SystemException")

                Case "HELP", "?"
                    ' The help text lists only the everyday commands; DEBUGHELP lists the test
                    ' commands.
                    Dim strMsg As String = "Command line commands:" _
                        + vbCrLf + vbCrLf _
                        + "You may enter any of the codes from the menu treew." + vbCrLf _
                        + "Examples: PS,  PSCUM,  PSCUM.CRM" + vbCrLf + vbCrLf _
                        + "The following are also available:" + vbCrLf + vbCrLf _
                        + "BYE or EXIT - Exits the AMS Client" + vbCrLf _
                        + "HELLO or CONNECT - Brings up the Connection Dialog screen" + vbCrLf _
                        + "OFF - Disconnect from a Session" + vbCrLf _
                        + "AS - Collapse all menu nodes in the Menu Tree" + vbCrLf _
                        + "SHOWSYSTEMINFO - Show system information, optionally send to AMS" + vbCrLf _
                        + "SENDLOGS - Send session log files to AMS. Optional parameter is the number of days back to get log files"
                    XtraMessageBox.Show(Me, strMsg, "Command Line Help", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "KILLCLIENTFORSERVERPROCESS"
                    ' Unlike SYABORT, this branch does not check for a current process. If the
                    ' property returns Nothing, the exception that follows is reported through the
                    ' Catch block.
                    ShutDownModule(CrntClientForServerProcess.MenuOption, False, CrntClientForServerProcess.PortNumber)
                Case "SHOWFOCUSED"
                    ' "OFF" in any case turns focus logging off; any other argument, or none,
                    ' turns it on.
                    If arrCommandLine.Length > 1 Then
                        If arrCommandLine(1).ToUpper = "OFF" Then
                            cUtils.mShowFocusedControls = False 'Output the name and dimensions of all focused controls to the session log file
                        Else
                            cUtils.mShowFocusedControls = True 'Output the name and dimensions of all focused controls to the session log file
                        End If
                    Else
                        cUtils.mShowFocusedControls = True 'Output the name and dimensions of all focused controls to the session log file
                    End If
                Case "AGENTTEST"
                    ' The agent tester opens only when bRunningUnderDebug is set; otherwise the
                    ' word is accepted and nothing happens.
                    If bRunningUnderDebug Then
                        Dim frmTestAgentDLL As New AgentTester(oAgentProxyServer)
                        frmTestAgentDLL.Show()
                    End If
                Case "DEBUGHELP"
                    Dim strMsgDebug As String
                    strMsgDebug = "SYABORT - abort the current Screen Proc." + vbCrLf
                    strMsgDebug = strMsgDebug + "SYSDOWN - Call HandleErrors with SysDown error code." + vbCrLf
                    strMsgDebug = strMsgDebug + "MENUSYSSTOP - Call HandleErrors with MenuSysStop error code." + vbCrLf
                    strMsgDebug = strMsgDebug + "USERTIMEOUT - Call HandleErrors with UserTimeOut error code." + vbCrLf
                    strMsgDebug = strMsgDebug + "SHOWERROR (n)- Call GarreFen handler 'n' times. " + vbCrLf
                    strMsgDebug = strMsgDebug + "TESTEMAIL - To test our email app." + vbCrLf
                    strMsgDebug = strMsgDebug + "SESSIONTIMEOUT (n)- For testing the Session Timeout logic (n seconds)." + vbCrLf
                    strMsgDebug = strMsgDebug + "PASSWORDTEST - For testing the Password functionality." + vbCrLf
                    strMsgDebug = strMsgDebug + "MENUOPTREPORT - Shows failed menu options report." + vbCrLf
                    strMsgDebug = strMsgDebug + "DEBUG - Stop timers so we can debug!" + vbCrLf
                    strMsgDebug = strMsgDebug + "PCDEBUGON/PCDEBUGOFF - Stop the servers timers so we can debug." + vbCrLf
                    strMsgDebug = strMsgDebug + "FINDFORMS - Show TelvaRenMDIChildForms info." + vbCrLf
                    strMsgDebug = strMsgDebug + "LOCKSCREEN/UNLOCKSCREEN - Locks/Unlocks the current screen." + vbCrLf
                    strMsgDebug = strMsgDebug + "BROWSE - for debugging Browse screen." + vbCrLf
                    strMsgDebug = strMsgDebug + "SYSTEMEXCPETION - Generate a system exception." + vbCrLf
                    strMsgDebug = strMsgDebug + "PEERDISCONNECT - Generate a PeerDisconnect." + vbCrLf
                    strMsgDebug = strMsgDebug + "KILLClientForServerProcess - Shuts down the current Screen Proc." + vbCrLf
                    strMsgDebug = strMsgDebug + "SHOWTESTFORM - Show the Test Form." + vbCrLf
                    strMsgDebug = strMsgDebug + "SHOWFOCUSED - Highlights the control with focus. Do before loading module."

                    XtraMessageBox.Show(Me, strMsgDebug, "Debug Help", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case Else

                    ' PCDEBUGOFF starts the session timer and then falls through to the same
                    ' length check and menu-option processing as any other word.
                    If FirstArg = "PCDEBUGOFF" Then
                        mSessionTimer.Start()
                    End If

                    'Here we must also process module parameters for menu options entered in the command box.
                    If FirstArg.Length > 16 Then
                        XtraMessageBox.Show(Me, "The command " & FirstArg & " is too long.  It must not be more than 16 characters in length.")
                    Else
                        ' Passes the cleaned full line, the first token and the joined arguments.
                        ' The full line still holds every argument, including any past the sixth.
                        ProcessPossibleMenuOptCommand(CommandLine, FirstArg, JoinedArgs)
                    End If
                    '*************************************************************************
            End Select
            ' The command box is cleared only when dispatch finishes without an exception.
            StatusBarMdiMain1.cboCommandBar.SelectedIndex = -1
            StatusBarMdiMain1.cboCommandBar.Text = Nothing
        Catch ex As Exception
            ShowError("Client Error in mdiMain:StatusBarMdiMain1:Command", ex)
        Finally
            ' Runs on every path, including exceptions, so a wait cursor set by a command never
            ' stays on.
            Cursor = Cursors.Default
            If traceApp = True Then GarreFenDlg.LogMessage("Leave mdiMain:StatusBarMdiMain1_Command")
        End Try
    End Sub

#End Region

#End Region

End Class

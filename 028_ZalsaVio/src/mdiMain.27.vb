' Part of the main MDI window class: it tracks the menu options that have been requested from the
' server and the processes that run them, times how long each takes to load, shuts them down,
' reports errors, and keeps the toolbar, menu tree and status-bar command line in step with the
' connection state. A menu option is started through IsMenuOptionLoaded_BringItForward or
' SendMenuOptRequestToServer. MenuOptionFinishedLoading then marks the matching entry in
' mRequestedAndRunningMenuOpts as running and feeds its load time into mConnectionInfo.
' ShutDownModule unhooks a process's events, tells the server it has exited, and removes it from
' mRequestedAndRunningMenuOpts and from mcolClientForServerProcesss (looked up by port) before
' disposing it. Most failures are routed through ShowError, which restores a minimized window
' first so the dialog can be seen.
Imports System.Text
Imports System.ComponentModel
Imports Ams.DataLayer
Imports Ams.BusinessLayer
Imports Draderex.Utils
Imports DalraNex
Imports SoltaVel
Imports TelvaRen
Imports PelteRel
Imports PelveLix
Imports DevExpress.XtraEditors


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "Declarations"


#End Region


#Region "Management of running menu options."


#Region "ShutDown menu option"

    ''' <summary>
    ''' Records that a process has loaded: the first entry in mRequestedAndRunningMenuOpts with the
    ''' same token becomes running, and its load time is the seconds from the timed event's start to
    ''' now. For example, a start at 10:00:00.0 and a finish at 10:00:02.0 gives 2 seconds, which is
    ''' rated Fair. The seconds are added to mTotalSecondsToLoadMenuOpts, and the average shown is
    ''' that total divided by mCrntClientForServerProcessCounter with three decimals, so 6 seconds
    ''' over 4 starts shows "1.500".
    ''' </summary>
    Private Sub MenuOptionFinishedLoading([ClientForServerProcess] As ClientForServerProcess)
        Try
            StatusBarMdiMain1.StatusText = ""
            ' A null process returns here, but the Finally block still clears the status text.
            If [ClientForServerProcess] Is Nothing Then Return
            With [ClientForServerProcess]
                .FinishedLoading = True
                Dim mToken As Integer = .Token
                ' Entries are matched on token alone, and Exit For stops after the first match, so
                ' at most one entry is updated per call.
                For Each ReqAndRunMptInfo As RequestedAndRunningMenuOptsInfo In mRequestedAndRunningMenuOpts
                    If ReqAndRunMptInfo.Token = mToken Then
                        'Finished loading event--Catch it.
                        ReqAndRunMptInfo.Running = True
                        ReqAndRunMptInfo.TimeBecameRunning = cUtils.GetDateTime
                        ReqAndRunMptInfo.TimedEvent.Seconds = ReqAndRunMptInfo.TimeBecameRunning.Subtract(ReqAndRunMptInfo.TimedEvent.StartTime).TotalSeconds
                        Dim NetworkQuality As ConnectionInformation.NetworkQuality
                        With ReqAndRunMptInfo.TimedEvent
                            ' The ranges are: under 1.5 seconds is Good, 1.5 up to under 3 is
                            ' Fair, and 3 or more is Slow.
                            If .Seconds < 1.5 Then
                                NetworkQuality = ConnectionInformation.NetworkQuality.Good
                            ElseIf .Seconds < 3 Then
                                NetworkQuality = ConnectionInformation.NetworkQuality.Fair
                            Else
                                NetworkQuality = ConnectionInformation.NetworkQuality.Slow
                            End If
                        End With
                        mConnectionInfo.AddEventToList(ReqAndRunMptInfo.TimedEvent, NetworkQuality)
                        mTotalSecondsToLoadMenuOpts += ReqAndRunMptInfo.TimedEvent.Seconds
                        mConnectionInfo.SetPropertySheetItem(ConnectionInformation.PropertysheetItem.MenuOptStarts, mCrntClientForServerProcessCounter.ToString)
                        mConnectionInfo.SetPropertySheetItem(ConnectionInformation.PropertysheetItem.AvgMenuOptStartTime, (mTotalSecondsToLoadMenuOpts / mCrntClientForServerProcessCounter).ToString("0.000"))
                        Exit For
                    End If
                Next
                ' This runs whether or not a matching entry was found, so the progress bar is
                ' checked and focus goes back to the active child in every case.
                HideProgressBarClientForServerProcessIfNotNeeded()
                If ActiveMdiChild IsNot Nothing Then ActiveMdiChild.Focus()
            End With
        Catch e As Threading.ThreadInterruptedException
            '----Do nothing. Just want focus to move to menu.
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:MenuOptionFinishedLoading", ex)
        Finally
            StatusBarMdiMain1.StatusText = ""
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing while the application is closing. It restores the window state saved in
    ''' mPriorNonMinimizedWindowState so the dialog is not hidden behind a minimized window, and
    ''' adds the menu option and screen name when the current process has a form property extension.
    ''' If reporting the error itself throws, a plain message box shows that exception's message and
    ''' stack trace instead.
    ''' </summary>
    Private Sub ShowError(msg As String, Optional exp As Exception = Nothing)
        Try ' 20657546
            If cUtils.AppIsClosing Then Exit Sub
            If WindowState = FormWindowState.Minimized Then WindowState = mPriorNonMinimizedWindowState
            If (CrntClientForServerProcess IsNot Nothing AndAlso CrntClientForServerProcess.DraderexFormPropertyExtention IsNot Nothing) Then
                GarreFenDlg.ShowError(msg, exp, CrntClientForServerProcess.MenuOption, CrntClientForServerProcess.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError(msg, exp)
            End If
        Catch ex As Exception
            XtraMessageBox.Show(Me, "Error occurred when attempting to report an error in mdiMain:ShowError!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace _
                               , "Error mdiMain:ShowError", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub


    ''' <summary>
    ''' Writes a line to the GarreFenDlg log; ShutDownModule uses it to record each shutdown and
    ''' each ExitRet that is sent. A logging failure is shown to the user through ShowError.
    ''' </summary>
    Private Sub ErrorLogger(Msg As String)
        Try
            GarreFenDlg.LogMessage(Msg)
        Catch ex As Exception
            ShowError("An error occurred while attempting to log an error!", ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Handler for a process's UpdateStatusBarInsertMode event; ShutDownModule removes it when that
    ''' process closes.
    ''' </summary>
    Private Sub UpdateStatusBarInsertMode(mInsertMode As Boolean)
        StatusBarMdiMain1.AmsInsertOn = mInsertMode
    End Sub

    ''' <summary>
    ''' Handler for a process's UpdateWriteLock event; the Refresh redraws the lock picture at once.
    ''' ShutDownModule also calls it with False after every shutdown.
    ''' </summary>
    Private Sub UpdateWriteLock(pLockOn As Boolean)
        Try
            StatusBarMdiMain1.AmsWriteLock = pLockOn
            StatusBarMdiMain1.pbWriteLock.Refresh()
        Catch ex As Exception
            ShowError("An exception occurred updating the write lock image", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Tears down the process registered on the given port. The Closing flag makes a second call
    ''' for the same process return at once, and the Finally block still resets the cursor. The
    ''' order is: unhook events, report any shutdown error, send ExitRet, stop type-ahead, clear the
    ''' references and collections, dispose, and finally refresh the toolbar and menu state.
    ''' </summary>
    Private Sub ShutDownModule(menuOpt As String, fromServer As Boolean, Port As Integer)
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:ShutDownModule")
            Me.Cursor = Cursors.WaitCursor
            ' When no process is found for the port, the whole With block is skipped, but the
            ' write lock and the Prior/Next buttons are still refreshed below.
            Dim closingProcess As ClientForServerProcess = mcolClientForServerProcesss.Item(Port)
            ErrorLogger("ShutDownModule " & menuOpt & ", Port " & CStr(Port))

            If Not closingProcess Is Nothing Then
                With closingProcess

                    If .Closing Then Return
                    .Closing = True

                    ' Events are unhooked first so that the closing process can no longer change
                    ' the write lock, insert mode, text viewer or tab close buttons while it is
                    ' being torn down.
                    RemoveHandler .UpdateWriteLock, AddressOf UpdateWriteLock
                    RemoveHandler .UpdateStatusBarInsertMode, AddressOf UpdateStatusBarInsertMode
                    RemoveHandler .OpenTextViewer, AddressOf OpenTextViewer
                    RemoveHandler .onFormCanCloseStateChanged, AddressOf SetTabsCloseButtonState
                    ' A shutdown error marks the error as shown and stores the token in
                    ' mLastClientForServerProcessErrorToken. The message then tells a
                    ' server-reported abort apart from any other error.
                    If Not .ShutDownError Is Nothing Then
                        .FatalErrorShown = True
                        mLastClientForServerProcessErrorToken = .Token
                        If .AbortedByServerProc Then
                            GarreFenDlg.ShowError("Menu option " & menuOpt & " has terminated because of a server-reported error." & vbCrLf & vbCrLf & .ShutDownError)
                        Else
                            GarreFenDlg.ShowError("Menu option " & menuOpt & " has terminated because of an error." & vbCrLf & vbCrLf & .ShutDownError)
                        End If

                    End If

                    ' ExitRet is sent only when the server did not abort the process, a tunnel
                    ' manager exists and is not Closed, the user is signed in, and the process
                    ' channel is connected. In every other case the server is not told.
                    If Not .AbortedByServerProc AndAlso Not TunnelMgr Is Nothing AndAlso TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Closed Then
                        If mUserSignedIn Then
                            If .ChannelConnected Then
                                Dim ByteConvOut As New Draderex.Utils.ByteConvOut()
                                ByteConvOut.TraceEnabled = traceApp
                                ErrorLogger("ExitRet - Menu ShutDownModule " & menuOpt & ", Port " & CStr(Port))
                                ' The exit message is built by ByteConvOut.ProcessBytes and sent
                                ' on the closing process's own channel.
                                Dim bytes() As Byte = ByteConvOut.ProcessBytes("ExitRet", "N")
                                .SendBytesToChannel(bytes)
                            End If
                        End If
                    End If
                    .TypeAhead.StopQueue(False, IntPtr.Zero, Nothing)
                    ' Only the command bar text is upper-cased, so it is cleared only when
                    ' menuOpt is already upper case and equal to its leading characters.
                    If StatusBarMdiMain1.cboCommandBar.Text.Length >= menuOpt.Length Then
                        ' For example, command bar text "ap100 x" with menuOpt "AP100" is cleared,
                        ' because "ap100" upper-cased equals "AP100". The length check first keeps
                        ' Substring from throwing when the text is shorter than menuOpt.
                        If StatusBarMdiMain1.cboCommandBar.Text.Substring(0, menuOpt.Length).ToUpper = menuOpt Then
                            StatusBarMdiMain1.cboCommandBar.Text = ""
                            StatusBarMdiMain1.cboCommandBar.SelectionStart = 0
                            StatusBarMdiMain1.cboCommandBar.SelectionLength = 0
                        End If
                    End If
                    ' Clears the current-process reference so nothing keeps acting on a process
                    ' that is about to be disposed.
                    If mCrntClientForServerProcess Is closingProcess Then
                        mCrntClientForServerProcess = Nothing
                    End If
                    ' A shutdown that comes from the server is flagged on the process's form, but
                    ' only when both the extension and the form exist.
                    If fromServer AndAlso Not closingProcess.DraderexFormPropertyExtention Is Nothing AndAlso Not closingProcess.DraderexFormPropertyExtention.Form Is Nothing Then
                        closingProcess.DraderexFormPropertyExtention.Form.ShutDownFromServer = True
                    End If
                    ' The entry is found by menu option and token. Removing it means
                    ' MakeListOfRequestedAndRunningMenuOpts no longer reports it.
                    Dim ReqAndRunMption As RequestedAndRunningMenuOptsInfo = mRequestedAndRunningMenuOpts.Item(.MenuOption, .Token)
                    If Not ReqAndRunMption Is Nothing Then
                        mRequestedAndRunningMenuOpts.Remove(ReqAndRunMption)

                        HideProgressBarClientForServerProcessIfNotNeeded()
                    End If
                    ' A process that never finished loading still gets FinishedLoading set, the
                    ' progress-bar check and the refocus. Its requested entry has already been
                    ' removed above, so normally no load time is recorded for it.
                    If Not .FinishedLoading Then MenuOptionFinishedLoading(closingProcess)

                    mcolClientForServerProcesss.Remove(closingProcess)


                    ' Once the last process is gone, focus goes to the command bar and the
                    ' field-level toolbar buttons are disabled.
                    If mcolClientForServerProcesss.Count = 0 Then
                        StatusBarMdiMain1.cboCommandBar.Focus()
                        mCrntClientForServerProcess = Nothing
                        DirectCast(tsMain.Items(tsMain.GetButtonIndex("Refresh")), ToolStripButton).Enabled = False
                        DirectCast(tsMain.Items(tsMain.GetButtonIndex("ClearField")), ToolStripButton).Enabled = False
                        DirectCast(tsMain.Items(tsMain.GetButtonIndex("ClearAllFields")), ToolStripButton).Enabled = False
                    End If
                    ' Disposed only after it has been removed from both collections and the
                    ' current reference.
                    .Dispose()
                    closingProcess = Nothing
                End With
            End If
            UpdateWriteLock(False)
            ' Prior and Next screen buttons are usable only when more than one form is open.
            tsMain.Items(tsMain.GetButtonIndex("PriorScreen")).Enabled = (GetFormCount() > 1)
            tsMain.Items(tsMain.GetButtonIndex("NextScreen")).Enabled = (GetFormCount() > 1)

            ' With no forms left, the menu highlight is cleared (tree or flat menu) and
            ' mCrntMenuNode is selected again and drawn white on DeepSkyBlue.
            If GetFormCount() = 0 Then
                If Not mFlatMenu Then
                    HighlightMenuOptNode(tvMenu.Nodes, Nothing)
                Else
                    HighlightFlatMenuNodes(Nothing)
                End If
                If mCrntMenuNode IsNot Nothing Then
                    If mCrntMenuNode IsNot Nothing Then tvMenu.SelectedNode = mCrntMenuNode
                    mCrntMenuNode.ForeColor = Color.White
                    mCrntMenuNode.BackColor = Color.DeepSkyBlue
                End If
                StatusBarMdiMain1.cboCommandBar.Text = ""
            End If
        Catch ex As Exception

            ShowError("Error Shutting down module '" & menuOpt & "' .", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:ShutDownModule")
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Builds diagnostic text that starts with a blank line. The menu option is padded so the Token
    ''' column lines up at ten characters, with at least one space: "AP10" gets 6 spaces and a
    ''' 12-character option gets 1. An exception is appended to the text rather than raised, so the
    ''' caller always gets a string.
    ''' </summary>
    Private Function MakeListOfRequestedAndRunningMenuOpts() As String
        Dim sb As New StringBuilder
        sb.AppendLine("")
        Dim StrLen As Integer
        Try
            If Not mRequestedAndRunningMenuOpts Is Nothing AndAlso mRequestedAndRunningMenuOpts.Count > 0 Then
                sb.AppendLine("The following menu options are running or have been requested:")
                For Each RequestedAndRunningMenuOptsInfo As RequestedAndRunningMenuOptsInfo In mRequestedAndRunningMenuOpts
                    StrLen = 10 - RequestedAndRunningMenuOptsInfo.MenuOption.Length
                    If StrLen < 1 Then StrLen = 1
                    sb.AppendLine("    " & RequestedAndRunningMenuOptsInfo.MenuOption & "," & Space(StrLen) & "Token=" & RequestedAndRunningMenuOptsInfo.Token & ", requested=" & RequestedAndRunningMenuOptsInfo.TimeStarted & ", running=" & RequestedAndRunningMenuOptsInfo.Running)
                Next
            Else
                sb.AppendLine("No running menu options.")
            End If
        Catch ex As Exception
            sb.AppendLine(ex.ToString)
        End Try
        Return sb.ToString

    End Function

#End Region

#End Region '-----End "Management of running menu options."


#Region "Open ams control ui helper form from the client menu"
    ''' <summary>
    ''' Closed handler for TelvaRen child forms. It unhooks itself, clears cUtils.CrntAmsForm if
    ''' that form is the one closing, and resets the caption to the upper-cased company name or the
    ''' not-connected text.
    ''' </summary>
    Private Sub CloseTelvaRenChildForm(sender As Object, e As EventArgs)

        Try
            Dim Amsflatform As TelvaRen.TelvaRenMDIChildForm
            Amsflatform = CType(sender, TelvaRen.TelvaRenMDIChildForm)
            RemoveHandler Amsflatform.Closed, AddressOf CloseTelvaRenChildForm
            If Amsflatform Is cUtils.CrntAmsForm Then
                cUtils.CrntAmsForm = Nothing
            End If
            If mUserSignedIn Then
                Me.Text = (DirectCast(oConn, Draderex.Utils.Login)).Company.ToUpper
            Else
                Me.Text = DRADEREX_NOT_CONNECTED
            End If
            Me.Refresh()

        Catch ex As Exception
            ShowError("An error occurred in mdiMain:CloseTelvaRenChildForm", ex)

        Finally


        End Try

    End Sub
#End Region


    'Tracking--20746210
#Region "Track buttons when clicked"
    ''' <summary>
    ''' Start the menu option of a menu node
    ''' </summary>
    ''' <param name="ts">TreeNodetag</param>
    Private Sub ProcessStartMenuOption(ts As TreeNodeTag)

        Try
            ' Returns without any action when the node has no menu option or is disabled.
            If ts.MenuOption Is Nothing OrElse ts.MenuOption.Length = 0 OrElse ts.NodeDisabled Then Exit Sub
            If ts.NodeDisabled Then
                XtraMessageBox.Show(Me, "This Menu Option '" & ts.MenuOption & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' An option that is already loaded is brought forward; only otherwise is a request
            ' sent to the server, so the same option is not started twice.
            If Not IsMenuOptionLoaded_BringItForward(ts.MenuOption) Then SendMenuOptRequestToServer(ts.MenuOption)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ProcessStartMenuOption.", ex)
        Finally

        End Try

    End Sub


#End Region

#Region "Report Grid ChildWindow"
    ''' <summary>
    ''' Handle Child Form Closing event for report viewer
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MdiReportChildFormClosing(sender As Object, e As CancelEventArgs)

        Try
            Dim ResultFileName As String


            ' Entry and exit are logged only when traceApp is on; the Finally block logs the exit
            ' even after an error.
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:MdiReportChildFormClosing")
            ' Only report viewer forms are handled; any other sender passes through without
            ' action.
            If TypeOf sender Is ReportViewerForm Then
                Dim mReportViewerForm As ReportViewerForm = DirectCast(sender, ReportViewerForm)
                ResultFileName = mReportViewerForm.ReportFileName
            End If

        Catch ex As Exception
            ShowError("Client Error in mdiMain:MdiREportChildFormClosing", ex)

        Finally

            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:MdiReportChildFormClosing")
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Toggles the left pane each time it is called.
    ''' </summary>
    Friend Sub ShowHideMenu(sender As Object, e As EventArgs)
        LeftPaneTabControl.Visible = Not LeftPaneTabControl.Visible
    End Sub
#Region "The Command Line - cboCommandBar_SelectedIndexChanged event"
    ''' <summary>
    ''' Unlike FocusToCommandLine, this shows a hidden status bar (and checks its View menu item)
    ''' before focusing. Setting SelectedIndex to -1 leaves no drop-down item selected.
    ''' </summary>
    Private Sub ShowCommandLine()
        Try
            If Not StatusBarMdiMain1.Visible Then
                StatusBarMdiMain1.Visible = True
                tsmiViewStatusbar.Checked = True
            End If
            StatusBarMdiMain1.cboCommandBar.Focus()
            StatusBarMdiMain1.cboCommandBar.SelectedIndex = -1
        Catch ex As Exception
            ShowError("An error occurredin ShowCommandLine", ex)
        End Try


    End Sub
    ''' <summary>
    ''' Does nothing when the status bar is hidden, and errors are only logged, never shown, so it
    ''' can be called freely after a state change.
    ''' </summary>
    Public Sub FocusToCommandLine()
        Try
            If Not StatusBarMdiMain1.Visible Then Exit Sub
            StatusBarMdiMain1.cboCommandBar.Focus()
            StatusBarMdiMain1.cboCommandBar.SelectedIndex = -1
        Catch ex As Exception
            GarreFenDlg.LogMessage("An error occurred in FocusToCommandLine")
        End Try

    End Sub
    ''' <summary>
    ''' Keeps each menu option in the command-bar drop-down once, at the end of the list. Any entry
    ''' whose option matches case-insensitively is removed first, then a new entry is added. Its
    ''' description is the option alone, or the option and MenuOptDesc joined by Chr(149) with
    ''' spaces on each side.
    ''' </summary>
    Private Sub AddToCommandBarDropDown(MenuOpt As String, Optional MenuOptDesc As String = "")
        Dim mMenu As StatusBarMdiMain.MenuOpt
        ' Every item must be a StatusBarMdiMain.MenuOpt, or the DirectCast throws. An empty list
        ' skips the loop.
        For mIDX As Integer = 0 To StatusBarMdiMain1.cboCommandBar.Items.Count - 1
            mMenu = DirectCast(StatusBarMdiMain1.cboCommandBar.Items(mIDX), StatusBarMdiMain.MenuOpt)
            If mMenu.MenuOption.ToUpper = MenuOpt.ToUpper Then
                StatusBarMdiMain1.cboCommandBar.Items.RemoveAt(mIDX)
                ' Stepping back after RemoveAt makes the next pass check the item that shifted
                ' into this index.
                mIDX -= 1
            End If
            ' The For bound was fixed when the loop started, so this exit stops the loop at the
            ' real last index once removals have shortened the list.
            If mIDX = StatusBarMdiMain1.cboCommandBar.Items.Count - 1 Then Exit For
        Next
        mMenu = New StatusBarMdiMain.MenuOpt
        If MenuOptDesc.Length = 0 Then
            mMenu.MenuDescription = MenuOpt
        Else
            mMenu.MenuDescription = MenuOpt & " " & Chr(149) & " " & MenuOptDesc
        End If
        mMenu.MenuOption = MenuOpt
        StatusBarMdiMain1.cboCommandBar.Items.Add(mMenu)
    End Sub
#End Region




    ''' <summary>
    ''' Returns the zero-based index of the Nth underscore, or -1 when there are fewer. For "A_B_C"
    ''' with 2, the searches find index 1 and then 3, so the result is 3. With 0 the loop does not
    ''' run, strPos stays 0, and the result is -1. CommaCount counts the underscores found.
    ''' </summary>
    Private Function FindUnderScorePosition(strToSearch As String, NumUnderScoreToFind As Integer) As Integer
        Dim pPosn As Integer
        Dim CommaCount As Integer
        Dim strPos As Integer
        Dim Ndx As Integer
        Try
            For Ndx = 1 To NumUnderScoreToFind
                strPos = strToSearch.IndexOf("_", strPos)
                If strPos = -1 Then Exit For
                strPos += 1
                CommaCount += 1
            Next
            If CommaCount = NumUnderScoreToFind Then
                If strPos = 0 Then pPosn = -1
                If strPos > 0 Then pPosn = strPos - 1
            Else
                pPosn = -1
            End If

        Catch ex As Exception
            ShowError("Client Error in mdiMain:FindUnderScorePosition", ex)

        Finally

        End Try

        Return pPosn
    End Function

#Region "User Defined Toolbar"
    ''' <summary>
    ''' The button's Tag must be a TreeNodeTag. Its option is stored in mTreeNodeMenuOption and
    ''' logged, then brought forward or requested, and the user's last-active time is updated.
    ''' </summary>
    Private Sub tsUserDefined_ButtonClick(sender As Object, e As EventArgs)
        Try
            Dim Tsbutton As ToolStripButton = DirectCast(sender, ToolStripButton)
            mTreeNodeMenuOption = (DirectCast(Tsbutton.Tag, TreeNodeTag).MenuOption)
            GarreFenDlg.LogMessage("User Defined Toolbar button clicked: " & mTreeNodeMenuOption)
            If Not IsMenuOptionLoaded_BringItForward(mTreeNodeMenuOption) Then SendMenuOptRequestToServer(mTreeNodeMenuOption)
            cUtils.UpdateLastUserActiveDateAndTime()
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:tbUserDefined_Buttonclick", ex)

        End Try

    End Sub
#End Region
#Region "Set Menu-Toolbar State based on connection state"
    ''' <summary>
    ''' Sets menus, toolbar and status bar for the connected or disconnected state. The inner Try
    ''' turns a failed toolbar lookup into an exception with a clearer message, which the outer
    ''' Catch then shows.
    ''' </summary>
    Private Sub SetConnectedState(connected As Boolean)
        Try
            Dim Tsbutton As ToolStripButton
            Try
                tsMain.Items(tsMain.GetButtonIndex("Refresh")).Enabled = connected
                tsmiOptionsRefreshLookupTables.Enabled = connected
                ' The command bar and Reset Type-Ahead stay enabled in both states.
                StatusBarMdiMain1.cboCommandBar.Enabled = True
                tsmiOptionsResetTypeAhead.Enabled = True
                tsmiOptionsEnvironmentScheme.Enabled = connected
                tsMain.Items(tsMain.GetButtonIndex("LockSession")).Enabled = connected
                tsmiOptionsLockSession.Enabled = connected
                tsMain.Items(tsMain.GetButtonIndex("TreeView")).Enabled = connected
                tsMain.Items(tsMain.GetButtonIndex("UserDefinedToolbar")).Enabled = connected
                tsmiOptionsMaintainUserDefinedToolbar.Enabled = connected

                tsmiGetHelpWithDraderexSoftware.Enabled = connected
                tsmiHelpUsingZalsaVioHelp.Enabled = connected
                DraderexSoftwareDocumentationWebsiteToolStripMenuItem.Enabled = connected
                DRADEREXUserForumWebsiteToolStripMenuItem.Enabled = connected
                Tsbutton = DirectCast(tsMain.Items(GetButtonIndex("Connect")), ToolStripButton)
            Catch ex As Exception
                Throw New Exception("Cannot find toolbar button in main toolbar!" & ControlChars.CrLf & ex.Message)
            End Try
            ' Connected: the button offers Disconnect, the caption shows the company name, focus
            ' moves to the command line, and type-ahead is reset. Disconnected: the status bar
            ' details are cleared, Start is disabled, the left pane and tree button are turned
            ' off, and the user-defined toolbar is removed from its panel.
            If connected = True Then
                Tsbutton.Image = Draderex.Utils.My.Resources.Icons.disconnect
                Tsbutton.ToolTipText = "Disconnect"
                tsmiConnectionsDisconnect.Enabled = connected
                tsmiConnectionsReConnect.Enabled = Not connected
                If Not oConn Is Nothing Then
                    Me.Text = (DirectCast(oConn, Draderex.Utils.Login)).Company.ToUpper
                Else
                    Me.Text = DRADEREX_NOT_CONNECTED
                End If
                Me.Refresh()
                StatusBarMdiMain1.AmsWriteLock = False
                StatusBarMdiMain1.cmdStart.Enabled = True
                FocusToCommandLine()
                ResetTypeAhead()
            Else
                Tsbutton.Image = Draderex.Utils.My.Resources.Icons.connect
                Tsbutton.ToolTipText = "Connect"
                tsmiConnectionsDisconnect.Enabled = connected
                tsmiConnectionsReConnect.Enabled = Not connected
                Me.Text = DRADEREX_NOT_CONNECTED
                Me.Refresh()
                StatusBarMdiMain1.AmsWriteLock = False
                StatusBarMdiMain1.AmsCompany = ""
                StatusBarMdiMain1.AmsUser = ""
                StatusBarMdiMain1.pbl.Reset()
                StatusBarMdiMain1.cboCommandBar.Text = ""
                StatusBarMdiMain1.cmdStart.Enabled = False
                mShowCloseScreensMsg = True
                tsmiConnections.Enabled = True
                tsMain.Items(tsMain.GetButtonIndex("PriorScreen")).Enabled = False
                tsMain.Items(tsMain.GetButtonIndex("NextScreen")).Enabled = False
                tsMain.Items(tsMain.GetButtonIndex("TreeView")).Enabled = False
                LeftPaneTabControl.Visible = False
                tsMain.Items(tsMain.GetButtonIndex("TreeView")).Image = Draderex.Utils.My.Resources.Icons.menu_tree_opt3_open
                If ToolStripPanel1.Contains(tsUserDefined) Then ToolStripPanel1.Controls.Remove(tsUserDefined)
            End If
            ' Each item in tsUserDefined is treated as a ToolStripButton, so any other kind of
            ' item makes the cast fail and the error is shown.
            For Each Tsbutton In tsUserDefined.Items
                Tsbutton.Enabled = connected
            Next
            tsUserDefined.Enabled = connected

            ' Refresh, ClearField and ClearAllFields end disabled in both states, which overrides
            ' the Refresh setting made above; only Size follows the connection state.
            tsMain.Items(tsMain.GetButtonIndex("Refresh")).Enabled = False
            tsMain.Items(tsMain.GetButtonIndex("ClearField")).Enabled = False
            tsMain.Items(tsMain.GetButtonIndex("ClearAllFields")).Enabled = False
            tsMain.Items(tsMain.GetButtonIndex("Size")).Enabled = connected
        Catch ex As Exception
            ShowError("Client Error in mdiMain:SetConnectedState", ex)

        End Try
    End Sub
#End Region

End Class

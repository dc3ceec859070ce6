' Handles the client's exit and session teardown for the MDI main window. FinalAppExit is the full
' exit path: it sets the closing flags, closes dialogs and owned forms, and shows an embedded
' Exiting panel while cleanup runs. If the user is still connected it calls KillSession, then
' exits the message loop. KillSession locks the UI and calls DisconnectUserSession, which shuts
' down each module and then calls DisconnectUserSessionFinish to save grid and user settings,
' reset menu state and close channels. Shared flags such as mApplicationIsClosingDown,
' mUserDisconnected and mDisconnectUserSessionFinished stop re-entry and tell later steps which
' path they are on.
Imports FenvoZa.Messaging
Imports System.Threading
Imports TalmeLio
Imports Draderex.Utils.modGridSettingsManager
Imports Draderex.Utils
Imports ManagedWifi
Imports System.Management
Imports DalraNex

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "class members"

#End Region
#Region "Client Exit"

    ''' <summary>
    ''' Runs once per process. The ordering matters: flags first, then dialogs, then owned forms,
    ''' then the visible Exiting panel, then session and file cleanup, and Application.Exit last.
    ''' </summary>
    Private Sub FinalAppExit()
        Try
            LogMessage("In mdiMain:FinalAppExit")
            ' A second call, for example from a close event raised during this cleanup, returns
            ' here without doing any work.
            If mApplicationIsClosingDown Then
                Exit Sub
            End If
            ' Set before any disconnect work so that KillSession stops before showing the
            ' session-ended message or queuing the reconnect prompt.
            mApplicationIsClosingDown = 1
            cUtils.AppIsClosing = 1
            If Not mSessionTimer Is Nothing Then
                mSessionTimer.Stop()
            End If
            mTypeAhead.Uninstall()

            If Not mFrmSessionTimeOut Is Nothing Then
                mFrmSessionTimeOut.Close()
                mFrmSessionTimeOut = Nothing
            End If
            If Not mFrmPW Is Nothing Then
                mFrmPW.Close()
                mFrmPW = Nothing
            End If
            If Not mTunnelErrorMsg Is Nothing Then
                mTunnelErrorMsg.Close()
                mTunnelErrorMsg = Nothing
            End If
            Dim lForm As Form
            ' Need to iterate through MdiChildren into a separate loop in order to prevent the Collection from being
            ' modified by the event processing of FormClosing.
            Dim lMdiChildren() As Form = Me.OwnedForms
            Dim i As Integer
            For i = 0 To lMdiChildren.Length - 1
                lForm = lMdiChildren(i)
                ' The form is detached from this owner before it is closed and disposed, so it is
                ' dropped from OwnedForms straight away.
                Me.RemoveOwnedForm(lForm)
                lForm.Close()
                lForm.Dispose()
            Next i
            ' Exiting is hosted as a non-top-level child control, so it paints inside this
            ' window's client area and not as a separate window.
            mFrmExiting = New Exiting
            mFrmExiting.TopLevel = False
            Me.Controls.Add(mFrmExiting)

            'to center the window of this application in the middle of the screen.
            mFrmExiting.Location = New Point(((Me.ClientRectangle.Width - mFrmExiting.Width) / 2), (Me.ClientRectangle.Height - mFrmExiting.Height) / 2)
            mFrmExiting.Show()
            mFrmExiting.BringToFront()
            ' Forces a repaint so the Exiting panel is visible before the blocking cleanup calls
            ' that follow.
            Me.Refresh()
            CleanUpOldFiles()
            ' If the user is already disconnected, KillSession is skipped, since
            ' DisconnectUserSession would return at once anyway.
            If Not mUserDisconnected Then
                KillSession()
            End If
            StopAllTimers()
            RemoveOldSessionLogs()
            ' UpdatePreLoader runs only when IsProcessRunning reports no DRADEREX process.
            If Not oUtils.IsProcessRunning("DRADEREX") Then
                UpdatePreLoader()
            End If

            Me.Controls.Remove(mFrmExiting)
            mFrmExiting.Close()
            Me.Refresh()

            mTypeAhead.ShutDownQueuing()
            Dim lMDIChild As Form
            ' OwnedForms is read again because cleanup may have added owned forms after the first
            ' pass. These are disposed without calling Close.
            Dim lOwnedForms() As Form = Me.OwnedForms
            Dim ii As Integer
            For ii = 0 To lOwnedForms.Length - 1
                lMDIChild = lOwnedForms(ii)
                RemoveOwnedForm(lMDIChild)
                lMDIChild.Dispose()
            Next ii
            System.Windows.Forms.Application.Exit()
        Catch ex As Exception
            ' Any failure is reported, and the method skips the remaining steps, including
            ' Application.Exit.
            ShowError("Client Error in mdiMain:FinalAppExit", ex)
        Finally
            LogMessage("Leave mdiMain:FinalAppExit")
        End Try
    End Sub

    ''' <summary>
    ''' Locks the UI, disconnects the session, and starts mShutDownClientTimer. Unless the app is
    ''' exiting, it then tells the user why the session ended and queues the reconnect prompt.
    ''' </summary>
    Private Sub KillSession()
        Try
            LogMessage("In mdiMain:KillSession")
            Me.Cursor = Cursors.WaitCursor

            If Not mFrmSessionTimeOut Is Nothing Then
                mFrmSessionTimeOut.Hide()
                mFrmSessionTimeOut.Close()
                mFrmSessionTimeOut.Dispose()
                mFrmSessionTimeOut = Nothing
            End If

            ' IsDisposed is checked as well, so a password form that has already been disposed is
            ' not closed a second time.
            If Not mFrmPW Is Nothing AndAlso Not mFrmPW.IsDisposed Then
                mFrmPW.Hide()
                mFrmPW.Close()
                mFrmPW.Dispose()
                mFrmPW = Nothing
            End If
            ' Only ToolStripButton items are disabled here. The Finally block of
            ' DisconnectUserSessionFinish enables them again.
            For Each ltoolstrip As ToolStripItem In Me.tsMain.Items
                If TypeOf (ltoolstrip) Is ToolStripButton Then
                    ltoolstrip.Enabled = 0
                End If
            Next
            Me.tsmiConnections.Enabled = False
            Me.tvMenu.Nodes.Clear()
            Me.LeftPaneTabControl.Enabled = 0
            If ReEnableControlsWhenConnectionComesBack Then
                ReEnableMdiControlsLockedWhenTunnelWentDown()
            End If
            mTerminatingCurrentSession = 1 'Reset in frmSignin
            Me.StatusBarMdiMain1.StatusText = "Disconnecting..."
            If Not mSessionTimer Is Nothing Then
                mSessionTimer.Stop()
            End If
            ' Restarts the countdown at COUNT_DOWN_SECS so that a later session does not inherit
            ' time left over from this one.
            mCountDownSeconds = COUNT_DOWN_SECS
            TestTunnelToSeeIfCanSendPing(True)

            ' The Integer literals convert to Boolean: 1 becomes True, so sign-off is sent, and 0
            ' becomes False, so the close-screens message is off.
            DisconnectUserSession(1, 0)

            ' mFrmSessionTimeOut was set to Nothing above, so a value here means it was assigned
            ' again during the disconnect.
            If Not mFrmSessionTimeOut Is Nothing Then
                If Not mFrmSessionTimeOut.IsDisposed Then
                    mFrmSessionTimeOut.Hide()
                    mFrmSessionTimeOut.Close()
                End If
            End If
            ' DisconnectUserSessionFinish set this to 1. It is cleared here for the next session.
            mStartedDisconnectUserSessionFinish = 0
            Me.Cursor = Cursors.Default

            mShutDownClientTimer.Start()

            Me.StatusBarMdiMain1.StatusText = ""

            ' The FinalAppExit path stops here, after the shutdown timer has started but before
            ' any message or reconnect prompt.
            If mApplicationIsClosingDown Then
                Exit Sub
            End If
            If Not modMain.mProcessingUpdates Then
                ' Select Case True takes the first flag that is True, in the order listed. If both
                ' the server-down and timeout flags are set, the server message wins. If no flag
                ' is set, mSessionEndedMessage keeps whatever it held before.
                Select Case True
                    Case mDraderexServerIsGoingDown
                        mSessionEndedMessage = "The DRADEREX server has shut down and you’ve been disconnected.  You will be able to sign back in once the sever has been restarted."
                    Case mUserTimeOut
                        mSessionEndedMessage = "Your DRADEREX server has ended your session because of inactivity."
                    Case mUserAbandonedSession
                        mSessionEndedMessage = "This Session has been terminated because you signed on using a different instance of the DRADEREX Client."
                    Case mSessionTimedOut
                        mSessionEndedMessage = "Your session has expired."
                End Select
                ' When the window is minimized, no message is shown, and mSessionEndedMessage is
                ' not cleared.
                If Not Me.WindowState = FormWindowState.Minimized Then
                    If mSessionEndedMessage.Length > 0 Then
                        ShowDraderexMessageBox("Your session has ended", mSessionEndedMessage, "&Continue")
                        mSessionEndedMessage = ""
                    End If
                    ' BeginInvoke queues ShowReconnect to run after KillSession returns. It is
                    ' only queued when no owned forms remain open.
                    If Not mApplicationIsClosingDown AndAlso Me.OwnedForms.Length = 0 Then
                        Me.BeginInvoke(New System.Action(AddressOf ShowReconnect))
                    End If
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in KillSession.", ex)
        Finally
            LogMessage("Leave mdiMain:KillSession")
        End Try

    End Sub

    ''' <summary>
    ''' The two arguments are stored in mSendSignOff and mShowCloseScreensMsg.
    ''' DisconnectUserSessionFinish sets mSendSignOff back to 0.
    ''' </summary>
    Private Sub DisconnectUserSession(ByVal SendSignOff As Boolean, ByVal ShowCloseScreensMsg As Boolean)
        Try
            LogMessage("In mdiMain:DisconnectUserSession")
            ' mUserDisconnected makes this run at most once while the flag stays True.
            If mUserDisconnected Then
                Exit Sub
            End If
            mUserDisconnected = True
            mShowCloseScreensMsg = ShowCloseScreensMsg
            mSendSignOff = SendSignOff

            If Not mcolClientForServerProcesss Is Nothing Then
                LogMessage("Shutting down all modules. Count (" & Me.mcolClientForServerProcesss.Count & ")")
                ' Non-null entries are copied into a separate list, so any change ShutDownModule
                ' makes to mcolClientForServerProcesss cannot break the loop.
                Dim lcolClientForServerProcesss As New List(Of ClientForServerProcess)
                For Each loClientForServerProcess As ClientForServerProcess In mcolClientForServerProcesss
                    If Not loClientForServerProcess Is Nothing Then
                        lcolClientForServerProcesss.Add(loClientForServerProcess)
                    End If
                Next
                For Each loClientForServerProcess As ClientForServerProcess In lcolClientForServerProcesss
                    ShutDownModule(loClientForServerProcess.MenuOption, True, loClientForServerProcess.PortNumber)
                Next
                lcolClientForServerProcesss.Clear()
                lcolClientForServerProcesss = Nothing
            End If

            DisconnectUserSessionFinish()
        Catch ex As Exception
            ' The finished flag is set even when shutdown fails partway.
            mDisconnectUserSessionFinished = True
            ShowError("Client Error in mdiMain:DisconnectUserSession", ex)
        Finally
            LogMessage("Leave mdiMain:DisconnectUserSession")
        End Try
    End Sub

    Private Sub DisconnectUserSessionFinish()
        Try
            LogMessage("In mdiMain:DisconnectUserSessionFinish")
            mStartedDisconnectUserSessionFinish = 1
            If Not mFrmSessionTimeOut Is Nothing Then
                If mFrmSessionTimeOut.Visible Then
                    mFrmSessionTimeOut.Hide()
                    Me.Refresh()
                End If
            End If
            ' ShellProcDone is detached before each process's child form closes, so a completion
            ' event no longer reaches this form after the session is cleared.
            For i As Integer = 0 To mFileProcs.Count - 1
                Dim loFileProc As FileProc = mFileProcs(i)
                RemoveHandler loFileProc.ProcDone, AddressOf ShellProcDone
                If Not loFileProc.UIChildForm Is Nothing AndAlso Not loFileProc.UIChildForm.IsDisposed Then
                    loFileProc.UIChildForm.Close()
                End If
                loFileProc = Nothing
            Next
            mFileProcs.Clear()
            ' MdiChildren returns a new array, so closing children while looping over it is
            ' allowed.
            For Each lMdiChild As Form In Me.MdiChildren
                lMdiChild.Close()
            Next
            ' Closing a form removes it from OwnedForms, so the index counts down to keep the
            ' entries not yet visited in place.
            Try
                For i As Integer = Me.OwnedForms.Length - 1 To 0 Step -1
                    ' Any owned form named Exiting is left open.
                    If Me.OwnedForms(i).Name <> "Exiting" Then
                        Me.OwnedForms(i).Close()
                    End If
                Next
            Catch ex As Exception

            End Try

            ' Settings are saved only when the server is not shutting down, no update is in
            ' progress, and the user settings have been loaded.
            If Not mDraderexServerIsGoingDown AndAlso Not mProcessingUpdates AndAlso Not UserSettingsSavedInDb Is Nothing Then
                TestTunnelToSeeIfCanSendPing(True)
                If Not TunnelMgr Is Nothing AndAlso TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Up Then
                    If modGridSettingsManager.DataBaseUpdateInProgress Then
                        LogMessage("In mdiMain:DisconnectUserSessionFinish. waiting because modGridSettingsManager.DataBaseUpdateInProgress")
                        ' The UI thread blocks, polling every 100 ms for up to 10 seconds. An
                        ' update that ends after 2.3 s ends the wait at the next check, around 2.4
                        ' s.
                        Dim loWaitToSeeIfDbUpdateFinishes As New Stopwatch
                        loWaitToSeeIfDbUpdateFinishes.Start()
                        While loWaitToSeeIfDbUpdateFinishes.ElapsedMilliseconds < 10000 AndAlso DataBaseUpdateInProgress
                            Thread.Sleep(100)
                        End While
                    End If
                    ' If the update is still running after the wait, the grid flush is skipped so
                    ' that it does not overlap the update.
                    If DataBaseUpdateInProgress Then
                        LogMessage("In mdiMain:DisconnectUserSessionFinish. Skipping FlushCacheToDb because modGridSettingsManager.DataBaseUpdateInProgress")
                    Else
                        LogMessage("In mdiMain:DisconnectUserSessionFinish. Doing Grid FlushCacheToDb")
                        modGridSettingsManager.FlushCacheToDb()
                    End If
                    SaveUserSettingsToHarddriveAndDatabase()
                    Dim lProcessRetentionRules As Boolean
                    ' Retention rules always run on the ZALVALIN domain or when the document cache
                    ' is disabled. Otherwise they run only when cUtils.GetDateTime falls on a
                    ' Tuesday or Saturday.
                    If Draderex.Utils.NetworkInformation.LocalComputer.DomainName = "ZALVALIN" OrElse UserSettingsSavedInDatabaseOnServer.UserSettings.DisableDocumentCache Then
                        lProcessRetentionRules = True
                    Else
                        Select Case cUtils.GetDateTime.DayOfWeek
                            Case DayOfWeek.Tuesday, DayOfWeek.Saturday
                                lProcessRetentionRules = True
                            Case Else
                                lProcessRetentionRules = False
                        End Select
                    End If
                    If lProcessRetentionRules Then
                        ProcessRetentionRules()
                    End If
                End If
            End If

            ' The session and menu state below is reset whether or not the settings were saved.
            mOutLookPagesLoaded = False

            mCrntNode = Nothing
            Me.tvMenu.Nodes.Clear()
            LeftPaneTabControl.Enabled = False
            mRequestedAndRunningMenuOpts.Clear()
            mCancelledProcs.Clear()
            mFileProcs.Clear()
            ClearFilePagesGrids()
            ClearFavoritesPages()
            Me.LeftPaneTabControl.SelectedIndex = MENU_TAB_INDEX
            ' The left pane is reset to 15% of the form width, so a 1200-pixel form gives 180.
            Me.LeftPaneTabControl.Width = Me.Width * 0.15
            mUserSignedIn = False
            SetConnectedState(mUserSignedIn)
            For Each loToolstrip As ToolStripItem In Me.tsMain.Items
                If TypeOf (loToolstrip) Is ToolStripButton Then
                    loToolstrip.Enabled = 0
                End If
            Next
            Me.tsmiConnections.Enabled = False
            CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
            mSendSignOff = 0
            ' Marked finished only after the channels have been closed.
            mDisconnectUserSessionFinished = 1
            oConn = Nothing
            LogMessage("DisconnectUserSessionFinish Leaving")
        Catch ex As Exception
            mDisconnectUserSessionFinished = 1
            GarreFenDlg.ShowError("An error occurred in DisconnectUserSessionFinish.", ex)
        Finally
            ' The nested Try keeps a failure here from escaping Finally. The toolbar buttons are
            ' re-enabled even when an error occurred above.
            Try
                mDisconnectUserSessionFinished = 1
                SetConnectedState(mUserSignedIn)
                For Each loToolstrip As ToolStripItem In Me.tsMain.Items
                    If TypeOf (loToolstrip) Is ToolStripButton Then
                        loToolstrip.Enabled = 1
                    End If
                Next
            Catch ex As Exception

            End Try
            LogMessage("Leave mdiMain:DisconnectUserSessionFinish")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the window and layout preferences to oEnv for local storage. If the tunnel is up and
    ''' a database connection exists, it also saves the user settings and the status bar history to
    ''' the database.
    ''' </summary>
    Private Sub SaveUserSettingsToHarddriveAndDatabase()
        Try
            LogMessage("In mdiMain:SaveUserSettingsToHarddriveAndDatabase")
            MaxOff()
            If Not oEnv Is Nothing Then
                With oEnv
                    .ShowMenuTree = LeftPaneTabControl.Visible
                    .ShowFavorites = Me.LeftPaneTabControl.TabPages(2).Visible
                    .ShowStatusBar = Me.StatusBarMdiMain1.Visible
                    .ShowToolbar = Me.ToolStripPanel1.Visible
                    ' Stored as a fraction of the form width, so 180 of 1200 gives 0.15. A
                    ' zero-width pane is skipped, so a collapsed pane does not overwrite the saved
                    ' width.
                    If Me.LeftPaneTabControl.Width > 0 Then .TreeViewWidth = Me.LeftPaneTabControl.Width / Me.Width
                    .ShowKeyboardIcon = cUtils.KeyboardIconShouldBeVisible
                    .ShowKeyboardOnFieldTouch = cUtils.ShowKeyboardWhenFieldTouched
                    ' The normal-state bounds are stored as fractions of the primary screen's
                    ' working area. For example, a left edge of 192 on a 1920-wide area gives 0.1,
                    ' which lets the layout scale to another screen.
                    .MdiWindowLeftPercent = meNormalWindowStateBounds.Left / System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
                    .MdiWindowTopPercent = meNormalWindowStateBounds.Top / System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
                    .MdiWindowWidthPercent = meNormalWindowStateBounds.Width / System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
                    .MdiWindowHeightPercent = meNormalWindowStateBounds.Height / System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
                    .MdiWindowState = Me.WindowState
                    ' The font and bar sizes are copied from the database-backed settings into the
                    ' local settings.
                    .SizeOfMenuToolbarStatusBar = UserSettingsSavedInDb.SizeOfMenuToolbarStatusBar
                    .SizeOfStandardAutoSizeGridFont = UserSettingsSavedInDb.SizeOfStandardAutoSizeGridFont
                    .TreeViewFontSize = UserSettingsSavedInDb.TreeViewFontSize
                    .FavoritesFontSize = UserSettingsSavedInDb.FavoritesFontSize
                    .WriteMainAppSettings()
                End With
            End If

            If Not TunnelMgr Is Nothing Then
                TestTunnelToSeeIfCanSendPing(False)
                ' The database save needs the tunnel to be up after the ping test, plus an account
                ' database object that has an open connection.
                If TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Up _
                    AndAlso Not Me.oAcntDb Is Nothing AndAlso Not Me.oAcntDb.Conn Is Nothing Then
                    LogMessage("In mdiMain:SaveUserSettingsToHarddriveAndDatabase Saving to database")
                    If Not UserSettingsSavedInDb Is Nothing Then
                        UserSettingsClassInst.SaveUserSettings()
                    End If
                    Me.StatusBarMdiMain1.SM.SaveHistory()
                End If
            End If
        Catch ex As Exception
            ShowError("An error occurred in SaveUserSettingsToHarddriveAndDatabase", ex)
        Finally
            LogMessage("Leave mdiMain:SaveUserSettingsToHarddriveAndDatabase")
        End Try
    End Sub

#End Region 'Client Exit

End Class

Imports System.Resources
Imports Microsoft.Win32
Imports System.Net.Mail
Imports SoltaVel
Imports Draderex.Utils
Imports DevExpress.XtraBars
Imports ChartFX.WinForms
Imports ChartFX.WinForms.Adornments


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region " Timer Events and Process "

    Private Sub mSessionTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSessionTimer.Tick
        ' Stopped for the whole tick so the DoEvents wait loop and the modal dialogs opened from
        ' here cannot start a nested tick. The Finally block restarts it.
        mSessionTimer.Stop()

        Try

            If mApplicationIsClosingDown OrElse mTerminatingCurrentSession OrElse mUserDisconnected Then Exit Sub

            If modMain.bRunningUnderDebug Then
                System.GC.Collect()
                System.GC.WaitForPendingFinalizers()
            End If

            'This next section of code is designed to detect when the computer resumes from
            'sleep mode which typically causes the tunnel to disconnect abruptly. Th technique
            'here is to detectwhen the application stopped running and now is running after a 
            'significantly longer period of time than was used within the time-slice of the 
            'timer. we also want to make sure that the State of the Windows OS is such that
            'we see an indication that the computer is sleeping
            If mTimeOfLastSessionTimerTimerTick.Year = 1 Then
                mTimeOfLastSessionTimerTimerTick = Draderex.Utils.cUtils.GetDateTime
            Else
                ' A wake is recognised only when a suspend was recorded, no wake has been recorded
                ' yet, and more than COUNT_DOWN_SECS (60) seconds passed since the previous tick.
                ' This way a resume is handled once even if the power event also sees it.
                If mDateTimeComputerStartedSleeping.Year <> 1 AndAlso mDateTimeComputerWokeFromSleep.Year = 1 AndAlso _
                        Draderex.Utils.cUtils.GetDateTime.Subtract(mTimeOfLastSessionTimerTimerTick).TotalSeconds > COUNT_DOWN_SECS Then
                    mDateTimeComputerWokeFromSleep = Draderex.Utils.cUtils.GetDateTime
                    ' DateDiff counts minute boundaries crossed, not whole minutes elapsed, so a
                    ' sleep from 10:59:50 to 11:00:10 gives 1.
                    mDurrationOfLastSleepInMinutes = CInt(DateAndTime.DateDiff(DateInterval.Minute, _
                                                           mDateTimeComputerStartedSleeping, _
                                                           mDateTimeComputerWokeFromSleep))
                    ' Clearing the start time back to year 1 keeps the same sleep from being
                    ' handled again on a later long gap.
                    mDateTimeComputerStartedSleeping = Nothing

                    Dim IdledForMinutes As Integer = CInt(DateAndTime.DateDiff(DateInterval.Minute, _
                                                                                Draderex.Utils.cUtils.LastUserActivity, _
                                                                                Draderex.Utils.cUtils.GetDateTime))


                    'We see that the computer just resumed from sleep mode and we also have an
                    'indication that we have been inactive at least as long as the sleep-time,
                    'so we may have a situation where the user would like to disconnect for a 
                    'period of time and we would like the AMS Client to close gracefully.
                    GarreFenDlg.LogMessage("In mdiMain:SessionTimer_Tick we have " & _
                                            "detected that the computer woke from sleep " & _
                                            "after sleeping for " _
                                            & CStr(mDurrationOfLastSleepInMinutes) & " " & _
                                            "minutes. The user as been inactive for " & _
                                            IdledForMinutes & " minutes.")
                    '==================================================================================================
                    'Modified the next code block so that is over 600 minutes of inactivity or sleep then shutdown 
                    ' client. Previously it was user inactivity instead of >= either sleep or client inactivity alone.
                    '==================================================================================================

                    If mDurrationOfLastSleepInMinutes >= 600 OrElse _
                            IdledForMinutes >= 600 Then
                        ' 600 minutes is 10 hours, the same limit mShutDownClientTimer uses in
                        ' hours for a signed-out client.
                        FinalAppExit()
                        Exit Sub
                    End If

                    TestTunnelToSeeIfCanSendPing(True)

                    Dim sw As New System.Diagnostics.Stopwatch
                    sw.Start()
                    ' Waits at most 10 seconds, polling every 100 ms, and stops early once the
                    ' tunnel is Connected or NotStarted. DoEvents keeps the window responding
                    ' meanwhile.
                    Do While sw.ElapsedMilliseconds < 10000 AndAlso _
                            TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected AndAlso _
                            TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.NotStarted
                        System.Threading.Thread.Sleep(100)
                        System.Windows.Forms.Application.DoEvents()
                    Loop
                    sw.Stop()

                    GarreFenDlg.LogMessage("In SessionTimer_Tick after waiting for the tunnel to stabilize, the tunnel state is " & StateName(TunnelMgr.TunnelConnectionState) & ".")

                    ' DoEvents above can run a close or terminate handler, so the flags are
                    ' checked again before continuing.
                    If mApplicationIsClosingDown OrElse mTerminatingCurrentSession Then Exit Sub

                End If
                ' Updated on every tick so the gap tested above only measures time since the
                ' previous tick.
                mTimeOfLastSessionTimerTimerTick = Draderex.Utils.cUtils.GetDateTime
            End If

            ' The counter runs 0 to 59, so this block runs on every 60th tick. mFiveMinuteTimer
            ' runs 0 to 4, so the resource check runs on every 300th tick.
            If mOneMinuteTimer < 59 Then
                mOneMinuteTimer = mOneMinuteTimer + 1
            Else
                mOneMinuteTimer = 0
                If Not mCheckedForFailedPrintJobs Then
                    ' The flag is set before the check, so the failed print job check runs only
                    ' once per session even if it throws.
                    mCheckedForFailedPrintJobs = True
                    TestTunnelToSeeIfCanSendPing(True)
                    CheckForFailedPrintJobs()
                End If
                If mFiveMinuteTimer < 4 Then
                    mFiveMinuteTimer += 1
                Else
                    mFiveMinuteTimer = 0

                    'Also look to see how much GDI and user resources are being used.
                    'The AMS Client will consume GDI until it is restarted. Most machines are able to handle up to 10,000 
                    'GDI objects before the AMS Client becomes unstable.
                    CheckGDIAndUserResources()

                End If
            End If

            ' Only one queued delivery is processed per tick, and none while the session or the
            ' delivery grid is locked. The queue holds them until then.
            If Not mSessionLocked AndAlso mDeliveryQue.Count > 0 AndAlso Not mLockDeliveryGrid Then
                ProcessServersDeliveryPutRowsCommand(CType(mDeliveryQue.Dequeue(), String()))
                ErrorLogger("mDeliveryQue.Dequeue")
            End If

            ' The save waits until the user has been idle for more than 120 seconds.
            If UserSettingsSavedInDatabaseOnServer.NeedToSave AndAlso _
                    Draderex.Utils.cUtils.GetDateTime.Subtract(Draderex.Utils.cUtils.LastUserActivity).TotalSeconds > _
                                         120 Then
                UserSettingsClassInst.SaveUserSettings()
            End If

            'Lock or close the AMS Client after a period of inactivity.
            CheckForAutoLockOrAutoLogoff()


        Catch ex As Exception
            ShowError("An error occurred in mSessionTimer:Tick", ex)
        Finally
            ' Every Exit Sub above also passes through here. Once the session is terminating, the
            ' client is closing or the user is disconnected, the timer is left stopped.
            If mSessionTimer IsNot Nothing AndAlso _
                    Not mTerminatingCurrentSession AndAlso _
                    Not mApplicationIsClosingDown AndAlso _
                    Not mUserDisconnected Then
                mSessionTimer.Start()
            End If
        End Try

    End Sub

    Private Function CheckGDIAndUserResources() As Boolean
        Try
            System.GC.Collect()
            Dim GDIObjects As Integer = Draderex.Utils.Win32.GetGDIObjects
            Dim UserObjects As Integer = Draderex.Utils.Win32.GetUserObjects
            GarreFenDlg.LogMessage("Gdi=" & CStr(GDIObjects) & " Usr=" & CStr(UserObjects))

            ' The 9400 limit is tested before the 8800 warning, so a count above 9400 shows only
            ' the restart message. A GDI count over the limit returns before user objects are
            ' checked.
            If GDIObjects > 9400 Then
                ' The server is told only once per run, but the message box appears on every check
                ' while the count stays above the limit.
                If bAmsNotifiedOfGdiLimit = False Then
                    GarreFenDlg.ErrorToServerOnly("The AMS Client has accumulated " & CStr(GDIObjects) & " GDI-objects. Requesting restart of AMS Client.")
                    bAmsNotifiedOfGdiLimit = True
                End If
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The AMS Client has accumulated " & CStr(GDIObjects) & " GDI-objects and will soon become unstable. You must restart the AMS Client.", _
                                     "GDI Resource Usage Critical: Restart!", _
                                     System.Windows.Forms.MessageBoxButtons.OK, _
                                     System.Windows.Forms.MessageBoxIcon.Error)

                ' Returns True only when a limit was reached; otherwise the function falls through
                ' and returns False.
                Return True
            End If

            If UserObjects > 9400 Then
                If bAmsNotifiedOfGdiLimit = False Then
                    GarreFenDlg.ErrorToServerOnly("The AMS Client has accumulated " & CStr(UserObjects) & " User-objects. Requesting restart of AMS Client.")
                    bAmsNotifiedOfGdiLimit = True
                End If
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The AMS Client has accumulated " & CStr(UserObjects) & " user-objects and will soon become unstable. You must restart the AMS Client.", _
                                     "User Resources Usage Critical: Restart!", _
                                     System.Windows.Forms.MessageBoxButtons.OK, _
                                     System.Windows.Forms.MessageBoxIcon.Error)

                Return True
            End If

            If GDIObjects > 8800 Then
                If bAmsNotifiedOfGdiWarning = False Then
                    GarreFenDlg.ErrorToServerOnly("The AMS Client has accumulated " & CStr(GDIObjects) & " GDI-objects.")
                    bAmsNotifiedOfGdiWarning = True
                End If
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The AMS Client has accumulated " & CStr(GDIObjects) & " GDI-objects and may run out of resources. You should close some screens to free up resources or perhaps restart the AMS Client.", _
                                     "GDI Resource Usage", _
                                     System.Windows.Forms.MessageBoxButtons.OK, _
                                     System.Windows.Forms.MessageBoxIcon.Warning)
            ElseIf UserObjects > 8800 Then
                If bAmsNotifiedOfGdiWarning = False Then
                    GarreFenDlg.ErrorToServerOnly("The AMS Client has accumulated " & CStr(UserObjects) & " User-objects.")
                    bAmsNotifiedOfGdiWarning = True
                End If
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The AMS Client has accumulated " & CStr(UserObjects) & " user-objects and may run out of resources. You should close some screens to free up resources or perhaps restart the AMS Client.", _
                                     "User Resources Usage", _
                                     System.Windows.Forms.MessageBoxButtons.OK, _
                                     System.Windows.Forms.MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mdiMain:CheckGDIAndUserResources.", ex)
        Finally
        End Try

    End Function

    Private Sub CheckForAutoLockOrAutoLogoff()
        Try
            Dim nt As DateTime = Draderex.Utils.cUtils.GetDateTime
            Dim CurrentHour As Integer = nt.Hour
            ' Night is 18:00 to 05:59, which matches the "After 6:00 PM" note in the lock message.
            Dim ItsNightTime As Boolean = (CurrentHour < 6 OrElse _
                                            CurrentHour > 17)

            Dim SecsInactive As Integer = CInt(nt.Subtract(Draderex.Utils.cUtils.LastUserActivity).TotalSeconds)

            'Prevent conditions where the session is not locked, but the user should be able to work.
            Select Case SessionLockState
                Case SessionLockStates.NotLocked
                    ' In this state both the first and the last branch lock the session. Only the
                    ' middle branch, inside both the log-off allowance and the night limit of 7200
                    ' seconds (2 hours), leaves it unlocked.
                    If SecsInactive > mMaxSecondsInactiveTillLockSession Then
                        'If the AMS Client is inactive for mMaxSecondsInactiveTillLockSession,
                        'the session should be locked. The idea of this is so that the user is effectively "logged off" so that
                        'another user must immediately log on if they want to use the AMS Client. This is a security feature,
                        'and sessions which are inactive for mMaxSecondsInactiveTillLogoff are also 
                        'prone to serious disruptive error conditions.

                        SessionLockState = SessionLockStates.Locked
                        LockSession(True)
                    ElseIf SecsInactive <= mMaxSecondsInactiveTillLogoff - 61 _
                            AndAlso (Not ItsNightTime OrElse SecsInactive <= 7200) Then
                        'Unless it is the nightime, we have not reached the maximum time to remain inactive
                    Else
                        'The user has remained inactive for too long. The session should be locked
                        'and the user will have to log in again.
                        SessionLockState = SessionLockStates.Locked
                        LockSession(True)
                    End If

                Case SessionLockStates.Locked, SessionLockStates.CountingDownToLogoff
                    ' The 61 seconds held back cover the countdown, which starts at 60 and reaches
                    ' -1 (the log-off point) on the 61st tick. With a log-off limit of 3600, the
                    ' countdown starts once more than 3539 seconds are inactive.
                    If SecsInactive <= mMaxSecondsInactiveTillLogoff - 61 _
                            AndAlso (Not ItsNightTime OrElse SecsInactive <= 7200) Then
                        'Unless it is the nightime, we have not reached the maximum time to remain inactive
                    Else
                        ' Log-off is put off while a screen is open and the server sent screen
                        ' data in the last 30 seconds, so a running background process can finish.
                        ' The state is left unchanged, so this is tested again on the next tick.
                        If GetFormCount() > 0 AndAlso nt.Subtract(Draderex.Utils.cUtils.LastScreenDataFromServer).TotalSeconds < 30 _
                                Then
                            If mFrmSessionTimeOut IsNot Nothing Then
                                mFrmSessionTimeOut.Label1.Text = "Your System Administrator has configured the Auto Log-Off feature and your session will disconnect as soon as a background process has completed."
                            End If
                        Else
                            'The session is locked and counts down to the log-off.
                            SessionLockState = SessionLockStates.LockedAndCountingDownToLogoff
                            mCountDownSeconds = COUNT_DOWN_SECS
                            If Me.WindowState = FormWindowState.Minimized Then
                                LockSession(True)
                            End If
                        End If
                    End If

                Case SessionLockStates.LockedAndCountingDownToLogoff
                    ' One is taken off per tick. The dialog label and the visible password form
                    ' both show the remaining count.
                    mCountDownSeconds = mCountDownSeconds - 1
                    If mFrmSessionTimeOut IsNot Nothing Then
                        mFrmSessionTimeOut.Label1.Text = "Your System Administrator has configured the Auto Log-Off feature and your session will disconnect in " & mCountDownSeconds & " seconds."
                    End If
                    If mFrmPW IsNot Nothing AndAlso Not mFrmPW.IsDisposed AndAlso mFrmPW.Visible Then
                        mFrmPW.lblError.Visible = True
                        mFrmPW.lblError.Text = mFrmSessionTimeOut.Label1.Text
                    End If

                    ' Testing mUserDisconnected keeps KillSession from being called again on later
                    ' ticks.
                    If mCountDownSeconds < 0 AndAlso Not mUserDisconnected Then
                        GarreFenDlg.LogMessage("In mdiMain:CheckForAutoLockOrAutoLogoff Session has been inactive for " & CStr(SecsInactive) & ". Logging the user off.")
                        KillSession()
                    End If
            End Select

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mdiMain:CheckForAutoLockOrAutoLogoff.", ex)
        End Try

    End Sub

    Private Sub LockSession(ByVal ForInactivity As Boolean)
        Try
            Const PASSWORD_RETRIES As Integer = 3
            GarreFenDlg.LogMessage("In mdiMain:LockSession")


            'It is impossible to lock a session that is terminating
            If mTerminatingCurrentSession OrElse mUserDisconnected Then Exit Sub

            TestTunnelToSeeIfCanSendPing(True)

            'The tunnel has collapsed while the screen is locked. Don't let the session continue
            If TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected Then
                GarreFenDlg.LogMessage("In mdiMain:LockSession: Tunnel is down. Terminating session.")
                KillLockedSession()
                Exit Sub
            End If

            ' LockSession is called from the tick handler, which stopped the timer. Restarting it
            ' keeps the countdown and auto log-off running while the modal dialogs below block.
            mSessionTimer.Start()

            If mFrmPW Is Nothing Then
                mFrmPW = New Password
            Else
                mFrmPW.lblError.Text = ""
            End If
            mFrmSessionTimeOut = New SessionTimeOut

            Me.LockScreens(True)

            If ForInactivity Then
                Dim TimeInactive As TimeSpan = Draderex.Utils.cUtils.GetDateTime.Subtract(Draderex.Utils.cUtils.LastUserActivity)
                Dim SecsInactive As Integer = CInt(TimeInactive.TotalSeconds)
                mFrmSessionTimeOut.Label1.Text = "Your AMS session was inactive for " & CStr(SecsInactive) & " seconds and was locked for security reasons. To changed or disable this feature, contact your supervisor."
            Else
                mFrmSessionTimeOut.Label1.Text = "This AMS session is locked for security reasons."
            End If
            mFrmSessionTimeOut.Label1.Text &= " After 6:00 PM, sessions that have been inactive for 2 hours will be logged off."

            'The session may be locked because we have minimized the Client. In that case we do not
            'want a modal dialog up.
            If Not Me.WindowState = FormWindowState.Minimized Then

                If GetNonClosableFormCount() > 0 Then
                    'We have a form that can't close, so disable the close and close-client buttons.
                    mFrmSessionTimeOut.cmdClose.Enabled = False
                    mFrmSessionTimeOut.cmdCloseClient.Enabled = False
                Else
                    mFrmSessionTimeOut.cmdClose.Enabled = True
                    mFrmSessionTimeOut.cmdCloseClient.Enabled = True
                End If
                GarreFenDlg.LogMessage("In LockSession. Dialog msg=" & mFrmSessionTimeOut.Label1.Text)
                'Keep asking user to return until it is ok
                Do While True

                    '.NET 4.0 Fix
                    SnapInAllChildren()
                    ' ShowDialog blocks here. The loop only ends through one of the Exit Sub
                    ' branches, and any other dialog result shows the dialog again.
                    mFrmSessionTimeOut.ShowDialog(Me)

                    'This dialog should not be closed when ShowDialog above returns. 
                    'Oh well, whatever the  reason, if it shut-down, then just exit.
                    If mFrmSessionTimeOut Is Nothing OrElse mFrmSessionTimeOut.IsDisposed Then
                        ' If the dialog was disposed while open, the lock state is dropped instead
                        ' of showing a disposed form.
                        Me.SessionLockState = SessionLockStates.NotLocked
                        Exit Sub
                    End If

                    GarreFenDlg.LogMessage("In LockSession. DialogResult=" & mFrmSessionTimeOut.DialogResult.ToString)

                    If mFrmSessionTimeOut.DialogResult = Windows.Forms.DialogResult.Abort Then
                        GarreFenDlg.LogMessage("In mdiMain:LockSession User is ending session.")
                        KillLockedSession()
                        Exit Sub
                    ElseIf mFrmSessionTimeOut.DialogResult = Windows.Forms.DialogResult.Yes Then
                        GarreFenDlg.LogMessage("In mdiMain:LockSession User is closing client.")
                        mSessionLocked = False
                        SessionLockState = SessionLockStates.LoggingOff
                        FinalAppExit()
                        Exit Sub
                    ElseIf mFrmSessionTimeOut.DialogResult = Windows.Forms.DialogResult.OK Then
                        GarreFenDlg.LogMessage("In mdiMain:LockSession User wants to unlock and resume.")


                        'Just because user wants to unlock the session, doesn't mean it is a good thing to do.
                        If TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected Then
                            ' The tunnel or the connection may have gone while the dialog was
                            ' open, so both are checked again before a password is asked for.
                            GarreFenDlg.LogMessage("In mdiMain:LockSession: Tunnel is down. Terminating session.")
                            KillLockedSession()
                            Exit Sub
                        ElseIf mUserDisconnected Then
                            GarreFenDlg.LogMessage("In mdiMain:LockSession: User is disconnected. Terminating session.")
                            KillLockedSession()
                            Exit Sub
                        End If

                        Dim Response As String = ""
                        Dim PW As String
                        ' A non-empty new password takes precedence over the password the
                        ' connection was opened with.
                        If oConn.NewPassword IsNot Nothing AndAlso oConn.NewPassword.Length > 0 Then
                            PW = oConn.NewPassword
                        Else
                            PW = oConn.Password
                        End If
                        ' RetriesLeft counts attempts from 1 and the loop runs while it is at most
                        ' PASSWORD_RETRIES. Three wrong passwords are therefore allowed before the
                        ' lock dialog is shown again.
                        Dim RetriesLeft As Integer = 1
                        Do
                            mFrmPW.Text = oConn.Company & " " & oConn.UserID
                            mFrmPW.txtPassword.Text = ""

                            GarreFenDlg.LogMessage("In mdiMain:LockSession Prompting for password")

                            mFrmPW.ShowDialog(Me)

                            'This dialog should not be closed when ShowDialog above returns. 
                            'Oh well, whatever the  reason, if it shut-down, then just exit.
                            If Me.mUserDisconnected OrElse (mFrmPW Is Nothing OrElse mFrmPW.IsDisposed) Then
                                SessionLockState = SessionLockStates.LoggingOff
                                Exit Sub
                            End If

                            ' Cancelling the password form returns to the lock dialog without
                            ' unlocking.
                            If mFrmPW.DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Do
                            Response = mFrmPW.txtPassword.Text

                            If Response = PW Then
                                GarreFenDlg.LogMessage("In mdiMain:LockSession Password OK.")
                                mSessionLocked = False
                                mCountDownSeconds = COUNT_DOWN_SECS
                                ' Unlocking through LockScreens also resets the last user activity
                                ' time.
                                Me.LockScreens(False)
                                mSessionTimedOut = False
                                Me.SessionLockState = SessionLockStates.NotLocked
                                Exit Sub
                            Else
                                RetriesLeft = RetriesLeft + 1
                            End If
                        Loop While RetriesLeft <= PASSWORD_RETRIES
                        GarreFenDlg.LogMessage("In mdiMain:LockSession 3 wrong passwords, relocking.")
                    End If

                Loop
            End If


        Catch ex As Exception
            ShowError("An error occurred in mdiMain:LockSession", ex)
        Finally
            GarreFenDlg.LogMessage("Leave mdiMain:LockSession")
            ' Both dialogs are disposed on every exit, so each lock builds new ones.
            If mFrmSessionTimeOut IsNot Nothing Then
                mFrmSessionTimeOut.Dispose()
                mFrmSessionTimeOut = Nothing
            End If
            If mFrmPW IsNot Nothing Then
                mFrmPW.Dispose()
                mFrmPW = Nothing
            End If
        End Try
    End Sub

    Private Sub KillLockedSession()
        mSessionLocked = False
        mSessionTimedOut = False
        ' LoggingOff matches no case in CheckForAutoLockOrAutoLogoff, so no further lock or
        ' countdown runs while the session is being killed.
        SessionLockState = SessionLockStates.LoggingOff
        KillSession()
    End Sub

    Private Sub LockScreens(ByVal Lock As Boolean)
        Try
            mSessionLocked = Lock
            ' Unlocking counts as activity. Without it the idle time would still exceed the lock
            ' limit and the next tick would lock the session again.
            If Not Lock Then Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
            For Each child As DalraNex.ClientForServerProcess In mcolClientForServerProcesss
                child.EnableForms(Lock)
            Next
        Catch ex As Exception
            ShowError("Error locking/unlocking the session.", ex)
        End Try

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mShutDownClientTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mShutDownClientTimer.Tick
        Try
            If Not mUserSignedIn AndAlso Not mApplicationIsClosingDown Then
                ' DateDiff counts hour boundaries crossed, so idle from 9:59 to 19:00 already
                ' gives 10 although only 9 hours 1 minute passed.
                Dim IdledForHours As Integer = CInt(DateAndTime.DateDiff(Microsoft.VisualBasic.DateInterval.Hour, _
                                                                         Draderex.Utils.cUtils.LastUserActivity, _
                                                                         Draderex.Utils.cUtils.GetDateTime))
                If IdledForHours >= 10 Then
                    GarreFenDlg.LogMessage("User in not signed in and has been inactive for " & IdledForHours & " hours.  Shutting down.")
                    FinalAppExit()
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mShutDownClientTimer_Tick.", ex)
        Finally
        End Try
    End Sub

    Private Sub SystemEvents_PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        Select Case e.Mode
            Case PowerModes.Suspend
                mDateTimeComputerStartedSleeping = Draderex.Utils.cUtils.GetDateTime
                mDateTimeComputerWokeFromSleep = Nothing
                GarreFenDlg.LogMessage("The operating system is notifying us that the computer is going to sleep")
            Case PowerModes.Resume
                GarreFenDlg.LogMessage("The operating system is notifying us that the computer woke from sleep. UserSignedIn=" & mUserSignedIn.ToString & ".")
                ' Only a signed-out client is handled here; while signed in, the session timer
                ' detects the wake from the gap between ticks. The year 1 test keeps one wake from
                ' being handled twice.
                If Not mUserSignedIn AndAlso mDateTimeComputerWokeFromSleep.Year = 1 Then
                    mDateTimeComputerWokeFromSleep = Draderex.Utils.cUtils.GetDateTime
                    mDurrationOfLastSleepInMinutes = CInt(DateAndTime.DateDiff(DateInterval.Minute, _
                                                       mDateTimeComputerStartedSleeping, _
                                                       mDateTimeComputerWokeFromSleep))
                    Dim IdledForMinutes As Integer = CInt(DateAndTime.DateDiff(DateInterval.Minute, _
                                                                               Draderex.Utils.cUtils.LastUserActivity, _
                                                                               Draderex.Utils.cUtils.GetDateTime))
                    mDateTimeComputerStartedSleeping = Nothing
                    If mDurrationOfLastSleepInMinutes >= 600 OrElse _
                        IdledForMinutes >= 600 Then
                        GarreFenDlg.LogMessage("In SystemEvents_PowerModeChanged: The user is not signed in. Closing the AMS Client. The user as been inactive for " & IdledForMinutes & " minutes. Computer has been sleeping for " & CStr(mDurrationOfLastSleepInMinutes) & ".")
                        FinalAppExit()
                    Else
                        'Just let it keep running. Something minor happened.
                    End If
                End If
        End Select

    End Sub

    Private Sub UserIsLoggingOffOfWindows() Handles Me.WmQueryEndSession
        GarreFenDlg.LogMessage("In mdiMain:UserIsLoggingOffOfWindows.  User is looging off of windows and/or windows is shutting down.  Closing down the AMS Client.")
        FinalAppExit()
    End Sub

#End Region

#Region " Class level declarations "
    ''' <summary>
    ''' Also used as the gap in seconds between ticks that marks a wake from sleep.
    ''' </summary>
    Private Const COUNT_DOWN_SECS As Integer = 60
    Private bAmsNotifiedOfGdiWarning As Boolean
    Private bAmsNotifiedOfGdiLimit As Boolean

#End Region

End Class

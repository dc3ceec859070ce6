' Signs the client on to a server and watches the health of that connection. Credentials come from
' a binary argument file or a login dialog and are kept in the shared oConn connection object.
' ConnectToServer resets session state and prompts when oConn does not validate. It then hosts a
' Connecting form and polls until a tunnel, and an authentication channel opened over it, both
' connect, time out or are cancelled. Tunnel and channel events are posted to the UI thread
' through WinFormSyncContext before they touch form state, and ping metrics become a
' network-quality rating on the status bar.
#Region " Imports "

Imports System.Net
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Text

Imports MileVan
Imports SoltaVel
Imports TelvaRen

Imports DevExpress.XtraEditors

Imports SolvoVia.SolvoVia

#End Region

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region " Declarations "

#End Region

#Region " Properties "

#End Region

#Region " Procedures and Functions "

#Region " Connections "

#Region "Connect"

    ''' <summary>
    ''' Returns True when nothing needs prompting (empty missingArgs with forceShow False) or when
    ''' the user enters complete credentials. It returns False for Nothing, a cancelled or
    ''' incomplete dialog, or a session being terminated. The dialog fields are prefilled from
    ''' oConn, and accepted values are written back to oConn.
    ''' </summary>
    Private Function PromptForMissingCredentials(ByVal missingArgs As String, _
                           ByVal forceShow As Boolean) As Boolean

        Try

            ' A Nothing argument list counts as failure, not as "nothing missing".
            If missingArgs Is Nothing Then Return False

            If missingArgs.Length > 0 OrElse forceShow Then
                ' Sign-on waiting is cleared while the dialog is up and set again only after valid
                ' credentials are accepted.
                mWaitingForSignOn = False
                ResetTypeAhead()
                Dim frmLogin As New Login
                Dim f As Login = frmLogin
                ' oConn may not exist yet on this path, so one is created to supply the expiry
                ' flag, rules and prefill values.
                If oConn Is Nothing Then oConn = New Draderex.Utils.Connection
                frmLogin.ShowNewPassword = oConn.PasswordExpired
                If oConn.PasswordExpired Then
                    frmLogin.ShowExpiredPassword = True
                    frmLogin.lblDescription.Text = "Your password has expired, enter your new password"
                End If

                frmLogin.PasswordRules = oConn.PasswordRules
                If Not oConn.Company Is Nothing Then
                    f.txtCompany.Text = oConn.Company
                End If
                If Not oConn.UserID Is Nothing Then
                    f.txtName.Text = oConn.UserID
                End If
                If Not oConn.Password Is Nothing Then
                    ' When a prompt is required and the password has not expired, the stored
                    ' password is blanked so it must be retyped. When it has expired, the old
                    ' password stays filled in and the dialog also shows the new-password field.
                    If oConn.PromptForPassword AndAlso Not oConn.PasswordExpired Then
                        f.txtPassword.Text = ""
                    Else
                        f.txtPassword.Text = oConn.Password
                    End If

                End If
                If Not oConn.IPAddress Is Nothing Then
                    f.txtIPAddress.Text = oConn.IPAddress.ToString
                End If

                f.StartPosition = FormStartPosition.CenterParent
                f.ShowDialog(Me)

                ' A termination raised while the dialog was open overrides whatever the user
                ' entered.
                If mTerminatingCurrentSession Then
                    Return False
                End If
                ' Every field must be non-empty, the password must be at least four characters
                ' (Length > 3) and the dialog must return OK. For example, the password "abc"
                ' sends the entry down the cancel branch.
                If f.txtCompany.Text.Length > 0 And f.txtName.Text.Length > 0 And f.txtPassword.Text.Length > 3 And f.txtIPAddress.Text.Length > 0 And f.DialogResult = DialogResult.OK Then
                    oConn.Company = f.txtCompany.Text
                    oConn.UserID = f.txtName.Text
                    oConn.Password = f.txtPassword.Text
                    oConn.NewPassword = f.txtNewPW.Text

                    Dim oEval As New Draderex.Utils.Evaluate
                    ' On an invalid IP the dialog is reopened recursively. Company, user and
                    ' passwords were already copied into oConn above, so they reappear prefilled.
                    If oEval.IsValidIP(f.txtIPAddress.Text) Then
                        oConn.IPAddress = System.Net.IPAddress.Parse(f.txtIPAddress.Text)
                    Else
                        XtraMessageBox.Show(Me, "The IP Address is invalid. Please try again.", "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return PromptForMissingCredentials(missingArgs, forceShow)
                    End If
                    oConn.ServerName = mServerName
                    ' Built after ServerName is set. For example, user JSMITH, server S1 and
                    ' company ACME give <apps dir>\Users\JSMITH\S1\ACME\Inbox.
                    oConn.InboxPath = appsPath.Directory & "\Users\" & oConn.UserID & "\" & oConn.ServerName & "\" & oConn.Company & "\Inbox"
                    mWaitingForSignOn = True
                    Refresh()
                    Return True
                Else
                    oConn.PasswordExpired = False           ' If canceled prevent change password screen from popping next time the screen prompts for login
                    ' The rules are cleared along with the expiry flag, and the cursor is restored
                    ' in case a caller set it to wait.
                    oConn.PasswordRules = ""
                    Cursor = Cursors.Default
                    Refresh()
                    Return False
                End If

            Else
                Return True
            End If
        Catch ex As Exception
            ' After an exception the function falls through and returns False, the default Boolean
            ' value.
            ShowError("Error Prompting for missing credentials.", ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads records written as length-prefixed strings (BinaryReader.ReadString), each in the form
    ''' Key=Value, and copies recognised keys into oConn. Unknown keys are ignored. oConn must
    ''' already exist.
    ''' </summary>
    Private Sub GetArgsFromFile(ByVal fileName As String)
        Dim fs As Stream = Nothing
        Dim br As BinaryReader = Nothing
        Try
            If traceApp Then Draderex.Utils.GarreFenDlg.LogMessage("In mdiMain:GetArgsFromFile")
            fs = File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            br = New BinaryReader(fs)
            Dim cSEncr As New Draderex.Utils.Encryption With {.TraceEnabled = ZalsaVio.traceApp}
            Dim s As String
            Dim arArgs() As String
            ' PeekChar returns -1 at end of stream, so each pass reads exactly one record.
            Do While br.PeekChar <> -1
                s = br.ReadString()

                ' Only the text between the first and second "=" is used as the value. A
                ' recognised key with no "=" throws, which ends the read through the Catch block.
                arArgs = s.Split("=")
                Select Case arArgs(0)
                    Case "IP"
                        oConn.IPAddress = IPAddress.Parse(arArgs(1))
                    Case "Port"
                        ' An empty value falls back to DefaultPort. A non-numeric value makes CInt
                        ' throw.
                        If arArgs(1).Length = 0 Then
                            oConn.Port = DefaultPort
                        Else
                            oConn.Port = CInt(arArgs(1))
                        End If
                    Case "Company"
                        ' Trimmed, then cut at the first blank, or capped at 8 characters only
                        ' when there is no blank. "AB CD" gives "AB", "ABCDEFGHIJ" gives
                        ' "ABCDEFGH", and "ABCDEFGHIJ K" keeps all 10 characters.
                        Dim c As String = arArgs(1).TrimEnd
                        Dim hasBlank As Integer = c.IndexOf(" "c)
                        If hasBlank > -1 Then
                            c = c.Substring(0, hasBlank)
                        ElseIf c.Length > 8 Then
                            c = c.Substring(0, 8)
                        End If
                        oConn.Company = c
                    Case "CoPw"
                        ' The company password is held in oConn only in its encrypted form from
                        ' cSEncr.
                        oConn.CompanyPassword = cSEncr.EncryptString(arArgs(1), "ENCRYPTION_KEY_PLACEHOLDER")
                    Case "UserID"
                        ' Same trimming and truncation rule as Company.
                        Dim c As String = arArgs(1).TrimEnd
                        Dim hasBlank As Integer = c.IndexOf(" "c)
                        If hasBlank > -1 Then
                            c = c.Substring(0, hasBlank)
                        ElseIf c.Length > 8 Then
                            c = c.Substring(0, 8)
                        End If
                        oConn.UserID = c
                    Case "PW"
                        ' The password from the file is stored encrypted the same way.
                        oConn.Password = cSEncr.EncryptString(arArgs(1), "ENCRYPTION_KEY_PLACEHOLDER")
                End Select
                s = ""
            Loop
            br.Close()
            fs.Close()
        Catch ex As Exception
            ShowError("Client Error in mdiMain:GetArgsFromFile", ex)
        Finally
            ' Runs on success and on error, so the reader and stream are closed on every path.
            If br IsNot Nothing Then br.Close()
            If fs IsNot Nothing Then fs.Close()
            If traceApp Then Draderex.Utils.GarreFenDlg.LogMessage("Leave mdiMain:GetArgsFromFile")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when both the tunnel and the menu channel are connected. It blocks the UI
    ''' thread in polling loops that pump messages with DoEvents. It returns False when closing
    ''' down, on a cancelled prompt, on user cancel, on timeout or on an exception.
    ''' </summary>
    Private Function ConnectToServer() As Boolean

        Try
            Draderex.Utils.GarreFenDlg.LogMessage("In mdiMain:ConnectToServer")

            ' While the application is closing, nothing is reset and False is returned.
            If Not mApplicationIsClosingDown Then

                ' Stopped so no session-timer ticks run while the session flags below are being
                ' reset.
                mSessionTimer.Stop()

                Draderex.Utils.Connection.ConnectionFailedErrorShown = False '    Reset Connection Failed error - We'll get it going.

                mTerminatingCurrentSession = False
                Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
                Draderex.Utils.cUtils.LastScreenDataFromServer = Draderex.Utils.cUtils.GetDateTime
                mDraderexServerIsGoingDown = False
                mWaitingForSignOn = True
                mSessionTimedOut = False
                mSessionLocked = False
                bMaxConnectAttempts = False
                mCheckedForFailedPrintJobs = False
                mUserTimeOut = False
                mOneMinuteTimer = 0
                mLastTunnelErrorMessage = ""
                mMaxSecondsInactiveTillLockSession = -1
                mMaxSecondsInactiveTillLogoff = -1
                mSessionEndedMessage = ""
                Cursor = Cursors.WaitCursor

                SessionLockState = SessionLockStates.NotLocked

                ' Any earlier database, channels and tunnel are torn down first, so every attempt
                ' starts with no open connection.
                CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()

                ' A first-time oConn gets DefaultPort as both its default and its current port.
                If oConn Is Nothing Then
                    oConn = New Draderex.Utils.Connection
                    With oConn
                        .DefaultPort = DefaultPort
                        .Port = DefaultPort
                    End With
                End If

                ' When the stored details don't validate, the login dialog is forced. A cancel
                ' returns before any controls are disabled or the Connecting form is created.
                If oConn.ValidateConnection = False Then
                    oConn.ConnectionType = Draderex.Utils.Connection.ConnectionTypes.Client
                    If PromptForMissingCredentials("", True) = False Then
                        Return False
                    End If
                End If

                ' The Connecting form is recreated on each attempt and hosted as a non-top-level
                ' child control of this form.
                If mFrmConnecting IsNot Nothing Then
                    mFrmConnecting.Dispose()
                    mFrmConnecting = Nothing
                End If
                mFrmConnecting = New Connecting

                mFrmConnecting.ProgressBar.Visible = False
                mFrmConnecting.TopLevel = False
                Me.Controls.Add(mFrmConnecting)
                mFrmConnecting.SetFormAndFontSizes()
                mFrmConnecting.Show()
                mFrmConnecting.BringToFront()

                ' These stay disabled until CloseConnectingForm re-enables them.
                ToolStripPanel1.Enabled = False
                MenuStrip1.Enabled = False
                StatusBarMdiMain1.cboCommandBar.Enabled = False

                mConnectionInfo.ClearLists()

                Dim ConnectionTimeout As Boolean

                ' The start time for the 35-second tunnel timeout; it is reset later for the
                ' 30-second channel timeout.
                mStartedSignOn = Draderex.Utils.cUtils.GetDateTime
                TunnelMgr = New TunnelManager
                If bRunningUnderDebug Then
                    RemoveHandler TunnelMgr.OnConnectionMetricChanged, AddressOf OnTunnelMetricsChanged
                End If
                Draderex.Utils.GarreFenDlg.LogMessage("In mdiMain:ConnectToServer Created new TunnelMgr")

                mCommunicationsStarted = True
                ' The tunnel connects asynchronously to oConn's address on the fixed port 50100.
                ' The configured port is used only for the authentication channel.
                TunnelMgr.BeginConnectToServer(oConn.IPAddress.ToString, 50100)

                ConnectionTimeout = False
                mUpdateByteCountTimer.Enabled = True

                ' Each 50 ms pass pumps UI messages, so the Cancel button and posted tunnel events
                ' are processed. The loop ends on connect, on cancel, or after more than 35
                ' seconds.
                While TunnelMgr.TunnelConnectionState <> TunnelManager.ConnectionState.Connected AndAlso Not mFrmConnecting.Cancelled
                    System.Windows.Forms.Application.DoEvents()
                    Thread.Sleep(50)
                    If mFrmConnecting.Cancelled Then
                        CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
                        Return False
                    End If
                    Dim n As Date = Draderex.Utils.cUtils.GetDateTime
                    Dim ts As TimeSpan = n.Subtract(mStartedSignOn)
                    If ts.TotalSeconds > 35 Then
                        ConnectionTimeout = True
                        Exit While
                    End If
                End While

                ' The channel phase runs only if the tunnel phase did not time out, and it gets
                ' its own fresh start time.
                If Not ConnectionTimeout Then
                    mStartedSignOn = Draderex.Utils.cUtils.GetDateTime

                    If TunnelMgr.TunnelConnectionState = TunnelManager.ConnectionState.Connected Then

                        Dim port As Integer
                        ' A port of 0 or less in oConn falls back to DefaultPort.
                        If oConn.Port > 0 Then
                            port = oConn.Port
                        Else
                            port = DefaultPort
                        End If

                        ' The channel carries unencrypted objects and raises an event when data
                        ' arrives. Its state changes reach NewMenuChannelState.
                        MenuChannel = TunnelMgr.CreateAuthenticationChannel(port)
                        MenuChannel.ChannelMessageType = ClientChannelManager.MessageType.UnencryptedObject
                        MenuChannel.DataavailableNotificationOption = ClientChannelManager.DataavailableNotificationOptions.ChannelDataRecievedEvent
                        MenuChannel.ConnectToRemoteHost()

                        ' Forced here, so the tunnel is tested regardless of the ping metrics.
                        TestTunnelToSeeIfCanSendPing(True)

                    End If

                    ' Waits for the channel, but stops at once if the tunnel drops, the user
                    ' cancels, or more than 30 seconds pass.
                    While TunnelMgr.TunnelConnectionState = TunnelManager.ConnectionState.Connected AndAlso MenuChannel.ChannelConnectionState <> ClientChannelManager.ConnectionState.Connected
                        System.Windows.Forms.Application.DoEvents()
                        Thread.Sleep(50)

                        If mFrmConnecting.Cancelled Then
                            CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
                            Return False
                        End If
                        Dim n As Date = Draderex.Utils.cUtils.GetDateTime
                        Dim ts As TimeSpan = n.Subtract(mStartedSignOn)
                        If ts.TotalSeconds > 30 Then
                            ConnectionTimeout = True
                            Exit While
                        End If
                    End While
                End If

                ' Catches a cancel that arrived after a loop had already exited.
                If Not mFrmConnecting Is Nothing AndAlso mFrmConnecting.Cancelled Then
                    CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
                    Return False
                End If

                ' Any missing or unconnected tunnel or channel counts as failure. Everything is
                ' torn down before the message is built.
                If TunnelMgr Is Nothing OrElse TunnelMgr.TunnelConnectionState <> TunnelManager.ConnectionState.Connected OrElse _
                    MenuChannel Is Nothing OrElse MenuChannel.ChannelConnectionState <> ClientChannelManager.ConnectionState.Connected Then

                    CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()

                    Dim ip As String, port As String
                    If oConn Is Nothing Then
                        ip = "Not set"
                    Else
                        ip = oConn.IPAddress.ToString
                    End If
                    If oConn Is Nothing Then
                        port = DefaultPort
                    Else
                        port = oConn.Port
                    End If

                    ' The flag is shared on the Connection class and cleared at the start of each
                    ' attempt. If other code has already set it, this message is suppressed.
                    If Not Draderex.Utils.Connection.ConnectionFailedErrorShown Then
                        Draderex.Utils.Connection.ConnectionFailedErrorShown = True

                        Dim sb As New StringBuilder
                        sb.AppendLine("A connection could not be established with the server using the address " & ip & ".")
                        sb.AppendLine()
                        ' Includes the last tunnel error captured by OnTunnelError, when there is
                        ' one.
                        If mLastTunnelErrorMessage.Length > 0 Then
                            sb.AppendLine("The error received from the network is:")
                            sb.AppendLine()
                            sb.AppendLine(mLastTunnelErrorMessage)
                        End If
                        sb.AppendLine()
                        sb.AppendLine("Some of the common reasons for failing to connect to the server are:")
                        sb.AppendLine("   1) The address entered " & ip & " may not be the correct address for the server you are trying to reach")
                        sb.AppendLine("   2) The network is too congested to make a proper connection")
                        sb.AppendLine("   3) The server may not be operational or may not be ready to receive connections at this time")
                        sb.AppendLine("   4) A network problem (wiring, switch or router) may be preventing your request from reaching the server")
                        sb.AppendLine("   5) A required VPN connection has not been started or has become dysfunctional")
                        sb.AppendLine("   6) You are trying to reach a server that is in a distant facility and your internet connection has not been established or has become inoperable.")
                        XtraMessageBox.Show(Me, sb.ToString, "Failed to connect to server", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    End If

                End If

                If Not TunnelMgr Is Nothing AndAlso TunnelMgr.TunnelConnectionState = TunnelManager.ConnectionState.Connected AndAlso _
                    Not MenuChannel Is Nothing AndAlso MenuChannel.ChannelConnectionState = ClientChannelManager.ConnectionState.Connected Then

                    mUserDisconnected = False
                    mDisconnectUserSessionFinished = False

                    ' A positive difference means the workstation is ahead. Zero is logged as
                    ' "behind by 0 seconds", and -4 as "behind by 4 seconds".
                    If TunnelMgr.ClientServerClockDiffInSeconds > 0 Then
                        Draderex.Utils.GarreFenDlg.LogMessage("The workstation's clock is ahead of the server's clock by " & TunnelMgr.ClientServerClockDiffInSeconds & " seconds.")
                    Else
                        Draderex.Utils.GarreFenDlg.LogMessage("The workstation's clock is behind the server's clock by " & Math.Abs(TunnelMgr.ClientServerClockDiffInSeconds) & " seconds.")
                    End If

                    ' On success the Connecting form stays open; the server's credential request
                    ' drives the next step.
                    UpdateConnectingStatus("Waiting for server to request credentials.")

                    Return True

                End If
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:ConnectToServer - There was an error connecting to the server.", ex)
        Finally
            Draderex.Utils.GarreFenDlg.LogMessage("Leaving mdiMain:ConnectToServer")
        End Try
        ' Reached on shutdown, on every failure path and after an exception.
        Return False
    End Function
#End Region

#End Region

#Region " Form Display Methods "
    ''' <summary>
    ''' Removes, closes and disposes the hosted form, then re-enables the controls that
    ''' ConnectToServer disabled. mFrmConnecting keeps its reference, so UpdateConnectingStatus
    ''' relies on IsDisposed to skip it.
    ''' </summary>
    Private Sub CloseConnectingForm()
        Try
            If mFrmConnecting IsNot Nothing Then
                Me.Controls.Remove(mFrmConnecting)
                mFrmConnecting.Close()
                mFrmConnecting.Dispose()
                ToolStripPanel1.Enabled = True
                MenuStrip1.Enabled = True
                StatusBarMdiMain1.cboCommandBar.Enabled = True
                Refresh()
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in CloseConnectingForm.", ex)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Post queues the update onto the UI thread asynchronously. The stored text is read later when
    ''' the failure message is built.
    ''' </summary>
    Private Sub OnTunnelError(ByVal ErrorMessage As String) Handles TunnelMgr.OnErrorOccurred
        WinFormSyncContext.Post(
            Sub()
                mLastTunnelErrorMessage = ErrorMessage
            End Sub, Nothing)

    End Sub

    ''' <summary>
    ''' Unless AlwaysTest is True, the tunnel is tested only when mNumberOfDisconnects is non-zero
    ''' or the average ping exceeds 100 ms.
    ''' </summary>
    Private Sub TestTunnelToSeeIfCanSendPing(Optional ByVal AlwaysTest As Boolean = False)
        If Not TunnelMgr Is Nothing Then
            If Not AlwaysTest Then
                If mNumberOfDisconnects Or mAveragePing > 100 Then
                Else
                    Exit Sub
                End If
            End If

            ' The cursor is restored to whatever it was before, not to the default.
            Dim OrgCursor As Cursor = Cursor
            Cursor = Cursors.WaitCursor
            Dim OldTunnelState As System.Data.ConnectionState
            OldTunnelState = TunnelMgr.TunnelConnectionState
            TunnelMgr.TestTunnel()
            Cursor = OrgCursor
            ' Pending UI messages are pumped only when the test changed the tunnel state.
            If OldTunnelState <> TunnelMgr.TunnelConnectionState Then
                System.Windows.Forms.Application.DoEvents()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Metrics are handed to DoUpdateConnectionInfo on the UI thread.
    ''' </summary>
    Private Sub OnTunnelMetricsChanged(ByVal ConnectionMetrics As TunnelManager.ConnectionMetric) Handles TunnelMgr.OnConnectionMetricChanged
        WinFormSyncContext.Post(
            Sub()
                DoUpdateConnectionInfo(ConnectionMetrics)
            End Sub, Nothing)

    End Sub

    ''' <summary>
    ''' Rates the connection by average ping: under 100 ms is good (green), 100–199 ms is fair and
    ''' 200 ms or more is very slow. The orange and red colours, and the one-time tooltip, apply
    ''' only when more than 3 samples are queued. For example, an average of 150 with 2 samples
    ''' updates the tooltip text but leaves the fill colour as it was.
    ''' </summary>
    Private Sub UpdateConnectionInfo(ByVal ConnectionMetrics As TunnelManager.ConnectionMetric)

        mAveragePing = ConnectionMetrics.AveragePingTime

        Dim NetSpeed As String = ""
        Dim NetQuality As ConnectionInformation.NetworkQuality
        Select Case mAveragePing
            Case Is < 100
                NetSpeed = "good"
                NetQuality = ConnectionInformation.NetworkQuality.Good
                StatusBarMdiMain1.BytesFieldNetworkPerformanceToolTipMessage = "Network speed is " & NetSpeed & "."
                StatusBarMdiMain1.pbl.FillColor = System.Drawing.Color.Green
            Case Is < 200
                NetSpeed = "fair"
                NetQuality = ConnectionInformation.NetworkQuality.Fair
                StatusBarMdiMain1.BytesFieldNetworkPerformanceToolTipMessage = "Network speed is " & NetSpeed & "."
                If ConnectionMetrics.PingTimeHistory.Count > 3 Then
                    StatusBarMdiMain1.pbl.FillColor = System.Drawing.Color.DarkOrange
                End If
            Case Else
                NetSpeed = "very slow!"
                NetQuality = ConnectionInformation.NetworkQuality.Slow
                StatusBarMdiMain1.BytesFieldNetworkPerformanceToolTipMessage = "Network speed is " & NetSpeed & "."
                If ConnectionMetrics.PingTimeHistory.Count > 3 Then
                    StatusBarMdiMain1.pbl.FillColor = System.Drawing.Color.Red
                    ' Once set, the tooltip is not shown again by this method.
                    If Not mNetworkSpeedMessageHasBeenShown Then
                        mNetworkSpeedMessageHasBeenShown = True
                        StatusBarMdiMain1.ShowBytesFieldToolTip(3)
                    End If
                End If
        End Select

        mConnectionInfo.SetPropertySheetItem(ConnectionInformation.PropertysheetItem.Disconnects, ConnectionMetrics.DisconnectCount)
        mConnectionInfo.SetPropertySheetItem(ConnectionInformation.PropertysheetItem.NetworkSpeed, NetSpeed)
        mConnectionInfo.SetPropertySheetItem(ConnectionInformation.PropertysheetItem.AvgPingMs, mAveragePing.ToString("N0"))
        mConnectionInfo.SetPropertySheetItem(ConnectionInformation.PropertysheetItem.MaxPingMs, ConnectionMetrics.MaxPingTime.ToString("N0"))

        ' Only pings over 30 ms become timed events. The event starts LastPingTime milliseconds
        ' before now; for example, 250 starts it 250 ms back and rates it Slow.
        If ConnectionMetrics.LastPingTime > 30 Then
            Dim tEvent As New ConnectionInformation.TimmedEvent
            Dim ts As New TimeSpan(0, 0, 0, 0, ConnectionMetrics.LastPingTime)
            tEvent.StartTime = Draderex.Utils.cUtils.GetDateTime.Subtract(ts)
            tEvent.Seconds = ts.TotalSeconds
            tEvent.EventName = "Ping roundtrip to AMS server >30"
            ' Rated by this single ping, so an event can be Slow while the average is Good.
            Select Case ts.TotalMilliseconds
                Case Is < 100
                    NetQuality = ConnectionInformation.NetworkQuality.Good
                Case Is < 200
                    NetQuality = ConnectionInformation.NetworkQuality.Fair
                Case Else
                    NetQuality = ConnectionInformation.NetworkQuality.Slow
            End Select
            mConnectionInfo.AddEventToList(tEvent, NetQuality)
        End If

        Dim s As New StringBuilder
        Dim HighestPingResult As Integer = 0
        Dim PingTime As Integer
        s.Append("Ping Avg=" & mAveragePing & ". History=")
        ' Draining empties the queue on the object passed in, so the history counts checked above
        ' must be read before this loop.
        While ConnectionMetrics.PingTimeHistory.Count > 0
            PingTime = ConnectionMetrics.PingTimeHistory.Dequeue
            If PingTime > HighestPingResult Then
                HighestPingResult = PingTime
            End If
            s.Append(PingTime.ToString)
            If ConnectionMetrics.PingTimeHistory.Count > 0 Then
                s.Append(", ")
            Else
                s.Append(".")
            End If
        End While

        ' The history is logged only when some sample is 300 ms or more, for example "Ping
        ' Avg=120. History=80, 310, 95."
        If HighestPingResult >= 300 Then
            Draderex.Utils.GarreFenDlg.LogMessage(s.ToString)
        End If

    End Sub

#Region " Connection Status events "

    ''' <summary>
    ''' The state change is handled by DoTunnelConnectionStateChange on the UI thread.
    ''' </summary>
    Private Sub NewTunnelConnectionState(ByVal TunnelConnectionState As TunnelManager.ConnectionState) Handles TunnelMgr.OnConnectionStateChanged
        WinFormSyncContext.Post(
            Sub()
                DoTunnelConnectionStateChange(TunnelConnectionState)
            End Sub, Nothing)
    End Sub

    ''' <summary>
    ''' Appends a line stamped with a 12-hour "hh:mm:ss" time. It does nothing when the form is
    ''' absent or disposed, and any exception is ignored.
    ''' </summary>
    Private Sub UpdateConnectingStatus(ByVal NewMessage As String)
        Try
            If Not mFrmConnecting Is Nothing AndAlso Not mFrmConnecting.IsDisposed Then
                mFrmConnecting.txtStatus.AppendText(Draderex.Utils.cUtils.GetDateTime.ToString("hh:mm:ss") & " " & NewMessage & vbNewLine)
                mFrmConnecting.Refresh()
                Refresh()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The channel state change is handled by DoMenuChannelConnectionStateChange on the UI thread.
    ''' </summary>
    Private Sub NewMenuChannelState(ByVal ChannelConnectionState As ClientChannelManager.ConnectionState) Handles MenuChannel.OnChannelStateChanged
        WinFormSyncContext.Post(
            Sub()
                DoMenuChannelConnectionStateChange(ChannelConnectionState)
            End Sub, Nothing)
    End Sub

#End Region

#End Region

#End Region

End Class

' Handles a lost and restored server connection in the main MDI window, works out whether the link
' runs over Wi-Fi, and re-sends unsent mail and faxes listed in delivery grids. When the
' connection drops, one method disables the main controls and shows a rich-text notice over the
' main form and over each floating child form; its partner undoes all of it once the connection
' returns. The shared flag ReEnableControlsWhenConnectionComesBack pairs the two calls, so each
' outage is handled once. Mail goes out one message at a time through MailSendManager; grid row
' types and styles decide which rows count as unsent.
Imports Microsoft.VisualBasic
Imports System
Imports SoltaVel
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports System.Collections.Generic
Imports System.Threading
Imports System.Drawing.Color
Imports System.Drawing
Imports System.Text
Imports Draderex.Utils
Imports FenvoZa
Imports NativeWifi

Imports FenvoZa.Messaging

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix


#Region "Member Vars..."

    'Keep a reference to the most recently created Email... being processed by the MailSendManager.

    'This Flag is turned to True when we want to Re-Enable the DalreLixClient Controls after Connection has been re-established..


    'To track whether we have made at least one check for outstanding mail/faxes..
#End Region

#Region "Other Events & methods..."

    ''' <summary>
    ''' Runs at most once per outage. The guard needs ReEnableControlsWhenConnectionComesBack to be
    ''' False, and the method sets it to True. Further calls do nothing until
    ''' ReEnableMdiControlsLockedWhenTunnelWentDown clears the flag. They also do nothing while a
    ''' session is being terminated.
    ''' </summary>
    Private Sub DisableMdiControlsbecauseConnectionIsDown()

        Dim clientService As DalraNex.ClientForServerProcess
        Dim sb As StringBuilder

        Try
            'Set flag if we are our connection reestablish code is properly running..
            If mTerminatingCurrentSession = False AndAlso ReEnableControlsWhenConnectionComesBack = False Then


                ' Counts every distinct outage. The outage start time recorded next is read back
                ' on reconnect to work out how long the outage lasted.
                Me.mNumberOfDisconnects = Me.mNumberOfDisconnects + 1

                'Start timing network outage event...
                Me.mNetworkoutageEvent.StartTime = cUtils.GetDateTime

                'Catch network error during any uploads
                HideProgressBarClientForServerProcess()


                'Show Tunnel down and Find new Tunnel Server
                Me.StatusBarMdiMain1.StatusText = "Network error"

                'Mdi Form Frames and StatusBar commandbar get disabled..
                Me.ReEnableControlsWhenConnectionComesBack = True
                ' The toolstrip, left pane and command combo are disabled, and the menu strip is
                ' recoloured. The re-enable method restores exactly these four settings.
                Me.ToolStripPanel1.Enabled = False
                Me.LeftPaneTabControl.Enabled = False
                Me.StatusBarMdiMain1.cboCommandBar.Enabled = False
                Me.MenuStrip1.BackColor = Draderex.Utils.Colors.communicationErrorColor

                ' Each client process re-applies its screen enhancements after the enabled states
                ' change. The same loop runs again on reconnect.
                For Each clientService In mcolClientForServerProcesss
                    clientService.ScrnSetDynamicEnhancements()
                Next clientService


                sb = New StringBuilder()
                ' mConnectedViaWifi is set by GetConnectionInfoForThisConnection. For a wireless
                ' link the notice adds advice about wireless settings and signal strength. The
                ' same RTF goes to the snapped-out forms below.
                If mConnectedViaWifi = True Then
                    sb.Append("{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1033{\fonttbl{\f0\fnil\fcharset0 Calibri;}}" & vbCrLf)
                    sb.Append("{\*\generator Riched20 6.3.9600}\viewkind4\uc1" & vbCrLf)
                    sb.Append("\pard\sa200\sl276\slmult1\qc\b\f0\fs28\lang9 Contact with the AMS Server has been lost.\b0\fs22\line" & vbCrLf)
                    sb.Append("\fs24 Trying to reconnect.\par" & vbCrLf)
                    sb.Append("Because your workstation is connected wirelessly, you may need\line" & vbCrLf)
                    sb.Append("to make some adjustment to your wireless settings to restore\line" & vbCrLf)
                    sb.Append("connectivity, or it may be necessary to relocate to a place\line" & vbCrLf)
                    sb.Append("with a stronger signal.\par" & vbCrLf)
                    sb.Append("Please wait..." & vbCrLf)
                    sb.Append("}" & vbCrLf)
                Else
                    sb.Append("{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1033{\fonttbl{\f0\fnil\fcharset0 Calibri;}}" & vbCrLf)
                    sb.Append("{\*\generator Riched20 6.3.9600}\viewkind4\uc1" & vbCrLf)
                    sb.Append("\pard\sa200\sl276\slmult1\qc\b\f0\fs28\lang9 Contact with the AMS Server has been lost.\b0\fs22\par" & vbCrLf)
                    sb.Append("\fs24 Trying to reconnect.\par" & vbCrLf)
                    sb.Append("This is likely caused by a network problem\line" & vbCrLf)
                    sb.Append("between your workstation and your AMS server.\par" & vbCrLf)
                    sb.Append("Please wait...\par" & vbCrLf)
                    sb.Append("}" & vbCrLf)
                End If

                ' Create a Notification
                mTunnelErrorMsg = New TunnelConnectionMsgBox()

                ' Add some text
                mTunnelErrorMsg.txtBox.Rtf = sb.ToString
                ' A Form must have TopLevel set to False before it can be added to another
                ' control's Controls collection. Otherwise WinForms throws when the notice is
                ' added as a child of the main form.
                mTunnelErrorMsg.TopLevel = False

                ' The notice lives inside the main form's client area, so it moves with the
                ' window. The re-enable method removes it from this collection before closing it.
                Me.Controls.Add(mTunnelErrorMsg)

                ' Bring to Front
                mTunnelErrorMsg.BringToFront()

                ' The notice is centred after it has been created and added, because the centring
                ' reads the notice's own width and height.
                SetPositionOfTunnelErrorMsgFrm()

                ' Show
                mTunnelErrorMsg.Show()

                'update snapped-out forms that incur the tunnel being disconnected
                ShowTunnelStateMsgForSnappedOutForms(sb.ToString)
            End If

        Catch ex As Exception
            ShowError("In mdiMain:DisableMdiControlsbecauseConnectionIsDown.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Centres the notice within the saved non-minimized client rectangle rather than the current
    ''' one, so a minimized window does not give a zero-size area. Example: a 1000 wide area and a
    ''' 300 wide notice give X = 350. When the notice does not exist, nothing happens.
    ''' </summary>
    Private Sub SetPositionOfTunnelErrorMsgFrm()

        If Not (mTunnelErrorMsg Is Nothing) Then
            mTunnelErrorMsg.Location = New Point((Me.meNonMinimizedWindowStateClientRect.Width - mTunnelErrorMsg.Width) / 2, (Me.meNonMinimizedWindowStateClientRect.Height - mTunnelErrorMsg.Height) / 2)
        End If

    End Sub

    ''' <summary>
    ''' Only acts when a disconnect has been handled, meaning the flag is True. Calling it twice is
    ''' harmless because it clears the flag.
    ''' </summary>
    Private Sub ReEnableMdiControlsLockedWhenTunnelWentDown()

        Dim clientService As DalraNex.ClientForServerProcess

        Try
            'Set flag if we are our connection reestablish code is properly running..
            If Me.mTerminatingCurrentSession = False AndAlso ReEnableControlsWhenConnectionComesBack = True Then

                'Finished timing this event...
                Me.mNetworkoutageEvent.Seconds = CSng(cUtils.GetDateTime.Subtract(Me.mNetworkoutageEvent.StartTime).TotalSeconds)
                ' Elapsed time runs from the StartTime set on disconnect. An outage that lasts 45
                ' seconds is logged as 45.0 under the NetworkError quality.
                Me.mNetworkoutageEvent.EventName = "Network outage"
                mConnectionInfo.AddEventToList(Me.mNetworkoutageEvent, ConnectionInformation.NetworkQuality.NetworkError)


                Me.StatusBarMdiMain1.StatusText = ""

                ' Clearing the flag re-arms DisableMdiControlsbecauseConnectionIsDown for the next
                ' outage. The controls are then restored to the state they had before the outage.
                Me.ReEnableControlsWhenConnectionComesBack = False
                Me.ToolStripPanel1.Enabled = True
                Me.LeftPaneTabControl.Enabled = True
                Me.StatusBarMdiMain1.cboCommandBar.Enabled = True
                Me.MenuStrip1.BackColor = Color.FromKnownColor(KnownColor.Control)


                For Each clientService In mcolClientForServerProcesss
                    clientService.ScrnSetDynamicEnhancements()
                Next clientService


                ' The notice is detached, closed and set to Nothing. A later outage creates a
                ' fresh one, and the position method skips a notice that is Nothing.
                If Not (Me.mTunnelErrorMsg Is Nothing) Then
                    Me.Controls.Remove(mTunnelErrorMsg)
                    Me.mTunnelErrorMsg.Close()
                    Me.mTunnelErrorMsg = Nothing
                    Me.Refresh()
                End If

                ' After the notices are removed, the floating child forms get their notices
                ' cleared and their panels re-enabled.
                ShowPleaseWaitFormForStartingClientForServerProcessIfNeeded()

                HideTunnelStateMsgForSnappedOutForms()

            End If

        Catch ex As Exception
            ShowError("In mdiMain:ReEnableMdiControlsbecauseConnectionCameBack.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each floating document whose control is an TelvaRenMDIChildForm gets its own notice and a
    ''' disabled PanelCtl. Other control types are skipped.
    ''' </summary>
    Private Sub ShowTunnelStateMsgForSnappedOutForms(ByVal RichText As String)

        Try
            'This Method displays the Message indicating the State of the Communications Tunnel when the forms are snapped-out
            For iDocIdx As Integer = 0 To Me.TabView.FloatDocuments.Count - 1 Step 1

                ' Only floating documents are visited. Docked child forms sit inside the main
                ' window and are covered by the main notice.
                Dim BaseDoc As DevExpress.XtraBars.Docking2010.Views.BaseDocument = Me.TabView.FloatDocuments(iDocIdx)
                Dim Frm As TelvaRen.TelvaRenMDIChildForm
                If TypeOf BaseDoc.Control Is TelvaRen.TelvaRenMDIChildForm Then
                    Frm = CType(BaseDoc.Control, TelvaRen.TelvaRenMDIChildForm)
                    ' A fresh notice is created for each form. Any notice already held in
                    ' mTunnelErrorMsg is replaced without being closed.
                    Frm.mTunnelErrorMsg = New TunnelConnectionMsgBox()
                    Frm.mTunnelErrorMsg.TopLevel = False
                    Frm.mTunnelErrorMsg.txtBox.Rtf = RichText
                    Frm.Controls.Add(Frm.mTunnelErrorMsg)

                    ' A minimized form has no usable client size, so the notice keeps its default
                    ' location there.
                    If Not Frm.WindowState = FormWindowState.Minimized Then
                        Frm.mTunnelErrorMsg.Location = New Point((Frm.ClientRectangle.Width - Frm.mTunnelErrorMsg.Width) / 2, (Frm.ClientRectangle.Height - Frm.mTunnelErrorMsg.Height) / 2)
                    End If

                    Frm.mTunnelErrorMsg.Show()
                    Frm.mTunnelErrorMsg.BringToFront()

                    ' Disabling PanelCtl blocks input to the form's content while the notice sits
                    ' on top. RemoveTunnelErrorMsgFromForm re-enables it.
                    If Not Frm.PanelCtl Is Nothing Then
                        Frm.PanelCtl.Enabled = False
                    End If

                End If


            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("In mdiMain:ShowTunnelStateMsgForSnappedOutForms.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors ShowTunnelStateMsgForSnappedOutForms over the same floating documents and the same
    ''' type check. Forms that never received a notice are skipped inside
    ''' RemoveTunnelErrorMsgFromForm.
    ''' </summary>
    Private Sub HideTunnelStateMsgForSnappedOutForms()

        Try

            For iDocIdx As Integer = 0 To Me.TabView.FloatDocuments.Count - 1 Step 1
                Dim BaseDoc As DevExpress.XtraBars.Docking2010.Views.BaseDocument = Me.TabView.FloatDocuments(iDocIdx)

                If TypeOf BaseDoc.Control Is TelvaRen.TelvaRenMDIChildForm Then

                    Dim Frm As TelvaRen.TelvaRenMDIChildForm = CType(BaseDoc.Control, TelvaRen.TelvaRenMDIChildForm)
                    RemoveTunnelErrorMsgFromForm(Frm)
                End If

            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("In TelvaRenMDIChildForm:HideTunnelStateMsgForSnappedOutForms.", ex)
        End Try
    End Sub

    Private Sub RemoveTunnelErrorMsgFromForm(ByVal Frm As TelvaRen.TelvaRenMDIChildForm)

        If Not Frm.mTunnelErrorMsg Is Nothing Then

            ' PanelCtl is re-enabled only when a notice was present, matching the case where the
            ' show method disabled it.
            Frm.Controls.Remove(Frm.mTunnelErrorMsg)
            Frm.mTunnelErrorMsg.Close()
            Frm.mTunnelErrorMsg = Nothing
            If Not Frm.PanelCtl Is Nothing Then
                Frm.PanelCtl.Enabled = True
            End If

            Frm.Refresh()

        End If

    End Sub

#End Region


#Region "Other Methods..."

    ''' <summary>
    ''' Leaves GarreFenFrm.LastWirelessSID as "N/A" for a wired link, or else the SSID, "Not found",
    ''' or "Error: " plus the exception message.
    ''' </summary>
    Private Sub GetConnectionInfoForThisConnection()

        Dim tunnelLclIp As String
        Dim allClients As WlanClient
        Dim wiface As WlanClient.WlanInterface
        Dim networks As Wlan.WlanAvailableNetwork()
        Dim network As Wlan.WlanAvailableNetwork
        Dim sid As String

        Try

            ' The tunnel's local IP is stored for GarreFenFrm and used as the filter, so only the
            ' adapter carrying this tunnel decides wired or wireless.
            tunnelLclIp = Me.TunnelMgr.TunnelLocalIpAddress
            GarreFenFrm.LastUsedLocalIp = tunnelLclIp
            Me.mConnectedViaWifi = ConnectedViaWifi(tunnelLclIp)

            If Me.mConnectedViaWifi = False Then
                'client and server are talking through LAN.. tell the GarreFenFrm that the wirless SSID is not relevant to this connection
                GarreFenFrm.LastWirelessSID = "N/A"

            Else
                'client and server are talking wirelessly... identify the SSID
                'First init any SID flag until we have a real value
                GarreFenFrm.LastWirelessSID = "Not found"

                ' Enumerates WLAN interfaces through the NativeWifi wrapper. Adhoc profiles are
                ' included in each interface's available-network list.
                allClients = New WlanClient()
                For Each wiface In allClients.Interfaces
                    networks = wiface.GetAvailableNetworkList(Wlan.WlanGetAvailableNetworkFlags.IncludeAllAdhocProfiles)
                    For Each network In networks
                        ' The SSID arrives as bytes. It is decoded as ASCII, and NUL characters
                        ' are stripped so padding does not count toward the length check.
                        sid = Encoding.ASCII.GetString(network.dot11Ssid.SSID, 0, network.dot11Ssid.SSID.Length).Replace(Chr(0), "")
                        ' Only a network flagged as Connected with a non-empty SSID is accepted.
                        ' If none is found, "Not found" stays in place.
                        If sid.Length > 0 AndAlso ((network.flags And Wlan.WlanAvailableNetworkFlags.Connected) <> 0) Then
                            'this interface is connected... so this is the SSID determinant
                            'tell the GarreFenFrm the wirless SSID used for this connection
                            GarreFenFrm.LastWirelessSID = sid
                            ' Stops at the first connected SSID found across all interfaces.
                            ' Exiting inside Try skips any remaining interfaces.
                            Exit Sub
                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            ' Any failure, such as a missing WLAN service, is recorded in the SSID field instead
            ' of being raised.
            GarreFenFrm.LastWirelessSID = "Error: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Picks up-state, non-receive-only IPv4 adapters whose description or name contains WIRELESS,
    ''' WI-FI or WIFI, in any case. With an empty filter the result is True if any such adapter
    ''' exists. With a filter it is True only when a wireless adapter holds that exact IPv4 address.
    ''' </summary>
    Private Function ConnectedViaWifi(ByVal IpFilter As String) As Boolean

        Dim TestBrand As String

        ConnectedViaWifi = False
        For Each objInterface As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

            If objInterface.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up AndAlso objInterface.IsReceiveOnly = False AndAlso objInterface.Supports(System.Net.NetworkInformation.NetworkInterfaceComponent.IPv4) Then

                TestBrand = (objInterface.Description & ":" & objInterface.Name).ToUpper
                If TestBrand.Contains("WIRELESS") OrElse TestBrand.Contains("WI-FI") OrElse TestBrand.Contains("WIFI") Then

                    ConnectedViaWifi = True
                    ' When a filter is given, the True set just above is provisional. Only an
                    ' address match returns immediately.
                    If IpFilter.Length > 0 Then

                        Dim ipProps As System.Net.NetworkInformation.IPInterfaceProperties = objInterface.GetIPProperties
                        If ipProps Is Nothing = False Then
                            For Each ipinfo As System.Net.NetworkInformation.UnicastIPAddressInformation In ipProps.UnicastAddresses
                                If ipinfo.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                                    If ipinfo.Address.ToString = IpFilter Then
                                        Return True
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If

            End If

        Next

        If IpFilter.Length > 0 Then
            ConnectedViaWifi = False
        End If
    End Function

    ''' <summary>
    ''' Channel events arrive off the UI thread. Post queues the state change onto the WinForms
    ''' context and returns without waiting.
    ''' </summary>
    Private Sub NewDeliveryChannelState(ByVal ChannelConnectionState As SolvoVia.SolvoVia.ClientChannelManager.ConnectionState) Handles DeliveryChannel.OnChannelStateChanged

        Me.WinFormSyncContext.Post(Sub(state) DoDeliveryChannelReceiverStateChange(ChannelConnectionState), Nothing)

    End Sub

    ''' <summary>
    ''' The byte count is not passed on. The UI-thread handler reads the data itself after it has
    ''' been posted.
    ''' </summary>
    Private Sub DeliveryChannel_DataAvailable(ByVal BytesAvailable As Integer) Handles DeliveryChannel.OnDataAvailable

        Me.WinFormSyncContext.Post(New SendOrPostCallback(AddressOf oDeliveryComm_DataAvailable), Nothing)

    End Sub

    ''' <summary>
    ''' Runs once per session. It needs the grid downloaded and mSystemFirstCheckForUnsent still
    ''' True, and it clears that flag after counting. An early Exit Sub still runs the Finally
    ''' block, so the exiting message is logged without the matching entry message.
    ''' </summary>
    Private Sub CheckForUnsentEmailAndFaxes(ByVal delivGrid As ZalsaVio.DeliveryGrid)

        Dim unsentEmailRows As List(Of C1.Win.C1FlexGrid.Row)
        Dim unsentFaxRows As List(Of C1.Win.C1FlexGrid.Row)

        Dim waitingMailObj As Email
        Dim waitingMailRow As C1.Win.C1FlexGrid.Row

        Dim promptTest As Boolean
        Dim promtToSend As Boolean

        Try

            'GUI must be done loading 

            'Don't start any mail sending during this initial system startup process.  That will be done at later point.
            If delivGrid.DownLoaded = False Or mSystemFirstCheckForUnsent = False Then Exit Sub

            ' Logs entry only after both guards have passed.
            ErrorLogger("CheckForUnsentEmail")

            'Get a list of unsent email rows in the client's inbox.
            promtToSend = True
            ' Passing True restyles every unsent mail and fax row with csEmailFaxNotSent before
            ' the user is asked anything.
            unsentEmailRows = GetUnsentServerRows(delivGrid, ServerSendType.Mail, promtToSend)
            unsentFaxRows = GetUnsentServerRows(delivGrid, ServerSendType.Fax, promtToSend)


            If unsentEmailRows.Count > 0 Then GarreFenDlg.LogMessage("ZalsaVioExe : MdiMain.CheckForUnsentEmailAndFaxes() : found " & unsentEmailRows.Count & " unsent server mail")
            If unsentFaxRows.Count > 0 Then GarreFenDlg.LogMessage("ZalsaVioExe : MdiMain.CheckForUnsentEmailAndFaxes() : found " & unsentFaxRows.Count & " unsent faxes")


            ' Cleared before prompting, so a decline or an exception later on still prevents a
            ' second startup check.
            mSystemFirstCheckForUnsent = False

            'Just send one mail message... and the rest of the Queque will happen later...
            If unsentEmailRows.Count > 0 Then

                ' The prompt wording depends on which kinds were found. When neither kind is
                ' found, promptTest stays False and nothing is sent.
                If unsentFaxRows.Count > 0 Then
                    promptTest = PromptUserToSendRemainingUnsentServerMail("Unsent Mail And Fax Messages were found. Would you like to try and resend them now?")
                Else
                    'Ask user if they want to send
                    promptTest = PromptUserToSendRemainingUnsentServerMail("Unsent Mail Messages were found. Would you like to try and resend them now?")
                End If
            ElseIf unsentFaxRows.Count > 0 Then
                'Ask user if they want to send
                promptTest = PromptUserToSendRemainingUnsentServerMail("Unsent Fax Messages were found. Would you like to try and resend them now?")
            End If

            If promptTest = True Then

                'Create a mail object needed to send emails...

                If unsentEmailRows.Count > 0 Then
                    ' Only the first unsent mail row is sent here, as UserRetry. The rest of the
                    ' queue is not sent from this method.
                    waitingMailRow = unsentEmailRows(0)
                    waitingMailObj = PrepareMailFromExistingRequest(delivGrid, waitingMailRow)
                    waitingMailObj.DeliveryGridName = delivGrid.Name

                    'Send the one mail message
                    If MailSendManager.RunawayState = False Then MailSendManager.SendMail(waitingMailObj, New MailSendManager.SendMailCompleteCallback(AddressOf SendMailComplete_Callback), MailSendType.UserRetry)

                End If

                ' Faxes are handed to SendUnsentFaxes for the grid, independently of the mail
                ' branch and of MailSendManager's runaway state.
                If unsentFaxRows.Count > 0 Then SendUnsentFaxes(delivGrid)

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CheckForUnsentEmailAndFaxes.", ex)

        Finally
            ErrorLogger("CheckForUnsentEmailAndFaxes (Exiting)")
        End Try
    End Sub

    ''' <summary>
    ''' Collects non-header rows that are downloaded and not yet flagged ClientSent. The type letter
    ''' must be "E" for mail or "F" for fax, compared case-insensitively. Rows come back in grid
    ''' order, so index 0 is the topmost unsent row.
    ''' </summary>
    Private Function GetUnsentServerRows(ByVal delivGrid As DeliveryGrid, ByVal sendType As ServerSendType, Optional ByVal markAsUnsent As Boolean = False) As List(Of C1.Win.C1FlexGrid.Row)

        Dim rfiInfo As RowFileInfo
        Dim unsentServerRows As New List(Of C1.Win.C1FlexGrid.Row)

        For Each gridRow As C1.Win.C1FlexGrid.Row In delivGrid.Rows

            ' Rows below Rows.Fixed are header rows and carry no file info.
            If gridRow.Index >= delivGrid.Rows.Fixed Then
                rfiInfo = delivGrid.GetFileInfo(gridRow)

                If rfiInfo.DownLoaded And rfiInfo.ClientSentFlag = False Then
                    Dim rowType As String = rfiInfo.Type.ToUpper()

                    If (sendType = ServerSendType.Mail And rowType = "E") Or (sendType = ServerSendType.Fax And rowType = "F") Then

                        'Mark the row style to Illustrate the unsend state...
                        If markAsUnsent = True Then
                            ' The style applied comes from grdInbox, whichever grid is passed in.
                            gridRow.Style = grdInbox.csEmailFaxNotSent
                            GarreFenDlg.LogMessage("ZalsaVioExe : MdiMain.GetUnsentServerRows() : Found an unsent gridrow in the inbox to be Emailed (FileName: " & rfiInfo.FileName & ", Sequence Number: " & rfiInfo.SeqNo & "). Updating the row style to illustrate the unsent state")
                        Else
                            GarreFenDlg.LogMessage("ZalsaVioExe : MdiMain.GetUnsentServerRows() : Found an unsent gridrow in the inbox to be Emailed (FileName: " & rfiInfo.FileName & ", Sequence Number: " & rfiInfo.SeqNo & ")")

                        End If

                        'Save row to be returned.
                        unsentServerRows.Add(gridRow)
                    End If
                End If

            End If

        Next gridRow

        GetUnsentServerRows = unsentServerRows

    End Function

    ''' <summary>
    ''' User mail is recognised by the row style csEmailPending, not by a sent flag. Type "I" or "E"
    ''' qualifies, and the row must be downloaded.
    ''' </summary>
    Private Function GetUnsentUserMailRows(ByVal delivGrid As DeliveryGrid) As List(Of C1.Win.C1FlexGrid.Row)

        Dim rfiInfo As RowFileInfo
        Dim unsentUserMailRows As New List(Of C1.Win.C1FlexGrid.Row)

        For Each gridRow As C1.Win.C1FlexGrid.Row In delivGrid.Rows

            If gridRow.Index >= delivGrid.Rows.Fixed Then
                rfiInfo = delivGrid.GetFileInfo(gridRow)

                If rfiInfo.DownLoaded Then
                    Dim rowType As String = rfiInfo.Type.ToUpper()

                    ' Styles are compared by name, so a row restyled to csEmailFaxNotSent no
                    ' longer counts as user mail here.
                    If (rowType = "I" Or rowType = "E") AndAlso gridRow.Style.Name = delivGrid.csEmailPending.Name Then
                        unsentUserMailRows.Add(gridRow)
                    End If
                End If

            End If

        Next gridRow

        GetUnsentUserMailRows = unsentUserMailRows

    End Function

    ''' <summary>
    ''' Returns True for downloaded rows of type "I" or "E" and False otherwise, because the Boolean
    ''' result defaults to False. The grid and row arguments are not read.
    ''' </summary>
    Private Function IsUnsentUserMail(ByVal delivGrid As DeliveryGrid, ByVal grdRow As C1.Win.C1FlexGrid.Row, ByVal rfi As RowFileInfo) As Boolean

        Dim rowType As String

        If rfi.DownLoaded Then
            rowType = rfi.Type.ToUpper()

            If (rowType = "I" Or rowType = "E") AndAlso rfi.DownLoaded = True Then
                IsUnsentUserMail = True
            End If

        End If

    End Function

    ''' <summary>
    ''' Sends at most one message per call. Pending user mail in the given grid comes first. Only
    ''' when there is none, and the grid is named GRDINBOX in any case, is unsent server mail
    ''' considered.
    ''' </summary>
    Private Sub SendNextUnsentMail(ByVal lastSentMailType As MailType, ByVal delivGrid As ZalsaVio.DeliveryGrid)

        Dim mail As Email = Nothing

        Dim nextGridRow As C1.Win.C1FlexGrid.Row

        'First, priority is sending any unsent user mail..  Users want to always have their most recent message go out first.
        Dim unsentUserMailRows As List(Of C1.Win.C1FlexGrid.Row)

        Dim logID As String = "(Email) - ZalsaVioExe MdiMain.SendNextUnsentMail()"

        ' Recomputed on every call from the current row styles, so each message sent changes what
        ' the next call finds.
        unsentUserMailRows = GetUnsentUserMailRows(delivGrid)

        If unsentUserMailRows.Count > 0 Then

            GarreFenDlg.LogMessage(logID & " : found " & unsentUserMailRows.Count & " unsent User Rows in " & delivGrid.Name & " to be sent.")

            'Sequence number assistance...
            nextGridRow = unsentUserMailRows(0)
            mail = PrepareMailFromExistingRequest(delivGrid, nextGridRow)
            mail.DeliveryGridName = delivGrid.Name

        ElseIf delivGrid.Name.ToUpper = "GRDINBOX" Then

            ' Rows are not restyled on this path, unlike the startup check.
            Dim unsentServerRows As List(Of C1.Win.C1FlexGrid.Row) = GetUnsentServerRows(delivGrid, ServerSendType.Mail, False)

            If unsentServerRows.Count > 0 Then

                GarreFenDlg.LogMessage(logID & " : found " & unsentServerRows.Count & " unsent Server Rows in " & delivGrid.Name & " to be sent.")

                ' After no previous mail or after a user message, the user must confirm before
                ' server mail goes out. After any other mail type the next server row is sent
                ' without asking.
                Select Case lastSentMailType
                    Case MailType.None, MailType.User
                        Dim promptTest As String
                        Dim promtToSend As Boolean
                        promptTest = "Additional Unsent Email was found in your Inbox. Do you want to send it now?"
                        promtToSend = PromptUserToSendRemainingUnsentServerMail(promptTest)
                        If promtToSend = True Then
                            nextGridRow = unsentServerRows(0)
                            mail = PrepareMailFromExistingRequest(delivGrid, nextGridRow)
                            mail.DeliveryGridName = delivGrid.Name
                        End If

                    Case Else

                        'not none User... so send it.
                        nextGridRow = unsentServerRows(0)
                        mail = PrepareMailFromExistingRequest(delivGrid, nextGridRow)
                        mail.DeliveryGridName = delivGrid.Name

                End Select

            End If
        End If

        'Send the one mail message
        If Not mail Is Nothing AndAlso MailSendManager.RunawayState = False Then

            ' nextGridRow is always set whenever mail is not Nothing, because both are assigned
            ' together in every branch above.
            Dim rfiInfo As RowFileInfo

            'if the last mail was succeessfully sent by this client. the client SentFlag would be True in the RowFileInfo...
            rfiInfo = delivGrid.GetFileInfo(nextGridRow)

            ' A row whose ClientSentFlag is already True is sent as KeepTrying; otherwise it is
            ' sent as UserRetry. Both use SendMailComplete_Callback.
            If rfiInfo.ClientSentFlag = True Then
                MailSendManager.SendMail(mail, New MailSendManager.SendMailCompleteCallback(AddressOf SendMailComplete_Callback), MailSendType.KeepTrying)
            Else
                MailSendManager.SendMail(mail, New MailSendManager.SendMailCompleteCallback(AddressOf SendMailComplete_Callback), MailSendType.UserRetry)
            End If

        End If
    End Sub

#End Region

End Class

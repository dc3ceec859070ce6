' Handles part of the main window's exchange with a server: it answers a password request, reacts
' to a menu option finishing or being stopped by the server, and sends the sign-on reply. Outgoing
' replies are built as text fields joined by Chr(255), turned into bytes by ByteConvOut and passed
' to SendBytesToServer. Done and stop commands look up the shared mRequestedAndRunningMenuOpts
' collection by option name and integer key, then update or remove the entry before the wait
' spinner is reconsidered. Each command handler catches its own exceptions and reports them
' through ShowError, so a malformed command never leaves the handler.
Imports Draderex.Utils
Imports System.Net.Sockets
Imports SoltaVel
Imports C1.C1Excel
Imports MileVan
Imports System.Data
Imports IMainInterface.ComponentInterfaces.GeneralUtilities
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports TelvaRen
Imports System.Data.SqlClient
Imports DevComponents.DotNetBar
Imports System.Net.NetworkInformation
Imports System.Collections.Generic
Imports DevComponents.DotNetBar.Keyboard
Imports DevComponents.DotNetBar.Controls
Imports DalraNex
Imports PelteRel
Imports DevExpress.XtraBars
Partial Public Class mdiMain
    Inherits DalreLix.DalreLix
    Private Const WM_CLOSE As Integer = &H10

    ''' <summary>
    ''' Shows a modal password prompt built from the server's parameters and sends the outcome back.
    ''' The prompt is stored in a field for the duration of the call and released in Finally, on
    ''' success or on error.
    ''' </summary>
    Private Sub ProcessServersPasswordCommand(ByVal CmdParams() As String)
        Try
            ResetTypeAhead()
            Me.mPasswordPromptFormForMenuOptsThatRequireAPassword = New Password(CmdParams)
            Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.StartPosition = FormStartPosition.CenterParent
            If Me.oConn IsNot Nothing Then
                If Me.oConn.Company.Length > 0 Then Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.Text = Me.oConn.Company & " [Password Required]"
            End If

            ErrorLogger("Showing Password Dialog...")
            ' The wait spinner is hidden before the modal dialog opens, so it is not showing while
            ' the user types.
            HideProgressBarClientForServerProcess()
            Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.ShowDialog(Me)
            Dim canceledYorN As String
            ' Any result other than OK, including closing the window, counts as a cancel and
            ' clears the status text.
            If Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.DialogResult = DialogResult.OK Then
                canceledYorN = "N"
            Else
                canceledYorN = "Y"
                Me.StatusBarMdiMain1.StatusText = ""
            End If
            ErrorLogger("Password Dialog closed - canceledYorN=" & canceledYorN)
            Dim oOut As New ByteConvOut
            ' The reply carries five fields in order: tag, the prompt's token, password, new
            ' password and the Y/N cancel flag, ending with a null character. The text boxes are
            ' still read on a cancel.
            Dim bites() As Byte = oOut.ProcessBytes("PasswordRet" & Chr(255) & Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.draderexToken & Chr(255) & Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.txtPassword.Text & Chr(255) & Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.txtNewPW.Text & Chr(255) & canceledYorN & vbNullChar, "N")
            SendBytesToServer(bites)
        Catch ex As Exception
            ShowError("An error occurred displaying the password dialog.", ex)
        Finally
            Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.Close()
            Me.mPasswordPromptFormForMenuOptsThatRequireAPassword.Dispose()
            Me.mPasswordPromptFormForMenuOptsThatRequireAPassword = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Handles the server's notice that a menu option finished: it logs the notice, records the
    ''' option in the command bar drop-down, drops it from the running list, and may show the
    ''' server's message text.
    ''' </summary>
    Private Sub ProcessServersDoneCommand(ByVal pCommands() As String)
        Try
            Dim mCurrentMenuOption As String = pCommands(1)
            Dim Lines() As String
            Draderex.Utils.GarreFenDlg.LogMessage("Done - " & mCurrentMenuOption)

            ' The menu row is split on FIELD_SEP. Field 0 is the menu option and field 1 is an
            ' integer key for the lookup. For example "OPT" & FIELD_SEP & "5" & FIELD_SEP & "X" finds
            ' ("OPT", 5). Fewer than 3 fields ends the command with a message and changes nothing.
            Lines = mCurrentMenuOption.Split(FIELD_SEP)
            Dim currentMenuOptionAndMod As RequestedAndRunningMenuOptsInfo
            If Lines.Length >= 3 Then
                ' A non-numeric second field makes Convert.ToInt32 throw, which is caught below
                ' and shown as a client error.
                currentMenuOptionAndMod = Me.mRequestedAndRunningMenuOpts(Lines(0), Convert.ToInt32(Lines(1)))
                mTypeAhead.StopQueue(True, IntPtr.Zero, Nothing)
            Else
                XtraMessageBox.Show(Me, "The Done Command's menu row length was too short.", "Missing Argument", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            If currentMenuOptionAndMod Is Nothing Then
                ' No matching entry means nothing to record, but the spinner is still checked so
                ' it does not stay up.
                HideProgressBarClientForServerProcessIfNotNeeded()
                Return
            End If
            Dim sModuleDescription As String = FindMenuOptionModDescription(currentMenuOptionAndMod.MenuOption)
            If sModuleDescription Is Nothing Then sModuleDescription = String.Empty
            AddToCommandBarDropDown(currentMenuOptionAndMod.MenuOption, sModuleDescription)
            ' The entry is removed before the spinner check, so the finished option no longer
            ' counts toward keeping it visible.
            Me.mRequestedAndRunningMenuOpts.Remove(currentMenuOptionAndMod)
            HideProgressBarClientForServerProcessIfNotNeeded()

            If pCommands.Length > 2 AndAlso pCommands(1).Length > 0 Then
                ' The message is shown unless the app runs under debug, the option is PCDEBUGON
                ' and field 1 starts with PCDEBUGON; in that one case control jumps past the
                ' message.
                If Not modMain.bRunningUnderDebug OrElse currentMenuOptionAndMod.MenuOption <> "PCDEBUGON" Then
                Else
                    If pCommands(1).StartsWith("PCDEBUGON") Then
                        GoTo leaveHere
                    End If
                End If
                XtraMessageBox.Show(Me, currentMenuOptionAndMod.MenuOption & vbCrLf & pCommands(2), "Ams Message", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
leaveHere:
        Catch ex As Exception
            ShowError("Client Error in mdiMain:DoneCommand", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Counts the entries whose Running flag is False and hides the spinner and clears the status
    ''' text only when that count is zero. An empty collection gives zero, so the spinner is hidden.
    ''' </summary>
    Private Sub HideProgressBarClientForServerProcessIfNotNeeded()
        Try
            Dim NumModsRunning As Integer
            For Each onemenuoption As RequestedAndRunningMenuOptsInfo In Me.mRequestedAndRunningMenuOpts
                If Not onemenuoption.Running Then
                    NumModsRunning += 1
                End If
            Next
            If NumModsRunning = 0 Then
                HideProgressBarClientForServerProcess()
                Me.StatusBarMdiMain1.StatusText = ""
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:HideProgressBarClientForServerProcessIfNotNeeded", ex)
        End Try
    End Sub

    Private Sub HideProgressBarClientForServerProcess()
        Try
            PleaseWaitSpinner.PleaseWaitSpinner.Hide()
        Catch ex As Exception
            ShowError("Client Error in mdiMain:HideProgressBarClientForServerProcess", ex)
        End Try
    End Sub

    ' Gets the Physical address for the network interface associated with provided IP
    ' Gets the first MAC address if not found
    Private Function GetMacForLocalIp(ByVal LocalIp As String) As String

        Dim _macAddress As String = ""
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If nic.OperationalStatus = OperationalStatus.Up AndAlso Not nic.IsReceiveOnly Then
                If nic.Supports(NetworkInterfaceComponent.IPv4) Then
                    Dim ipIfaceProps As IPInterfaceProperties = nic.GetIPProperties()
                    If Not ipIfaceProps Is Nothing Then
                        ' get the mac address for the NIC that is associated with the Tunnel Local IP Address
                        Dim addrInfo As UnicastIPAddressInformation
                        For Each addrInfo In ipIfaceProps.UnicastAddresses
                            If addrInfo.Address.ToString = LocalIp Then
                                _macAddress = nic.GetPhysicalAddress().ToString()
                            End If
                        Next
                        ' get the first mac address if the NIC for the Tunnel local IP is not found
                    End If
                    If _macAddress.Length = 0 Then
                        _macAddress = nic.GetPhysicalAddress().ToString()
                    End If
                End If
            End If
        Next
        Return _macAddress
    End Function


    ''' <summary>
    ''' Builds and sends the sign-on reply with the user's credentials, paths, interface versions
    ''' and installed framework versions, and starts timing the sign-on event.
    ''' </summary>
    Private Sub SendSignOnRetToServer()
        Try
            If modMain.traceApp Then GarreFenDlg.LogMessage("In mdiMain:SignOnRet")
            Dim oOut As New ByteConvOut
            Dim versionInterfaces As String = ""
            Dim cobolRuntimeVersion As String = "unknown"
            ' The waiting flag is set before the connection check, so it is already True if the
            ' check throws.
            Me.mWaitingForSignOn = True
            oOut.TraceEnabled = modMain.traceApp
            GarreFenDlg.LogMessage("SignOnRet")
            versionInterfaces = Me.mVersionInterfaces.VersionInterfaceToServer
            ' A missing connection or empty user id aborts before anything is sent; the exception
            ' goes to ShowError.
            If Me.oConn Is Nothing OrElse Me.oConn.UserID Is Nothing OrElse Me.oConn.UserID.Length = 0 Then
                Throw New Exception("Connection object or user id is invalid! (SignonRet)")
            End If
            Dim frv As New Draderex.Utils.FrameworkVersion
            Dim frvStr As String = ""
            ' The three framework checks build a comma-joined list with no leading comma; client
            ' and full 4.0 entries get "c" and "f" prefixes. If all three return a, b and c the
            ' list is "a,cb,fc"; if only the full check returns c it is "fc".
            Dim frvLoc As String = frv.Netfx20Installed
            If frvLoc.Length > 0 Then
                If frvStr.Length > 0 Then frvStr = frvStr & ","
                frvStr &= frvLoc
            End If
            frvLoc = frv.Netfx40ClientInstalled
            If frvLoc.Length > 0 Then
                If frvStr.Length > 0 Then frvStr = frvStr & ","
                frvStr &= "c" & frvLoc
            End If
            frvLoc = frv.Netfx40FullInstalled
            If frvLoc.Length > 0 Then
                If frvStr.Length > 0 Then frvStr = frvStr & ","
                frvStr &= "f" & frvLoc
            End If
            cobolRuntimeVersion = Draderex.Utils.FujitsuCobol.GetCobolRuntimeVersion
            GarreFenDlg.LogMessage("Sending SignonRet - Workstation IP: " & Me.TunnelMgr.TunnelLocalIpAddress & ", Server: " & Me.TunnelMgr.TunnelRemoteIpAddress & ", User: " & Me.oConn.UserID & ", Company: " & Me.oConn.Company & ", Abandon: " & Me.mTerminatePriorSession)

            ' The fields are positional, split by Chr(255), so adding or moving one shifts every
            ' later field. cobolRuntimeVersion stays "unknown" only if the runtime lookup throws, in which case
            ' nothing is sent.
            Dim bites() As Byte = oOut.ProcessBytes("SignonRet" & Chr(255) & Me.oConn.UserID & Chr(255) _
            & Me.oConn.Password & Chr(255) _
            & Me.oConn.Company & Chr(255) _
            & Me.oConn.MacAddress & Chr(255) _
            & Me.oEnv.DataSourcePath & Chr(255) _
            & Me.oEnv.InboxPath & Chr(255) _
            & versionInterfaces & Chr(255) _
            & Me.mTerminatePriorSession & Chr(255) _
            & Me.oConn.NewPassword & Chr(255) _
            & frvStr & Chr(255) _
            & cobolRuntimeVersion, "N")
            ' The start time is recorded just before the bytes are sent, so the timing covers the
            ' server's handling of the sign-on.
            Me.mSignonEvent.StartTime = cUtils.GetDateTime
            Me.mSignonEvent.EventName = "Establish session with server"
            SendBytesToServer(bites)


            oOut = Nothing
        Catch ex As Exception
            ShowError("Client Error in mdiMain:SignOnRet", ex)
        Finally
            If modMain.traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:SignOnRet")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the server stopping a menu option: it warns the user, marks the matching entry as
    ''' not running and shuts the module down.
    ''' </summary>
    Private Sub MenuOptionSysStop(ByVal pcommands() As String)
        Try
            ' pcommands(2) holds the same FIELD_SEP row as the Done command. An empty row is
            ' rejected.
            If pcommands(2).Length > 0 Then
                GarreFenDlg.LogMessage("mdiMain:MenuOptionSysStop " & pcommands(2))
                XtraMessageBox.Show(Me, "Menu option " & pcommands(2) & " is being terminated by the server.", "Server is killing one of your selections", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Unlike the Done command, which accepts three or more fields, the entry is
                ' updated only when there are exactly three fields.
                Dim Lines() As String = pcommands(2).Split(FIELD_SEP)
                If Lines.Length = 3 Then
                    Dim currentMenuOptionAndMod As RequestedAndRunningMenuOptsInfo
                    currentMenuOptionAndMod = Me.mRequestedAndRunningMenuOpts(Lines(0), Convert.ToInt32(Lines(1)))
                    If currentMenuOptionAndMod IsNot Nothing Then currentMenuOptionAndMod.Running = False
                End If
                ' This runs whatever the field count; with fewer than three fields Lines(2) throws
                ' and the error is shown through ShowError, and a non-numeric third field fails
                ' the same way.
                ShutDownModule(Lines(0), True, Convert.ToInt32(Lines(2)))
            Else
                XtraMessageBox.Show(Me, "Invalid SysStop command from the server. The arguments length was too short!", "Bad Arg Length", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:MenuOptionSysStop", ex)
        Finally
        End Try
    End Sub

End Class

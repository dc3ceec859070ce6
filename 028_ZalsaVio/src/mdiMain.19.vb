Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraBars.Docking2010.Views
Imports MileVan
Imports TelvaRen
Imports IMainInterface
Imports SolvoVia.SolvoVia
Imports DalraNex
Imports Draderex.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

Imports FenvoZa.Messaging
Imports Pervasive.Data.SqlClient

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "Client Side Executables Handled Locally"

#End Region

#Region "Tunneling Variables Declarations"

#End Region

    'These Variables are used in this app to identify each remote server Menu Option (screen)

    Private Function IsMenuOptionLoaded_BringItForward(menuOption As String) As Boolean
        Try
            Call GarreFenDlg.LogMessage("IsMenuOptionLoaded_BringItForward - " + menuOption)

            If mUserDisconnected = True Then
                Return False
            ElseIf menuOption.Length = 0 Then
                Return False
            End If

            If (mcolClientForServerProcesss Is Nothing) Then
                Return False
            End If

            Dim findMenuOptions As Integer
            Dim findMenuOptionReversed As String
            Dim crntClientForServerProcess As ClientForServerProcess = Nothing
            findMenuOptions = menuOption.LastIndexOf(".")
            If findMenuOptions > -1 Then
                findMenuOptionReversed = menuOption.Substring(findMenuOptions + 1) + "." + menuOption.Substring(0, findMenuOptions)
            End If
            crntClientForServerProcess = mcolClientForServerProcesss.Item(menuOption)
            If mcolClientForServerProcesss.Item(menuOption) Is Nothing Then
                crntClientForServerProcess = mcolClientForServerProcesss.Item(findMenuOptionReversed)
            End If

            If crntClientForServerProcess Is Nothing And mFlatMenu Then
                'try looking in list of opened processes
                For Each checkClientForServerProcess As ClientForServerProcess In mcolClientForServerProcesss
                    If checkClientForServerProcess.MenuOption.EndsWith(menuOption) Then
                        crntClientForServerProcess = checkClientForServerProcess
                        Exit For
                    End If
                Next ' clsClientForServerProcess
            End If

            If crntClientForServerProcess Is Nothing Then
                'Menu Option is currently not loaded but is it in the process of loading?
                For Each CrntReqAndRunningRec As RequestedAndRunningMenuOptsInfo In mRequestedAndRunningMenuOpts
                    If CrntReqAndRunningRec.MenuOption = menuOption Then
                        Return True
                    ElseIf mFlatMenu = True AndAlso CrntReqAndRunningRec.MenuOption.EndsWith(menuOption) = True Then
                        Return True
                    End If
                Next
                Return False
            End If

            If crntClientForServerProcess.FinishedLoading = True AndAlso crntClientForServerProcess.Closing = False Then
                If mFlatMenu = False Then
                    'first highlight necessary parent nodes and then highlight crnt menu option on tree
                    HighlightMenuOptNode(tvMenu.Nodes, menuOption)
                    Call HighlightParentNode()
                Else
                    HighlightFlatMenuNodes(menuOption)
                End If

                'Make sure that the latest typehead buffer does not have any commands that will alter the crntcommand
                Call ResetTypeAhead()
                mCrntClientForServerProcess = crntClientForServerProcess

                Try
                    If mCrntClientForServerProcess.HasFatalError = False AndAlso
                        mCrntClientForServerProcess.Closing = False AndAlso
                        Not mCrntClientForServerProcess.MainForm Is Nothing AndAlso
                        mCrntClientForServerProcess.MainForm.IsDisposed = False AndAlso
                        mCrntClientForServerProcess.MainForm.Visible = True Then

                        Dim formToActivate As TelvaRenMDIChildForm = mCrntClientForServerProcess.MainForm

                        If formToActivate.WindowState = FormWindowState.Minimized Then
                            formToActivate.WindowState = FormWindowState.Normal
                        End If

                        TabView.ActivateDocument(formToActivate)
                    End If


                Catch ex As Exception
                    SendErrorToMenuProcessorOnServer("Screen", "An error occurred attempting to activate '" + mCrntClientForServerProcess.MenuOption + "'.", mCrntClientForServerProcess.MenuOption & ChrW(28) & mCrntClientForServerProcess.Token & ChrW(28) & mCrntClientForServerProcess.PortNumber)
                    ShowError("An error occurred attempting to activate " + mCrntClientForServerProcess.MenuOption + ".", ex)
                    Return False
                End Try
                Return True
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:IsMenuOptionLoaded_BringItForward", ex)
        Finally
            If traceApp = True Then
                Call GarreFenDlg.LogMessage("Leave mdiMain:IsMenuOptionLoaded_BringItForward. Returning " + CStr(IsMenuOptionLoaded_BringItForward))
            End If
        End Try
    End Function
    Private Sub ShowErrorTest()
        ErrorLogger("testing thread id " + Thread.CurrentThread.ManagedThreadId.ToString() + ", time " + cUtils.GetDateTime.ToString())
    End Sub
    ' Main data from server received
    Private Sub MenuChannel_DataAvailable(BytesAvailable As Integer) Handles MenuChannel.OnDataAvailable
        WinFormSyncContext.Post(AddressOf ReadBytes, Nothing)
    End Sub
    Private Sub ReadBytes()
        Try
            If traceApp = True Then
                Call GarreFenDlg.LogMessage("In mdiMain:ReadBytes")
            End If


            If MenuChannel Is Nothing = False Then
                Dim inBytes() As Byte
                Dim inBytesNoTagOrSize() As Byte
                Dim allMessagesProcessed As Boolean
                inBytes = MenuChannel.GetMessageFromQueue
                Do Until inBytes Is Nothing
                    ' Need to pull off  the tag & size bytes at the start of the inBytes buffer
                    ReDim inBytesNoTagOrSize(inBytes.Length - 1 - 2)
                    Array.Copy(inBytes, 2, inBytesNoTagOrSize, 0, inBytes.Length - 2)
                    allMessagesProcessed = oByteConv.ProcessBytes(inBytesNoTagOrSize, inBytesNoTagOrSize.Length)

                    If MenuChannel Is Nothing = True Then
                        inBytes = Nothing
                    Else
                        inBytes = MenuChannel.GetMessageFromQueue
                    End If
                Loop
            Else
                Throw New Exception("In ReadBytes however the Channel to the menu processor is not available.")
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:ReadBytes", ex)
        Finally
            If traceApp = True Then
                Call GarreFenDlg.LogMessage("Leave mdiMain:ReadBytes")
            End If
            If Not MenuChannel Is Nothing AndAlso MenuChannel.ChannelConnectionState = ClientChannelManager.ConnectionState.Connected Then
                MenuChannel.DataavailableNotificationOption = ClientChannelManager.DataavailableNotificationOptions.Trappable_Event
            End If
        End Try
    End Sub
    Public Sub ProcessCommandFromServersMenuProcess(ByVal commandParams() As String)
        Dim [paramArray](0) As Object
        Dim crntCommand As String
        Try
            If traceApp = True Then
                Call GarreFenDlg.LogMessage("In mdiMain:ProcessCommandFromServersMenuProcess")
            End If

            [paramArray](0) = commandParams
            crntCommand = commandParams(0).ToUpper

            Select Case crntCommand
                Case "SIGNON"
                    ProcessServersSignOnCommand(commandParams)
                Case "STARTDELIVERY"
                    ProcessServersStartDeliveryCommand(commandParams)
                Case "CLEARMENU"
                Case "STARTMENUOPT"
                    Call ProcessServersStartMenuOptCommand(commandParams)
                Case "SHUTDOWN"
                    'not yet completly implemented by server
                    GarreFenDlg.LogMessage("Received Server's ShutDown command")
                Case "ERROR"
                    ProcessServersErrorCommand(commandParams)
                Case "DONE"
                    Call ProcessServersDoneCommand(commandParams)
                Case "PASSWORD"
                    ProcessServersPasswordCommand(commandParams)
                Case "STATUS"
                    Call ProcessServersStatusCommand()
                Case Else
                    SendErrorToMenuProcessorOnServer("UnknownCommand", "An unknown command '" + commandParams(0) + "' was found in mdiMain:ProcessCommandFromServersMenuProcess", "")
            End Select
        Catch ex As Exception
            ShowError("Client Error in mdiMain:ProcessCommandFromServersMenuProcess", ex)
        Finally
            If traceApp = True Then
                Call GarreFenDlg.LogMessage("Leave mdiMain:ProcessCommandFromServersMenuProcess")
            End If
        End Try
    End Sub
    Private Sub ProcessServersSignOnCommand(ByVal pCommandParams() As String)
        Try
            If traceApp = True Then
                Call GarreFenDlg.LogMessage("In mdiMain:SignOn")
            End If
            If mApplicationIsClosingDown = True Then Exit Sub
            If mFrmConnecting.Cancelled = True Then
                Call CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
                Exit Sub
            End If

            Call cUtils.UpdateLastUserActiveDateAndTime()
            mSentExitRetToMenuSystem = False
            UpdateConnectingStatus("Sending signon information to server.")
            oEnv = New cEnvironment
            cEnvironment.currentEnvironmentSettings = oEnv
            mReceivedSignonCmd = True
            mUserSignedIn = False
            If oConn Is Nothing = False Then
                oConn.Connected = False
            End If

            If oConn Is Nothing = False Then
                oConn.MacAddress = Me.GetMacForLocalIp(TunnelMgr.TunnelLocalIpAddress)
                GarreFenFrm.LastUsedLocalIp = TunnelMgr.TunnelLocalIpAddress

                Call Me.GetConnectionInfoForThisConnection()
            End If
            mVersionInterfaces = New VersionInterfaces

            If pCommandParams.Length >= 3 AndAlso pCommandParams(2).Length > 0 Then
                Dim crntAMSAgentAssemblyVersionInfo As String
                Dim crntInterfaceVersion As String
                Dim oAssembly As Reflection.Assembly = Nothing

                crntInterfaceVersion = "20041207"
                oAssembly = Reflection.Assembly.LoadFile(appsPath.Directory + "\MileVan.dll")
                If oAssembly Is Nothing = False Then
                    Dim assemblyNameArray As String()
                    assemblyNameArray = oAssembly.FullName.Split(","c)
                    crntAMSAgentAssemblyVersionInfo = assemblyNameArray(1)
                End If
                If crntAMSAgentAssemblyVersionInfo.EndsWith("1.0.0.0") Then 'Is it a copy of one of our own development versions?
                    crntInterfaceVersion = "20041207"
                Else
                    crntInterfaceVersion = "20050214"
                End If

                With mVersionInterfaces
                    .Add(InterfaceName.OnLinePrint, "20050621", "PreRelease Version")
                    .Add(InterfaceName.PrintServer, "20160101", Application.ProductVersion)
                    .Add(InterfaceName.Delivery, "20101104", "PreRelease Version")
                    .Add(InterfaceName.AgentServer, "20160101", "PreRelease Version")
                    .Add(InterfaceName.IndexNetGetDocProc, "20060704", "PreRelease Version")
                    .Add(InterfaceName.MileVan, crntInterfaceVersion, "PreRelease Version")
                End With

                With mVersionInterfaces
                    .ServerToVersionInterface(pCommandParams(2))
                End With
            End If

            mUserAbandonedSession = False

            If pCommandParams(1) Is Nothing = False Then
                mServerName = pCommandParams(1)
                oConn.ServerName = mServerName
                oConn.InboxPath = appsPath.Directory + "\Users\" + oConn.UserID + "\" + oConn.ServerName + "\" + oConn.Company + "\Inbox"
            End If
            oEnv.DataSourcePath = appsPath.Directory + "\Users\" + oConn.UserID + "\" + mServerName + "\" + oConn.Company + "\DataSource"
            oEnv.InboxPath = appsPath.Directory + "\Users\" + oConn.UserID + "\" + mServerName + "\" + oConn.Company + "\Inbox"
            oAgentProxyServer = New AgentProxyServer
            oAgentProxyServer.ServerIPAddress = "127.0.0.1"

            SendSignOnRetToServer()

        Catch ex As Exception
            ShowError("Client Error in mdiMain:SignOn", ex)
        Finally
            If traceApp = True Then
                Call GarreFenDlg.LogMessage("Leave mdiMain:SignOn")
            End If
        End Try
    End Sub
    Private Sub ProcessServersStartDeliveryCommand(ByVal cmdParams() As String)
        Try

            Call GarreFenDlg.LogMessage("In mdiMain:ProcessServersStartDeliveryCommand")

            If mSentExitRetToMenuSystem = True Or mUserDisconnected = True Then
                Exit Sub
            End If

            If mFrmConnecting.Cancelled = True Then
                Call CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
                Exit Sub
            End If


            'Store the connected start time
            mConnectionInfo.SetPropertySheetItem(ConnectionInformation.PropertysheetItem.TimeOfLastLogOn, cUtils.GetDateTime.ToString("T"))

            UpdateConnectingStatus("Starting up document delivery system.")


            'Start delivery connection
            If IsNumeric(cmdParams(2)) = False Then
                XtraMessageBox.Show(Me, "An incorrect parameter was specified or is missing for StartDelivery Port", "Missing Parameter", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            mSessionStartDateTime = Now

            GarreFenDlg.LogMessage("StartDelivery Connection - Port " + cmdParams(2))
            DeliveryChannel = TunnelMgr.CreateChannel(Convert.ToInt32(cmdParams(2)))
            DeliveryChannel.ChannelMessageType = ClientChannelManager.MessageType.Bytes_MultiMessage
            DeliveryChannel.DataavailableNotificationOption = ClientChannelManager.DataavailableNotificationOptions.Trappable_Event
            DeliveryChannel.ConnectToRemoteHost()
            Application.DoEvents()

            UpdateConnectingStatus("Receiving menu tree from server.")
            mReceivedStartDeliveryCmd = True

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ProcessServersStartDeliveryCommand", ex)
        Finally
            GarreFenDlg.LogMessage("Leave mdiMain:ProcessServersStartDeliveryCommand")
        End Try
    End Sub
    Public Sub ProcessServersStartMenuOptCommand(ByVal cmdParams() As String)
        Dim port As Integer = -1
        Try
            StatusBarMdiMain1.StatusText = "Loading Module..."
            If traceApp = True Then
                Call GarreFenDlg.LogMessage("In mdiMain:StartMenuOption")
            End If
            Dim crntMenuName As String
            Dim tempParams() As String
            Cursor = Cursors.WaitCursor


            If cmdParams(1).EndsWith(FIELD_SEP & ROW_SEP) Then
                crntMenuName = cmdParams(1).Substring(0, cmdParams(1).IndexOf(FIELD_SEP))
            Else
                crntMenuName = cmdParams(1)
            End If

            Dim crntReqAndRunningMenuOptsInfo As RequestedAndRunningMenuOptsInfo


            'first check if this Menu Option is already in or in the process of being built (this is possible if the user ran this process before quickly just before/during the login, etc.)
            '***************************************************************************************************
            tempParams = cmdParams(1).Split(FIELD_SEP)
            Dim tempToken As Integer
            If tempParams.Length >= 3 Then
                If tempParams(1) = "" Then
                    'The menu processor started the module when the user made a request

                    'Store the current Menu Options info in a collection until agent informs us that the process started

                    crntReqAndRunningMenuOptsInfo = New RequestedAndRunningMenuOptsInfo
                    With crntReqAndRunningMenuOptsInfo
                        .MenuOption = tempParams(0)
                        .TimeStarted = cUtils.GetDateTime
                        .TimedEvent.StartTime = .TimeStarted
                        .TimedEvent.EventName = "Server requested " + .MenuOption
                        .Token = mCrntClientForServerProcessCounter
                        mCrntClientForServerProcessCounter = mCrntClientForServerProcessCounter + 1
                        'New for the tunneling version, we need to store the port number to send results to, since the menu option could be just starting
                        .PortNumber = tempParams(2)
                    End With

                    mRequestedAndRunningMenuOpts.Add(crntReqAndRunningMenuOptsInfo)
                Else
                    'The client (menu processor) was restarted in the middle of the session either by the client asking for a .list command or by the client unexpectedly stopping and restarting
                    'Three things are stored for each menu option run by the user
                    'So that when the client is reloaded the same token number that the Menu Option originally used is used again
                    'So that initialization steps consisting of TAG & Passwords information can be resent elements(0)= stuff for the current menu option.Option i.e. "llmh.gllmh.r<Tab>"
                    ' elements(1) = Token number used to run this application i.e. 15
                    'So that the log entries received can still be monitored and identified by the menu option name after the client is restarted
                    tempToken = Convert.ToInt32(tempParams(1))
                    crntReqAndRunningMenuOptsInfo = mRequestedAndRunningMenuOpts(tempParams(0), tempToken)
                    If IsNothing(crntReqAndRunningMenuOptsInfo) = True Then
                        ' This should not happen
                        crntReqAndRunningMenuOptsInfo = New RequestedAndRunningMenuOptsInfo
                        With crntReqAndRunningMenuOptsInfo
                            .MenuOption = tempParams(0)
                            .TimeStarted = cUtils.GetDateTime
                            .TimedEvent.StartTime = .TimeStarted
                            .TimedEvent.EventName = "Server requested " + .MenuOption
                            .Token = mCrntClientForServerProcessCounter
                            mCrntClientForServerProcessCounter = mCrntClientForServerProcessCounter + 1
                            'New for the tunneling version, we need to store the port number to send results to, since the menu option could be just starting
                            .PortNumber = tempParams(2)
                        End With

                        mRequestedAndRunningMenuOpts.Add(crntReqAndRunningMenuOptsInfo)
                    End If

                    crntReqAndRunningMenuOptsInfo.PortNumber = tempParams(2)
                    Dim crntModDescription As String = FindMenuOptionModDescription(crntReqAndRunningMenuOptsInfo.MenuOption)
                    If crntModDescription Is Nothing = True Then
                        crntModDescription = String.Empty
                    End If
                    Call AddToCommandBarDropDown(crntReqAndRunningMenuOptsInfo.MenuOption, crntModDescription)
                End If
            Else
                Throw New Exception("Missing arguments in Starting Menu Option")
            End If

            port = Convert.ToInt32(cmdParams(2))


            Call GarreFenDlg.LogMessage("StartMenuOption - " + crntMenuName + ", Port " + CStr(port))
            'Find the orig clsClientForServerProcess, as this passed in info will reflect the first call of the clientforserverprocess over the screen in the MO
            'Do not load anything but pid info in engine modules

            If mcolClientForServerProcesss.Item(port) Is Nothing = False Then
                Call GarreFenDlg.LogMessage("StartMenuOption (using a previously loaded menu option) - " + crntMenuName + ", Port " + CStr(port))
                mCrntClientForServerProcess = mcolClientForServerProcesss.Item(port)
            Else
                Call TestTunnelToSeeIfCanSendPing(False) ' will disconnect, connect & sign this process back in if necessary

                If TunnelMgr Is Nothing = False AndAlso
                    TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.SigningOn_HaveConnectedToATunnelPort_Connected_First_Part_of_message_confirms_login_of_tunnel_not_of_user Then


                    'Create the CMenuConnection object that provides the  connection to the server for this ClientForServerProcess
                    'The ClientForServerProcess object lets the user interface with a menu option being run in the remote server side menu processor
                    'It also provides a method for the remote server to interface with the rest of this client program
                    mCrntClientForServerProcess = New ClientForServerProcess(Me, port, TunnelMgr, oAgentProxyServer, oConn, oEnv, mVersionInterfaces)

                    If mCrntClientForServerProcess Is Nothing = False AndAlso mCrntClientForServerProcess.HasFatalError = True Then
                        'The clientforserverprocess class determined that it consisted of implementation code
                        'that referenced dlls (such as DirectX) that were not on the client system.
                        mCrntClientForServerProcess = Nothing
                    End If

                    If mCrntClientForServerProcess Is Nothing = True Then
                        'The the menu option would not load (because it referenced a dll that was not on the client system)

                        'Remove it from the list of apps loaded
                        mRequestedAndRunningMenuOpts.Remove(crntReqAndRunningMenuOptsInfo)

                        Call HideProgressBarClientForServerProcessIfNotNeeded()

                        mTypeAhead.StopQueue(False, IntPtr.Zero, Nothing)

                        crntReqAndRunningMenuOptsInfo = Nothing

                        StatusBarMdiMain1.StatusText = ""

                        XtraMessageBox.Show(Me, "Unable to create the needed ClientForServerProcess. Contact Fabrikam Support. Terminating.", "Fatal error. Terminating", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        FinalAppExit()
                        Exit Sub
                    End If

                    'Add the new ClientForServerProcess object to the collection of OutlookApp objects
                    mcolClientForServerProcesss.Add(mCrntClientForServerProcess)
                    'Set all the event properties for the new object
                    With mCrntClientForServerProcess
                        .TypeAhead = mTypeAhead
                        .ShutDown = New ClientForServerProcess.ShutDownDelegate(AddressOf ShutDownModule)
                        .Parent = Me  'This will determine if the LPT, Com and Printer port's captureto's should be turned off when the clientforserverprocess shuts down

                        .MenuOption = crntMenuName
                        .TraceEnabled = traceApp
                        .Token = crntReqAndRunningMenuOptsInfo.Token
                        If tempToken = 0 Then
                            If Not TelvaRenMDIChildForm.CurrentActiveForm Is Nothing AndAlso
                                    TypeOf TelvaRenMDIChildForm.CurrentActiveForm Is IMainInterface.draderexFormBase Then
                                .mFormToPositionOver = TelvaRenMDIChildForm.CurrentActiveForm
                            End If
                        End If
                        .MenuOptFinishedLoading = New ClientForServerProcess.MenuOptionFinishedLoadingDelegate(AddressOf MenuOptionFinishedLoading)
                        .Password = New ClientForServerProcess.PasswordDelegate(AddressOf ProcessServersPasswordCommand)
                        .ToggleAutoFullScreen = New ClientForServerProcess.ToggleAutoFullScreenDelegage(AddressOf ToggleAutoFullScreen)
                        .Environ = oEnv
                    End With
                    AddHandler mCrntClientForServerProcess.UpdateWriteLock, AddressOf UpdateWriteLock
                    AddHandler mCrntClientForServerProcess.UpdateStatusBarInsertMode, AddressOf UpdateStatusBarInsertMode
                    AddHandler mCrntClientForServerProcess.OpenTextViewer, AddressOf Me.OpenTextViewer

                    AddHandler mCrntClientForServerProcess.onFormCanCloseStateChanged, AddressOf Me.SetTabsCloseButtonState

                    Dim crntTreeNodeTag As New TreeNodeTag
                    crntTreeNodeTag.MenuOption = crntMenuName
                    crntTreeNodeTag.ModDescription = FindMenuOptionModDescription(crntMenuName)
                    StatusBarMdiMain1.SM.AddRecentItem(crntTreeNodeTag)

                    StatusBarMdiMain1.SM.AddToHistory(crntTreeNodeTag)

                End If
            End If

        Catch ex As Exception
            ShowError("Client Error in mdiMain:StartMenuOption", ex)
        Finally
            Call GarreFenDlg.LogMessage("StartMenuOption (Exiting) - Port " + CStr(port))
            If traceApp = True Then
                GarreFenDlg.LogMessage("Leave mdiMain:StartMenuOption")
            End If
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    Private Sub ProcessServersStatusCommand()
        Try
            Dim theByteConvOut As ByteConvOut
            Dim bufferToSend() As Byte
            theByteConvOut = New ByteConvOut
            bufferToSend = theByteConvOut.ProcessBytes("StatusRet" & ChrW(0), "N")

            SendBytesToServer(bufferToSend)
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:StatusRet", ex)
        Finally
        End Try
    End Sub

End Class

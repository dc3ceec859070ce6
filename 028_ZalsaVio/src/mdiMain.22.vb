Imports CollapsibleSplitter
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO
Imports System.Management

Imports Draderex.Utils
Imports TalmeLio
Imports FenvoZa.Messaging
Imports DalraNex.ClientForServerProcess
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports Pervasive.Data.SqlClient
Imports SyyTunlc

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    ''' <summary>
    ''' Handles the server's load-menu command. It applies the session limits, port, version and
    ''' decrypted database credentials from pCommandParams, offers a pending update, opens both
    ''' databases, builds the menus and finally tells the server the client is Ready. Every
    ''' parameter is optional by position, and a missing one keeps the earlier value.
    ''' </summary>
    Private Sub ProcessServersLoadMenuCommand( _
                                                ByVal pCommandParams() As String)
        Dim bUpdateToClientAvailable As Boolean

        Dim sCurrentSessionName As String = ""

        Dim objs As ManagementObjectCollection.ManagementObjectEnumerator
        Dim MObj As ManagementObject

        Dim sTimer As New Stopwatch()
        Dim bCancelUpdate As Boolean = False

        Try
            '-- at this point we have to load menus because the server told us to

            GarreFenDlg.LogMessage("In mdiMain:ProcessServersLoadMenuCommand")

            ' A cancel from the connecting form is honoured at several checkpoints before the
            ' databases open.
            If mFrmConnecting.Cancelled Then
                KillSession()

                Exit Sub
            End If

            Me.StatusBarMdiMain1.StatusText = "Loading Menus"

            mShutDownClientTimer.Stop()
            mWaitingForSignOn = False
            mSystemFirstCheckForUnsent = True
            mDBFailureShownToUser = False
            mDeliverFailureShownToUser = False
            LockScreens(False)


            mCountDownSeconds = COUNT_DOWN_SECS
            mProcessingUpdates = False

            mTerminatePriorSession = "N"

            '-----------------------------------------------------------------------
            '------ SERVER PASSES SECONDS SESSION SHOULD LAST IF INACTIVE ----------
            '--- Qty seconds inactive until session locked (zero = locking disabled


            If pCommandParams.Length >= 2 AndAlso IsNumeric(pCommandParams(1)) Then
                If Convert.ToInt32(pCommandParams(1)) = 0 Then
                    mMaxSecondsInactiveTillLockSession = -1
                Else
                    mMaxSecondsInactiveTillLockSession = Convert.ToInt32(pCommandParams(1))
                    ' A nonzero lock time shorter than the countdown is raised to COUNT_DOWN_SECS,
                    ' so the countdown always fits. A missing or non-numeric value keeps the prior
                    ' setting.
                    If mMaxSecondsInactiveTillLockSession < COUNT_DOWN_SECS Then
                        mMaxSecondsInactiveTillLockSession = COUNT_DOWN_SECS
                    End If
                End If
            End If



            '-----------------------------------------------------------------------
            '-- SERVER PASSES FLAG INDICATING IF AN UPDATED DRADEREX.EXE IS AVAILABLE ----
            If pCommandParams.Length >= 3 Then
                ' The BlockUpdate file wins over the server's "Y" flag, so no update prompt is
                ' shown.
                If File.Exists(appsPath.Directory & "\Updates\BlockUpdate") Then
                    bUpdateToClientAvailable = False
                Else
                    bUpdateToClientAvailable = pCommandParams(2) = "Y"
                End If
            End If

            If pCommandParams.Length >= 4 AndAlso IsNumeric(pCommandParams(3)) Then
                mServerDataPort = Convert.ToInt32(pCommandParams(3))
                oConn.ServerDataPort = mServerDataPort
            End If
            '-----------------------------------------------------------------------
            '-- TELLS CLIENT WHICH VERSION OF DLLS SHOULD BE LOADED ----------------
            If pCommandParams.Length >= 5 AndAlso pCommandParams(4).Length > 0 Then
                mServerVersion = pCommandParams(4)
                oConn.ServerVersion = mServerVersion
            End If
            '-----------------------------------------------------------------------
            '-- DBPGMSUserName
            If pCommandParams.Length >= 6 Then
                ' The four credential fields arrive encrypted and are stored on oConn decrypted.
                mDBPGMSUserName = DeCryptDBInfo(pCommandParams(5))
                oConn.DBPGMSUserName = mDBPGMSUserName
            End If
            '-- DBPGMSPassword
            If pCommandParams.Length >= 7 Then
                mDBPGMSPassword = DeCryptDBInfo(pCommandParams(6))
                oConn.DBPGMSPassword = mDBPGMSPassword
            End If
            '-- DBUserName
            If pCommandParams.Length >= 8 Then
                mDBUserName = DeCryptDBInfo(pCommandParams(7))
                oConn.DBUserName = mDBUserName
            End If
            '-- DBPassword
            If pCommandParams.Length >= 9 Then
                mDBPassword = DeCryptDBInfo(pCommandParams(8))
                oConn.DBPassword = mDBPassword
            End If
            '-- Name of prior session
            If pCommandParams.Length >= 10 Then
                sCurrentSessionName = pCommandParams(9)
            End If

            '-----------------------------------------------------------------------
            '-- if flag is "Y" then only show user menu choices assigned to them
            '-- all other values means show all menu choices
            If pCommandParams.Length >= TreeViewCtxFontItemNum Then
                mRestrictToMenu = (pCommandParams(11) = "Y")
            End If

            '-----------------------------------------------------------------------
            '------ SERVER PASSES SECONDS SESSION SHOULD LAST IF INACTIVE ----------
            '--- Qty seconds inactive until session is terminated (zero = logoff
            If pCommandParams.Length >= 13 AndAlso IsNumeric(pCommandParams(TreeViewCtxFontItemNum)) Then
                If Convert.ToInt32(pCommandParams(TreeViewCtxFontItemNum)) = 0 Then
                    mMaxSecondsInactiveTillLogoff = -1
                Else
                    mMaxSecondsInactiveTillLogoff = Convert.ToInt32(pCommandParams(TreeViewCtxFontItemNum))
                    ' Any nonzero value under 120 is raised to 121, so a server value of 60
                    ' becomes 121. A missing or non-numeric value leaves the limit from the
                    ' previous sign-on in place.
                    If mMaxSecondsInactiveTillLogoff < 120 Then
                        mMaxSecondsInactiveTillLogoff = 121
                    End If
                End If

            End If
            '-----------------------------------------------------------------------

            '--If inactive time till logoff less or equal to "time till lock" + COUNT_DOWN_SECS
            '--(countdown seconds) then change "time till lock" to be "time till logoff" - COUNT_DOWN_SECS
            If mMaxSecondsInactiveTillLockSession <> -1 AndAlso _
                mMaxSecondsInactiveTillLogoff <> -1 Then

                ' Keeps the lock countdown finishing before logoff: when lock plus COUNT_DOWN_SECS
                ' would pass the logoff limit, lock is pulled back to logoff minus
                ' COUNT_DOWN_SECS. With a 121-second logoff, lock becomes 121 - COUNT_DOWN_SECS.
                If (mMaxSecondsInactiveTillLockSession + COUNT_DOWN_SECS) > mMaxSecondsInactiveTillLogoff Then
                    mMaxSecondsInactiveTillLockSession = mMaxSecondsInactiveTillLogoff - COUNT_DOWN_SECS

                End If
            Else
                ' The two limits are only cross-checked when neither is -1. Otherwise each -1 is
                ' replaced by its default, so a zero sent by the server ends up here as the
                ' default value.
                If mMaxSecondsInactiveTillLockSession = -1 Then
                    mMaxSecondsInactiveTillLockSession = DEF_SECONDS_INACTIVE_TILL_LOCK_SESSION
                End If
                If mMaxSecondsInactiveTillLogoff = -1 Then
                    mMaxSecondsInactiveTillLogoff = DEF_SECONDS_INACTIVE_TILL_LOGOFF

                End If
            End If

            '-- this routine tells the toolkit how to send messages to the server
            '-- it will also use AcntDB and PgmsDB when the msgtrk history log is updated
            '-- which is a good reason for setting it first.
            cUtils.Connection = oConn '  
            If mFrmConnecting.Cancelled Then
                KillSession()

                Exit Sub
            End If

            '-- offer an update if the server says there are updates available

            If Not bRunningUnderDebug AndAlso bUpdateToClientAvailable Then

                UpdateConnectingStatus("The server has indicated that an updated DRADEREX Client is available.")

                Me.StatusBarMdiMain1.StatusText = "Update available"
                Dim bRequiresUpdate As Boolean
                Try
                    If File.Exists(appsPath.Directory & "\Updates\ForceUpdate.txt") Then
                        Dim istFile As FileStream
                        istFile = New FileStream(appsPath.Directory & "\Updates\ForceUpdate.txt", FileMode.Open)
                        Dim istFileStrmRdr As New StreamReader(istFile)
                        Dim sRequiredUpdNbr As String
                        Dim sLineOut As String
                        Dim iRequiredUpdNbr As Integer
                        Dim sUpdatesRequired() As String
                        Do
                            sLineOut = istFileStrmRdr.ReadLine()
                            If Not sLineOut Is Nothing AndAlso sLineOut.Length > 0 Then
                                iRequiredUpdNbr = CInt(Val(sLineOut.Trim()))
                                sUpdatesRequired = Application.ProductVersion.Split("."c)
                                sRequiredUpdNbr = sUpdatesRequired(sUpdatesRequired.Length - 1)
                                If Val(sRequiredUpdNbr) < iRequiredUpdNbr Then
                                    bRequiresUpdate = True
                                End If


                            End If
                        Loop Until sLineOut Is Nothing
                        istFileStrmRdr.Close()
                        istFile.Close()

                    End If
                Catch exp As Exception
                    ' Rethrowing lands in the outer Catch, which abandons the whole sign-on, not
                    ' just the update offer.
                    Throw New Exception("An exception occurred in ProcessServersLoadMenuCommand when checking or reading ForceUpdate.txt.", exp)
                End Try

                Dim lMsg As New DraderexMessage
                With lMsg
                    .draderexNumButtonsToShow = 2
                    .draderexButtonPositionOnForm = DraderexMessage.ButtonPosition.Horizontal
                    .Button1.Text = "&NOW"
                    .Button1.DialogResult = DialogResult.OK
                    lMsg.AcceptButton = .Button1
                    .Button2.Text = "&LATER"
                    lMsg.CancelButton = .Button2

                    .lblMessage.Text = "An updated version of the DRADEREX client has been downloaded to your workstation. " & _
                        "The client must be restarted to install these updates."
                    If bRequiresUpdate Then
                        ' A forced update leaves NOW as the only choice.
                        .Button2.Enabled = False
                    Else
                        .lblMessage.Text &= " Restarting now is recommended." & vbCrLf & vbCrLf & _
                            "Do you want to restart the client now or later?"
                    End If
                    .StartPosition = FormStartPosition.CenterParent
                    ' Time spent in the update dialog is subtracted from the sign-on duration
                    ' further down, so user think time does not lower the network quality rating.
                    sTimer.Start()
                    .ShowDialog(Me)
                    sTimer.Stop()
                End With

                If lMsg.DialogResult = DialogResult.OK Then

                    '-- Hide before release will slide it into the taskbar
                    lMsg.Hide()
                    Me.Refresh()


                    '-- Check if any other instance is running BEFORE shutting down client
                    Try

                        Dim instQuery As New ManagementObjectSearcher("SELECT * FROM Win32_process")
                        Dim nbrInstances As Integer

                        '-- instquery contains a collection of process
                        Do
                            ' The whole process list is rescanned until no DRADEREX.EXE process is
                            ' found or the user cancels. Exit While only leaves the current scan;
                            ' bCancelUpdate ends the outer loop.
                            nbrInstances = 0
                            Try
                                objs = instQuery.Get().GetEnumerator()
                                ' check everything in the Win32_process WMI class
                                While objs.MoveNext
                                    MObj = CType(objs.Current, ManagementObject)

                                    '-- Check the process name
                                    If Not MObj("Name") Is Nothing AndAlso MObj("Name").ToUpper() = "DRADEREX.EXE" Then

                                        nbrInstances += 1
                                        If XtraMessageBox.Show(Me, "Although an update is available another instance of DRADEREX is running " & _
                                            "or has been started." & vbCrLf & "You can close the other instance(s) and retry " & _
                                            "or cancel.", "Other Instances Running!", _
                                                               MessageBoxButtons.RetryCancel) = DialogResult.Cancel Then
                                            bCancelUpdate = True
                                            Exit While
                                        End If
                                    End If
                                End While

                            Finally
                                If Not objs Is Nothing Then
                                    objs.Dispose()
                                End If
                            End Try

                            If bCancelUpdate Or nbrInstances = 0 Then
                                Exit Do
                            End If
                        Loop

                    Catch ex As Exception
                        ' If WMI fails, bCancelUpdate stays False and the update restart goes
                        ' ahead.
                        GarreFenDlg.ShowError("An exception occurred getting running processes.", ex)

                    End Try

                    If Not bCancelUpdate Then
                        lMsg.Close()
                        lMsg.Dispose()
                        UpdatePreLoader()
                        Try

                            connArgs = oConn.GetConnectionArgs

                            If mCmds.Length > 0 Then
                                ' Registered commands are appended with a trailing semicolon each.
                                ' F2DebugON and F3DebugOFF give " CMD=F2DebugON;F3DebugOFF;". Any
                                ' failure leaves connArgs empty.
                                connArgs &= " CMD="

                                For Each sRegisteredCommand As String In mCmds
                                    '-- append registered commands
                                    '-- example:  AMSCMDS=F2DebugON;F3DebugOFF

                                    connArgs = connArgs & sRegisteredCommand & ";"

                                Next
                            End If
                        Catch exp As Exception
                            connArgs = ""
                        End Try


                        GarreFenDlg.LogMessage("Shelling to Draderex.exe for update")

                        ' Set before exiting so the Finally block skips SetConnectedState while
                        ' the client is shutting down for the update.
                        mProcessingUpdates = True

                        If Not mUserDisconnected Then
                            '-- ClearCoreResources and kill network communication.
                            KillSession()
                        End If

                        ' Exit Sub still runs the Finally block. The remaining sign-on steps are
                        ' skipped.
                        Application.Exit()
                        Exit Sub

                    Else
                        GarreFenDlg.LogMessage("User canceled update when one or more instances were running.")
                    End If

                Else

                    bCancelUpdate = True
                    GarreFenDlg.LogMessage("User choose not to update.")
                End If
                ' Reached when the user chose LATER or cancelled because other instances were
                ' running. On the update path the dialog is already disposed.
                If Not lMsg.IsDisposed Then
                    lMsg.Close()
                    lMsg.Dispose()
                End If
            End If


            '-- Ok, let's open the databases and load the menus
            mdiFormStartSize = Me.Size
            ' Cancel is disabled before the last Cancelled check, so a sign-on that gets past here
            ' can no longer be cancelled while the databases open.
            mFrmConnecting.cmdCancel.Enabled = False
            If mFrmConnecting.Cancelled Then
                KillSession()

                Exit Sub
            Else
                oConn.Connected = True
            End If

            '-- Give one more chance to respond with ping.  If client has CompanySpecial message waiting on server
            '-- (like a request to process a "D" job code the server will send an DRADEREX command and the tunnel
            '-- will be inbound active even though the client just started.

            TestTunnelToSeeIfCanSendPing(True)

            ' Both databases are reached through TunnelMgr, so without a successful tunnel they
            ' cannot be opened.
            If TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.ConnectionSuccessful Then
                UpdateConnectingStatus("Tunnel is down. Cant open databases. Killing session.")

                GarreFenDlg.LogMessage("In mdiMain:ProcessServersLoadMenuCommand the tunnel was not operational when we " & _
                                       "were ready to open databases.  Killing session.")
                XtraMessageBox.Show(Me, "Contact with the server has been lost. You cannot sign on at this time.", "Could not open database!", MessageBoxButtons.OK)
                KillSession()

                Exit Sub
            End If

            '----------------------------
            '-- open accounting database
            '----------------------------

            UpdateConnectingStatus("Opening connections to the SQL database.")

            ' The company database name is the server version followed by the company, which ties
            ' the data to the DLL version the server chose.
            oAcntDb = New DataPervasive(Me, _
                                        oConn.ServerVersion & oConn.Company, _
                                        oConn.DBUserName, _
                                        oConn.DBPassword, _
                                        oConn.ServerDataPort, _
                                        TunnelMgr)
            oAcntDb.DebugMode = bRunningUnderDebug

            ' When the licence limit is hit, the Conn test is skipped and the licence check below
            ' reports it instead.
            If Not oAcntDb.MaxUserLicensesExceeded Then

                If oAcntDb.Conn Is Nothing Then
                    UpdateConnectingStatus("Company database did not open.")

                    GarreFenDlg.LogMessage("Company database did not open. Killing session")
                    XtraMessageBox.Show(Me, "Could not open company database. You cannot sign on at this time.", "Could not open database!", MessageBoxButtons.OK)

                    KillSession()

                    Exit Sub
                Else
                    '-- doing query to recreate the connection to the DB just killed
                    Dim rst As DataTable = oAcntDb.GetDataTable("Select top 1 TblId from CentralTables", True)
                    If Not rst Is Nothing Then
                        rst.Dispose()
                    End If

                End If

            End If

            If oAcntDb.MaxUserLicensesExceeded Then

                UpdateConnectingStatus("Pervasive user license exceeded.")

                GarreFenDlg.LogMessage("Pervasive user license exceeded. Killing session")
                XtraMessageBox.Show(Me, "All Database Licenses on your DRADEREX Server are already in use. You " & _
                                    "cannot sign on at this time." & vbCrLf & _
                                    "Please do one of the following:" & vbCrLf & _
                                    "  1) Have your Administrator contact DRADEREX to purchase more Database Licenses or" & vbCrLf & _
                                    "  2) Have a co-worker sign out of DRADEREX to make a license available.", _
                                    "Out of Database Licenses", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Stop)
                KillSession()

                Exit Sub
            End If


            '-------------------------------------
            '-- open deliveries database
            '-------------------------------------

            oPgmsDb = New DataPervasive(Me, _
                                        oConn.ServerVersion & "Pgms", _
                                        oConn.DBPGMSUserName, _
                                        oConn.DBPGMSPassword, _
                                        oConn.ServerDataPort, _
                                        TunnelMgr)

            oPgmsDb.DebugMode = bRunningUnderDebug

            If Not oPgmsDb.MaxUserLicensesExceeded Then

                If oPgmsDb.Conn Is Nothing Then
                    UpdateConnectingStatus("Delivery database did not open.")

                    GarreFenDlg.LogMessage("Delivery database did not open. Killing session")
                    XtraMessageBox.Show(Me, "Could not open delivery database. You cannot sign on at this time.", _
                                    "Could not open database!", MessageBoxButtons.OK)
                    KillSession()

                    Exit Sub
                Else
                    ' X$File is the Pervasive file catalogue. The data dictionary is treated as
                    ' available only when all three files are found. A null result ends the
                    ' session without a message.
                    Dim dt As DataTable = oPgmsDb.GetDataTable("Select Xf$Name from X$File Where Xf$Name='DataDictionary' or Xf$Name='JobDictionary' or Xf$Name='DataSets'", True)
                    If dt Is Nothing Then
                        KillSession()
                        Exit Sub

                    ElseIf dt.Rows.Count = 3 Then
                        mDataDictionaryAvailable = True
                    End If
                    dt.Dispose()
                End If


            End If

            If oPgmsDb.MaxUserLicensesExceeded Then
                UpdateConnectingStatus("Pervasive user license exceeded.")

                GarreFenDlg.LogMessage("Pervasive user license exceeded.")
                XtraMessageBox.Show(Me, "All Database Licenses on your DRADEREX Server are already in use. You " & _
                                    "cannot sign on at this time." & vbCrLf & _
                                    "Please do one of the following:" & vbCrLf & _
                                    "  1) Have your Administrator contact DRADEREX to purchase more Database Licenses or" & vbCrLf & _
                                    "  2) Have a co-worker sign out of DRADEREX to make a license available.", _
                                    "Out of Database Licenses", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Stop)
                KillSession()

                Exit Sub
            End If


            ' The toolkit gets the databases only after both opened and passed the licence checks.
            cUtils.AcntDB = oAcntDb
            cUtils.PgmsDB = oPgmsDb

            '-- at this point DBs opened
            modGridSettingsManager.Init()


            '-- load menus
            UpdateConnectingStatus("Loading menu tree.")
            ' Menu.csv in the inbox is read twice, here for the tree and later for the start menu.
            If Not LoadMenuTree(oUtils.FixPath(oConn.InboxPath) & "Menu.csv", Me.tvMenu) Then

                '--LoadMenuTree reports an error to the user when we return false
                '-- we have to stop.
                KillSession()
                Exit Sub

            End If


            '-- tell application to preserve SignOn Events
            mUserSignedIn = True

            mColFilesToBePrinted = New FilesToBePrinted
            mColRequestedFiles = New RequestedFilesFromServer

            InitializeGrids()

            Me.tvMenu.CollapseAll()
            CreateCtxMainMenu()

            Me.Refresh()

            '-- Load User Defined Toolbars
            UpdateConnectingStatus("Loading user defined toolbar.")
            LoadUserDefinedToolbar()

            ConfigureClientFromUsersSavedSettings()

            Me.Refresh()

            UserSettingsSavedInDb.SessionName = sCurrentSessionName

            UpdateConnectingStatus("Loading menus accessed via DRADEREX button.")
            StatusBarMdiMain1.SM.LoadMenus(oUtils.FixPath(oConn.InboxPath) & "Menu.csv")


            Me.Refresh()

            '-- start menus can generate program calls
            RemoveHandler Me.StatusBarMdiMain1.SM.StartMenuOption, AddressOf ProcessStartMenuOption
            AddHandler Me.StatusBarMdiMain1.SM.StartMenuOption, AddressOf ProcessStartMenuOption

            Me.StatusBarMdiMain1.SM.LoadFavorites()

            RemoveHandler Me.StatusBarMdiMain1.SM.ShowHideMenu, AddressOf Me.ShowHideMenu
            AddHandler Me.StatusBarMdiMain1.SM.ShowHideMenu, AddressOf Me.ShowHideMenu
            '-- Load "Delivery" folders from client machine.
            Me.StatusBarMdiMain1.SM.LoadDeliveries()

            '-- deliveries can generate delivery item prompts
            RemoveHandler Me.StatusBarMdiMain1.SM.OpenDeliveryItem, AddressOf Me.RequestFileFromServer
            AddHandler Me.StatusBarMdiMain1.SM.OpenDeliveryItem, AddressOf Me.RequestFileFromServer

            RemoveHandler Me.StatusBarMdiMain1.SM.UpdateEnvironmentSettings, AddressOf UpdateDraderexStartMenuSettings
            AddHandler Me.StatusBarMdiMain1.SM.UpdateEnvironmentSettings, AddressOf UpdateDraderexStartMenuSettings

            Me.StatusBarMdiMain1.SM.LoadHistory()
            Dim colDeliveredItems As List(Of TreeNodeTag) = StatusBarMdiMain1.SM.LoadRecentItems()

            If Not colDeliveredItems Is Nothing Then
                For idx As Integer = colDeliveredItems.Count - 1 To 0 Step -1
                    Dim aNodeTag As TreeNodeTag = colDeliveredItems(idx)
                    AddToCommandBarDropDown(aNodeTag.MenuOption, aNodeTag.ModDescription)
                Next
            End If

            '-- make sure the Unset Logs directory exists for saving UnSent Logs to
            Dim UnSentLogsPath As String = appsPath.Directory & "\UnSentLogs"
            If Not Directory.Exists(UnSentLogsPath) Then
                Directory.CreateDirectory(UnSentLogsPath)
            End If

            '-- reset all C4S items so system performance stuff accurate
            mCrntClientForServerProcessCounter = 0
            mTotalSecondsToLoadMenuOpts = 0

            ' Sign-on seconds exclude the update dialog time. 20 s elapsed with 12 s in the dialog
            ' gives 8 s, rated Fair.
            mSignonEvent.Seconds = CSng((cUtils.GetDateTime.Subtract(mSignonEvent.StartTime).TotalSeconds) - (sTimer.ElapsedMilliseconds / 1000))
            Dim quality As ConnectionInformation.NetworkQuality
            ' Under 5 s is Good, 5 up to 15 s is Fair, and 15 s or more is Slow.
            If mSignonEvent.Seconds < 5 Then
                quality = ConnectionInformation.NetworkQuality.Good
            ElseIf mSignonEvent.Seconds < 15 Then
                quality = ConnectionInformation.NetworkQuality.Fair
            Else
                quality = ConnectionInformation.NetworkQuality.Slow
            End If
            mConnectionInfo.AddEventToList(mSignonEvent, quality)

            '-- save current connection object in case the user logs on and gets disconnected or loses tunnel
            '-- the current connection object, which we save permanently to disk gets changed when the user
            '-- logs onto a new environment.
            oConnLast = CType(oConn.Clone, Connection)

            '-- tell the server that the client is ready.
            Dim btsOut As New ByteConvOut

            ' The same null-terminated "Ready" bytes go to both the server and the delivery comm.
            Dim readyBytes() As Byte = btsOut.ProcessBytes("Ready" & vbNullChar, "N")

            SendBytesToServer(readyBytes)
            '-- tell the deliver comm to notify the server that an UnSent error log was seen so
            '-- the error log can be deleted.
            SendBytesToDeliveryComm(readyBytes)
            GarreFenFrm.SendNotificationToServerOfErrorLog = AddressOf NotifyDeliveryOfErrorLog
            '-- devs running from a bin directory get debug mode turned on
            If UCase(appsPath.Directory).EndsWith("\BIN") Then
                StatusBarMdiMain1_Command("PCDEBUGON")
            End If
            For Each sCmd As String In mCmds

                '-- process command line registered commands
                '-- example:  PGMGMSAMS F2DEBUGON;F3DEBUGOFF

                sCmd = sCmd.Trim.ToUpper
                If sCmd.Length > 0 Then
                    StatusBarMdiMain1_Command(sCmd)
                End If
            Next

            '-- Enable this tab
            Me.LeftPaneTabControl.Enabled = True

            mSessionTimer.Start()

            ' New DateTime is DateTime.MinValue, so no previous session timer tick is recorded.
            mTimeOfLastSessionTimerTimerTick = New DateTime

            cUtils.UpdateLastUserActiveDateAndTime()

            cUtils.LastScreenDataFromServer = cUtils.GetDateTime

            RetentionRulesCheck()

            CheckForUnsentEmailAndFaxes(Me.grdInbox)

            CleanUpErrorLogFiles()

            CloseConnectingForm()
            FocusToCommandLine()

            Me.StatusBarMdiMain1.cboCommandBar.SelectedIndex = -1


        Catch exp As Exception
            ShowError("Client Error in mdiMain:ProcessServersLoadMenuCommand", exp)

        Finally
            ' Also runs after every early KillSession exit and after errors. It is skipped only
            ' while shutting down for an update.
            If Not mProcessingUpdates Then
                SetConnectedState(UserSignedIn)

            End If
            GarreFenDlg.LogMessage("mdiMain:ProcessServersLoadMenuCommand (Exit)")
            Me.StatusBarMdiMain1.StatusText = ""
            Me.Cursor = Cursors.Default

        End Try
    End Sub

    'Loads menu tree from delimited file.
    Public Function LoadMenuTree(ByVal menuFile As String, ByVal tv As TreeView) As Boolean
        Dim istFile As FileStream

        Dim istFileStrmRdr As StreamReader


        Dim sLineOut As String

        Dim objMenuItem() As String
        Dim bOkToAddToMenuTree As Boolean
        Dim chCSVDelimiters() As Char
        ' Holds pending entries for levels 0 through 20. A LevelID above 20 throws, which ends the
        ' load with False.
        Dim objTag(20) As Draderex.Utils.TreeNodeTag

        Dim bIsCurrentMenuLeaf As Boolean
        Dim lastNode As TreeNode
        Dim lCurrentLevel As Integer
        Dim lRecCount As Integer
        Dim ctrTreeLvl As Integer

        Try
            If traceApp Then
                GarreFenDlg.LogMessage("In modMain:LoadMenuTree")
            End If
            LoadMenuTree = False 'default is menus not loaded

            ' The second slot keeps the default ChrW(0), so a NUL character also splits fields
            ' along with the comma.
            ReDim chCSVDelimiters(1)
            tv.SuspendLayout()
            tv.BeginUpdate()

            tv.Nodes.Clear()

            chCSVDelimiters(0) = ","c

            '-- set to -1 because # returned from call to GetLstLvlID is relative zero
            lCurrentLevel = -1

            '-- due to network issues, sometimes there can be a delay between the time the scanning occurs
            '-- and when the Menu.csv file is deleted by the server.
            '-- therefore we look for it for about 3 seconds before saying we can't load.
            lRecCount = 0
Try_Again:
            Try
                ' Open failures are swallowed and retried 15 times, 200 ms apart, which gives
                ' about 3 seconds for Menu.csv to appear.
                istFile = New FileStream(menuFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            Catch ex As Exception
                lRecCount += 1
                Threading.Thread.Sleep(200)
            End Try
            If istFile Is Nothing AndAlso lRecCount < 15 Then
                GoTo Try_Again
            End If
            '-- if we ended up here then cant find the file

            If istFile Is Nothing Then

                ' Reaching this point means every open attempt failed.
                Throw New Exception("In LoadMenus: Cant open Menu.CSV to populate menu tree.")
            End If

            istFileStrmRdr = New StreamReader(istFile)
            mFlatMenu = True
            tv.ShowNodeToolTips = True

            mMenuHash.Clear()

            ' Reading stops at the first end-of-file, and only spaces are trimmed from each line.
            Do While Not istFileStrmRdr.Peek = -1
                '-- file layout:   MenuItem # , Menu Name, Mod Name, Sub Mod Name
                '-- no commas inside field data.
                sLineOut = istFileStrmRdr.ReadLine().Trim(" "c)
                objMenuItem = sLineOut.Split(chCSVDelimiters)

                '-- check to be sure no disabled fields
                '-- disabled fields will have a "N" in the 5th field
                '-- if this field is present as the last field on the
                '-- line
                If objMenuItem.Length >= 5 AndAlso (objMenuItem(4) = "N") Then
                    bOkToAddToMenuTree = False
                Else
                    bOkToAddToMenuTree = True
                End If

                If bOkToAddToMenuTree = True Then
                    Dim mTag As New Draderex.Utils.TreeNodeTag

                    '-- if menu item was deleted from the menu tree then the number will be
                    '-- zero.  the menutree program should delete these records when it
                    '-- builds the file that gets processed by us on the Pc client so that
                    '-- invalid Menu numbers dont cause a problem.
                    If objMenuItem(0).Length = 0 Then
                        XtraMessageBox.Show("Menu Item Number is missing in the Menu.txt file!", _
                                            "Missing Menu Item Number(s)", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        istFileStrmRdr.Close()

                        Exit Function

                    End If
                    ' The first description seen for a menu option wins. A line with fewer than
                    ' three fields throws here and ends the load.
                    If Not mMenuHash.ContainsKey(objMenuItem(2).Trim) Then
                        mMenuHash.Add(objMenuItem(2).Trim, objMenuItem(1).Trim)
                    End If

                    '-- Fields:
                    '-- Level,Description,Mod#,Disabled (or not)
                    If objMenuItem.Length >= 1 Then
                        ' A non-numeric level throws, which ends the load.
                        mTag.LevelID = CInt(objMenuItem(0))
                    Else
                        mTag.LevelID = 0
                    End If
                    If objMenuItem.Length >= 2 Then
                        mTag.ModDescription = objMenuItem(1).Trim()
                    Else
                        mTag.ModDescription = ""
                    End If

                    If objMenuItem.Length >= 3 Then
                        mTag.MenuOption = objMenuItem(2).Trim
                    Else
                        mTag.MenuOption = ""
                    End If

                    If objMenuItem.Length >= 4 AndAlso _
                                objMenuItem(3).ToUpper() = "BROKEN" Then
                        mTag.NodeDisabled = True

                    End If
                    ' An entry without a "." in its option is held at its level instead of being
                    ' added, and deeper held entries are cleared. An entry with a "." first adds
                    ' the held entries from level 1 up to its own level and then adds itself.
                    ' Lines "1,Sales,SAL", "2,Orders,SO", "3,Entry,SO.ENT" add all three when the
                    ' third is read. Held entries with no such line below them are never shown,
                    ' and level 0 is never added from the held slots.
                    bIsCurrentMenuLeaf = Not mTag.MenuOption.Contains(".")

                    '-- just populate the array on a leaf
                    '-- (we have to initialize the array to nothing for every branch
                    '-- this insures that there is not leftover stuff in the array.
                    If bIsCurrentMenuLeaf Then
                        objTag(mTag.LevelID) = mTag
                        For ctrTreeLvl = (mTag.LevelID + 1) To objTag.Length - 1
                            objTag(ctrTreeLvl) = Nothing
                        Next
                    Else
                        For ctrTreeLvl = 1 To mTag.LevelID
                            If Not objTag(ctrTreeLvl) Is Nothing Then
                                LoadTreeNode(objTag(ctrTreeLvl), tv, lCurrentLevel, lastNode)
                                objTag(ctrTreeLvl) = Nothing
                            End If
                        Next
                        LoadTreeNode(mTag, tv, lCurrentLevel, lastNode)
                    End If
                End If
            Loop

            LoadMenuTree = True

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred loading menu tree", exp)

        Finally
            '-- Close the reader and the stream
            If Not istFileStrmRdr Is Nothing Then
                istFileStrmRdr.Close()
            ElseIf Not istFile Is Nothing Then
                istFile.Close()
            End If
            tv.EndUpdate()
            tv.ResumeLayout()
            If traceApp Then
                GarreFenDlg.LogMessage("Leave modMain:LoadMenuTree")

            End If
        End Try
    End Function

End Class

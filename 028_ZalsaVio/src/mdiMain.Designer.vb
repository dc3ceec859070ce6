Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    Friend WithEvents tsbUserDefinedToolbar As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbLockSession As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbManageConnections As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbConnect As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbTreeView As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbNextScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrintScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbClearField As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbClearAllFields As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsUserDefined As SoltaVel.amsToolStrip
    Friend WithEvents tsmiRevisionHistory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Splitter1 As NJFLib.Controls.CollapsibleSplitter
    Friend WithEvents tvMenu As SoltaVel.draderexTreeViewCtl
    Friend WithEvents tsmiViewConnectionInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtTreeViewSearch As System.Windows.Forms.TextBox
    Friend WithEvents tsbFullScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPriorScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents DraderexSoftwareDocumentationWebsiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DRADEREXUserForumWebsiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbsSize As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsmiGetHelpWithDraderexSoftware As System.Windows.Forms.ToolStripMenuItem

    Friend FavoritesBackColor As Color = Color.FromArgb(201, 201, 207)
    Friend AddOutPageMarshaler As New AddOutPageDelegate(AddressOf AddOutPage)
    Private mSendToServerMarshaler As New SendToServerDelegate(AddressOf SendErrorToMenuProcessorOnServer)
    Private mRDCBDMarshaler As New ReadDeliveryCommBytesDelegate(AddressOf ReadDeliveryBytes)
    Private mLastClientForServerProcessErrorToken As Integer = -1
    Friend mdiMainHandle As IntPtr = Me.Handle
    Private mMenuHash As New Hashtable()
    Private mCommunicationsStarted As Boolean = False
    Private mLastTunnelErrorMessage As String = ""
    Private mAveragePing As Integer = 0
    Private mDeliveryQue As New Queue()
    Private mIgnoreStateChange As Boolean = False
    Private mCmds() As String = {""}
    Private mSessionEndedMessage As String = ""
    Private mTerminatePriorSession As String = "N"
    Private mFrmConnect As New Connect()
    Private mSignonEvent As New ConnectionInformation.TimmedEvent()
    Private mNetworkoutageEvent As New ConnectionInformation.TimmedEvent()
    Private mNetworkSpeedMessageHasBeenShown As Boolean = False
    Private mRequestedAndRunningMenuOpts As New RequestedAndRunningMenuOpts()
    Private mCancelledProcs As New CancelledProcs()
    Private mDurrationOfLastSleepInMinutes As Integer = -1
    Private mMaxSecondsInactiveTillLockSession As Integer = -1
    Private mMaxSecondsInactiveTillLogoff As Integer = -1
    Private mCountDownSeconds As Integer = COUNT_DOWN_SECS
    Friend menuParentNodeBackColor As Color = Color.DeepSkyBlue
    Friend menuParentNodeForeColor As Color = Color.White
    Friend loadedMenuOptNodeForeColor As Color = Color.White
    Friend loadedMenuOptNodeBackColor As Color = Color.Blue
    Friend searchNodeForeColor As Color = Color.Red
    Friend searchNodeBackColor As Color = Color.Yellow
    Private mDBUserName As String = ""
    Private mDBPassword As String = ""
    Private mDBPGMSUserName As String = ""
    Private mDBPGMSPassword As String = ""
    Private mServerVersion As String = "V1"
    Private mServerDataPort As Integer = 1583
    Private mReportViewerExePath As String = Application.StartupPath & "\BelreLin.exe"
    Friend ctxUserDefined As New ContextMenuStrip()
    Friend ctxMainMenu As New ContextMenuStrip()
    Friend ctxReportMenu As New ContextMenuStrip()
    Friend ctxHelpMenu As New ContextMenuStrip()
    Friend ctxInbox As New ctxGridsDelivery()
    Private mServerName As String = ""
    Friend appsPath As New Draderex.Utils.DRADEREXApplicationDirectory()
    Private mStartedSignOn As DateTime = Draderex.Utils.cUtils.GetDateTime.AddYears(1)
    Friend oUtils As New Draderex.Utils.cUtils()
    Friend oConnLast As New Draderex.Utils.Connection()
    Friend oWin As New Draderex.Utils.WindowStuff()
    Private mstrFileFilters(4) As String
    Friend oByteConv As New Draderex.Utils.ByteConv()
    Friend oDeliveryByteConv As New Draderex.Utils.ByteConv()
    Friend ReEnableControlsWhenConnectionComesBack As Boolean = False
    Private mConnectedViaWifi As Boolean = False
    Private mTimeOfLastNotificationOErrorLog As DateTime = Draderex.Utils.cUtils.GetDateTime
    Private mcolClientForServerProcesss As New ClientForServerProcessCollection()
    Private mFileProcs As New FileProcs()
    Friend WithEvents TabViewMgr As New DevExpress.XtraBars.Docking2010.DocumentManager()
    Friend WithEvents TabView As New DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView()
    Friend DefaultPort As Integer = 50001
    Private mStrTreeViewNodeFoundMenuOpt As String = ""
    Friend batchSend As Boolean = False
    Friend attachCount As Integer = 0
    Friend batchCountTot As Integer = 0
    Friend batchLocker As Object = New Object()

    Public Sub New()
        If modMain.mdiMainHasBeenNewed Then
            MessageBox.Show("The Microsoft .NET runtime has called NEW on mdiMain for a second time. Contact DRADEREX for help with this workstation problem.", "Multiple calls to NEW.", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End
        End If
        modMain.mdiMainHasBeenNewed = True
        Draderex.Utils.cUtils.MdiMainForm = Me
        TelvaRen.TelvaRenMDIChildForm.MdiMainForm = Me
        If Not Draderex.Utils.Common.BuildFonts() Then
            End
        End If

        InitializeComponent()

        Try
            oMdiHelper = New mdiHelper(Me)
            Me.AllowDrop = True
            Using g As Graphics = Me.CreateGraphics()
                Draderex.Utils.cUtils.DpiScaleUpFactor = g.DpiX / 96.0F
                Draderex.Utils.cUtils.DpiScaleDownFactor = 96.0F / g.DpiX
            End Using
            mConnectionInfo = New ConnectionInformation()
            StatusBarMdiMain1.pbKeyboard.AddTextBoxToTouchMonitor(StatusBarMdiMain1.cboCommandBar)
            StatusBarMdiMain1.pbKeyboard.AddTextBoxToTouchMonitor(txtTreeViewSearch)
            C1OutPageFavorites.BackColor = FavoritesBackColor
            AddHandler Draderex.Utils.cUtils.OnMenuFontIndexChange, AddressOf ChangeFontSize
            AddHandler Draderex.Utils.cUtils.OnIconHeightChange, AddressOf UpdateIconSize
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in mdiMain.New.", ex)
        End Try
    End Sub

    Public Property UserSignedIn() As Boolean
        Get
            Return mUserSignedIn
        End Get
        Set(ByVal value As Boolean)
            mUserSignedIn = value
        End Set
    End Property

    Public Property CrntClientForServerProcess() As DalraNex.ClientForServerProcess
        Get
            Return mCrntClientForServerProcess
        End Get
        Set(ByVal value As DalraNex.ClientForServerProcess)
            mCrntClientForServerProcess = value
        End Set
    End Property
End Class

Option Explicit On
Option Strict On

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiMain))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.LeftPaneTabControl = New SoltaVel.amsTab()
        Me.tpMenu = New System.Windows.Forms.TabPage()
        Me.txtTreeViewSearch = New System.Windows.Forms.TextBox()
        Me.tvMenu = New SoltaVel.draderexTreeViewCtl()
        Me.tpFavorites = New System.Windows.Forms.TabPage()
        Me.tpFiles = New System.Windows.Forms.TabPage()
        Me.AmsMenu = New SoltaVel.draderexOutlookBar()
        Me.C1OutPageMenu = New C1.Win.C1Command.C1OutPage()
        Me.AmsFavorites = New SoltaVel.draderexOutlookBar()
        Me.AmsFiles = New SoltaVel.draderexOutlookBar()
        Me.mImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.MenuStrip1 = New SoltaVel.draderexMenuStrip()
        Me.tsmiFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiFilePrintScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiConnections = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiConnectionsManage = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiConnectionsReConnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiConnectionsDisconnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiViewToolbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiViewStatusbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiViewMenus = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiViewConnectionInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiViewFullScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiViewSnap = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiViewGoToCommandLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiViewJumpToNextScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOptionsEnvironmentScheme = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOptionsMaintainUserDefinedToolbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOptionsLockSession = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOptionsRefreshLookupTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOptionsResetTypeAhead = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiGetHelpWithDraderexSoftware = New System.Windows.Forms.ToolStripMenuItem()
        Me.DraderexSoftwareDocumentationWebsiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DRADEREXUserForumWebsiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiHelpUsingZalsaVioHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRevisionHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAltK = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAltJ = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripPanel1 = New System.Windows.Forms.ToolStripPanel()
        Me.tsMain = New SoltaVel.amsToolStrip()
        Me.tsbOpen = New System.Windows.Forms.ToolStripButton()
        Me.tsbSave = New System.Windows.Forms.ToolStripButton()
        Me.tsbCopy = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrint = New System.Windows.Forms.ToolStripButton()
        Me.tsbLockSession = New System.Windows.Forms.ToolStripButton()
        Me.tsbManageConnections = New System.Windows.Forms.ToolStripButton()
        Me.tsbConnect = New System.Windows.Forms.ToolStripButton()
        Me.tsbTreeView = New System.Windows.Forms.ToolStripButton()
        Me.tsbFullScreen = New System.Windows.Forms.ToolStripButton()
        Me.tsbPriorScreen = New System.Windows.Forms.ToolStripButton()
        Me.tsbNextScreen = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrintScreen = New System.Windows.Forms.ToolStripButton()
        Me.tsbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.tsbClearField = New System.Windows.Forms.ToolStripButton()
        Me.tsbClearAllFields = New System.Windows.Forms.ToolStripButton()
        Me.tbsSize = New System.Windows.Forms.ToolStripButton()
        Me.tsbUserDefinedToolbar = New System.Windows.Forms.ToolStripButton()
        Me.tsUserDefined = New SoltaVel.amsToolStrip()
        Me.Splitter1 = New NJFLib.Controls.CollapsibleSplitter()
        Me.StatusBarMdiMain1 = New StatusBarMdiMain()
        Me.C1OutPageFavorites = New outPage()
        Me.C1ToolBar2 = New FavoritesPage()
        Me.C1OutPageInbox = New outPage()
        Me.C1OutPageDeleted = New outPage()
        Me.LeftPaneTabControl.SuspendLayout()
        Me.tpMenu.SuspendLayout()
        CType(Me.AmsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmsFavorites, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmsFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStripPanel1.SuspendLayout()
        Me.tsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        Me.ImageList1.Images.SetKeyName(6, "")
        Me.ImageList1.Images.SetKeyName(7, "")
        Me.ImageList1.Images.SetKeyName(8, "")
        Me.ImageList1.Images.SetKeyName(9, "")
        Me.ImageList1.Images.SetKeyName(10, "")
        Me.ImageList1.Images.SetKeyName(11, "")
        Me.ImageList1.Images.SetKeyName(TreeViewCtxFontItemNum, "")
        Me.ImageList1.Images.SetKeyName(13, "")
        Me.ImageList1.Images.SetKeyName(14, "")
        Me.ImageList1.Images.SetKeyName(15, "")
        Me.ImageList1.Images.SetKeyName(WM_CLOSE, "")
        Me.ImageList1.Images.SetKeyName(17, "")
        Me.ImageList1.Images.SetKeyName(18, "")
        Me.ImageList1.Images.SetKeyName(19, "")
        Me.ImageList1.Images.SetKeyName(20, "")
        Me.ImageList1.Images.SetKeyName(21, "")
        Me.ImageList1.Images.SetKeyName(22, "")
        Me.ImageList1.Images.SetKeyName(23, "")
        Me.ImageList1.Images.SetKeyName(24, "")
        Me.ImageList1.Images.SetKeyName(25, "")
        Me.ImageList1.Images.SetKeyName(26, "")
        Me.ImageList1.Images.SetKeyName(27, "")
        Me.ImageList1.Images.SetKeyName(28, "")
        Me.ImageList1.Images.SetKeyName(29, "")
        Me.ImageList1.Images.SetKeyName(30, "")
        Me.ImageList1.Images.SetKeyName(31, "")
        Me.ImageList1.Images.SetKeyName(32, "")
        Me.ImageList1.Images.SetKeyName(33, "FullScreen.ico")
        Me.ImageList1.Images.SetKeyName(34, "SwapInOut.ico")
        Me.ImageList1.Images.SetKeyName(35, "MISC18.ICO")
        Me.ImageList1.Images.SetKeyName(36, "MISC19.ICO")
        Me.ImageList1.Images.SetKeyName(37, "PASTE.BMP")
        Me.ImageList1.Images.SetKeyName(38, "DELETE.BMP")
        Me.ImageList1.Images.SetKeyName(39, "BINOCULR.ICO")
        Me.ImageList1.Images.SetKeyName(40, "NEW.BMP")
        Me.ImageList1.Images.SetKeyName(41, "fonfile.ico")
        '
        'LeftPaneTabControl
        '
        Me.LeftPaneTabControl.amsColumn = 0
        Me.LeftPaneTabControl.amsName = Nothing
        Me.LeftPaneTabControl.amsNumber = 0
        Me.LeftPaneTabControl.amsOriginalDimensions = New System.Drawing.Rectangle(1, 59, 207, 442)
        Me.LeftPaneTabControl.amsRow = 0
        Me.LeftPaneTabControl.Controls.Add(Me.tpMenu)
        Me.LeftPaneTabControl.Controls.Add(Me.tpFavorites)
        Me.LeftPaneTabControl.Controls.Add(Me.tpFiles)
        Me.LeftPaneTabControl.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftPaneTabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftPaneTabControl.Location = New System.Drawing.Point(1, 59)
        Me.LeftPaneTabControl.Multiline = True
        Me.LeftPaneTabControl.Name = "LeftPaneTabControl"
        Me.LeftPaneTabControl.SelectedIndex = 0
        Me.LeftPaneTabControl.Size = New System.Drawing.Size(207, 442)
        Me.LeftPaneTabControl.TabIndex = 1
        '
        'tpMenu
        '
        Me.tpMenu.Controls.Add(Me.txtTreeViewSearch)
        Me.tpMenu.Controls.Add(Me.tvMenu)
        Me.tpMenu.Location = New System.Drawing.Point(4, 25)
        Me.tpMenu.Name = "tpMenu"
        Me.tpMenu.Size = New System.Drawing.Size(199, 413)
        Me.tpMenu.TabIndex = 0
        Me.tpMenu.Tag = 207
        Me.tpMenu.Text = "Menu"
        Me.tpMenu.UseVisualStyleBackColor = True
        '
        'txtTreeViewSearch
        '
        Me.txtTreeViewSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtTreeViewSearch.Location = New System.Drawing.Point(0, 0)
        Me.txtTreeViewSearch.Name = "txtTreeViewSearch"
        Me.txtTreeViewSearch.Size = New System.Drawing.Size(199, 23)
        Me.txtTreeViewSearch.TabIndex = 36
        Me.txtTreeViewSearch.Text = "Search... (Ctrl-H)"
        '
        'tvMenu
        '
        Me.tvMenu.draderexName = Nothing
        Me.tvMenu.draderexNumber = 0
        Me.tvMenu.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tvMenu.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvMenu.Indent = 15
        Me.tvMenu.Location = New System.Drawing.Point(0, 29)
        Me.tvMenu.Name = "tvMenu"
        Me.tvMenu.Size = New System.Drawing.Size(199, 384)
        Me.tvMenu.TabIndex = 37
        '
        'tpFavorites
        '
        Me.tpFavorites.AutoScroll = True
        Me.tpFavorites.BackColor = System.Drawing.Color.Transparent
        Me.tpFavorites.Location = New System.Drawing.Point(4, 25)
        Me.tpFavorites.Name = "tpFavorites"
        Me.tpFavorites.Size = New System.Drawing.Size(199, 413)
        Me.tpFavorites.TabIndex = 1
        Me.tpFavorites.Text = "Favorites"
        '
        'tpFiles
        '
        Me.tpFiles.AutoScroll = True
        Me.tpFiles.BackColor = System.Drawing.Color.Transparent
        Me.tpFiles.Location = New System.Drawing.Point(4, 25)
        Me.tpFiles.Name = "tpFiles"
        Me.tpFiles.Size = New System.Drawing.Size(199, 413)
        Me.tpFiles.TabIndex = 2
        Me.tpFiles.Text = "Files"
        Me.tpFiles.UseVisualStyleBackColor = True
        '
        'AmsMenu
        '
        Me.AmsMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AmsMenu.Location = New System.Drawing.Point(0, 0)
        Me.AmsMenu.Name = "AmsOutlookBarMenu"
        Me.AmsMenu.Size = New System.Drawing.Size(199, 429)
        '
        'C1OutPageMenu
        '
        Me.C1OutPageMenu.Name = "C1OutPageMenu"
        Me.C1OutPageMenu.Size = New System.Drawing.Size(199, 393)
        Me.C1OutPageMenu.Tag = "AMS"
        Me.C1OutPageMenu.Text = "Ams Menu"
        '
        'AmsFavorites
        '
        Me.AmsFavorites.Dock = System.Windows.Forms.DockStyle.Top
        Me.AmsFavorites.Location = New System.Drawing.Point(0, 0)
        Me.AmsFavorites.Name = "AmsOutlookBarFavorites"
        Me.AmsFavorites.ShowScrollButtons = False
        Me.AmsFavorites.Size = New System.Drawing.Size(199, 429)
        Me.AmsFavorites.VisualStyle = CType(10, C1.Win.C1Command.VisualStyle)
        Me.AmsFavorites.VisualStyleBase = CType(10, C1.Win.C1Command.VisualStyle)
        '
        'AmsFiles
        '
        Me.AmsFiles.BackColor = System.Drawing.Color.Silver
        Me.AmsFiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.AmsFiles.Location = New System.Drawing.Point(0, 0)
        Me.AmsFiles.Name = "AmsOutlookBarFiles"
        Me.AmsFiles.Size = New System.Drawing.Size(199, 429)
        Me.AmsFiles.VisualStyle = CType(0, C1.Win.C1Command.VisualStyle)
        '
        'mImageList
        '
        Me.mImageList.ImageStream = CType(resources.GetObject("mImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.mImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.mImageList.Images.SetKeyName(0, "")
        Me.mImageList.Images.SetKeyName(1, "")
        Me.mImageList.Images.SetKeyName(2, "")
        Me.mImageList.Images.SetKeyName(3, "")
        Me.mImageList.Images.SetKeyName(4, "")
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFile, Me.tsmiConnections, Me.tsmiView, Me.tsmiOptions, Me.tsmiHelp, Me.tsmiAltK, Me.tsmiAltJ})
        Me.MenuStrip1.Location = New System.Drawing.Point(1, 1)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(966, 27)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'tsmiFile
        '
        Me.tsmiFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFileOpen, Me.ToolStripSeparator1, Me.tsmiFilePrintScreen, Me.ToolStripSeparator2, Me.tsmiFileExit})
        Me.tsmiFile.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.tsmiFile.MergeIndex = 0
        Me.tsmiFile.Name = "tsmiFile"
        Me.tsmiFile.Size = New System.Drawing.Size(41, 23)
        Me.tsmiFile.Text = "&File"
        '
        'tsmiFileOpen
        '
        Me.tsmiFileOpen.Image = CType(resources.GetObject("tsmiFileOpen.Image"), System.Drawing.Image)
        Me.tsmiFileOpen.Name = "tsmiFileOpen"
        Me.tsmiFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.tsmiFileOpen.Size = New System.Drawing.Size(181, 30)
        Me.tsmiFileOpen.Text = "&Open..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(178, 6)
        '
        'tsmiFilePrintScreen
        '
        Me.tsmiFilePrintScreen.Image = My.Resources.Resources.printing
        Me.tsmiFilePrintScreen.Name = "tsmiFilePrintScreen"
        Me.tsmiFilePrintScreen.Size = New System.Drawing.Size(181, 30)
        Me.tsmiFilePrintScreen.Text = "Print Scree&n"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(178, 6)
        '
        'tsmiFileExit
        '
        Me.tsmiFileExit.Image = My.Resources.Resources.file___exit
        Me.tsmiFileExit.Name = "tsmiFileExit"
        Me.tsmiFileExit.Size = New System.Drawing.Size(181, 30)
        Me.tsmiFileExit.Text = "E&xit"
        '
        'tsmiConnections
        '
        Me.tsmiConnections.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiConnectionsManage, Me.tsmiConnectionsReConnect, Me.tsmiConnectionsDisconnect})
        Me.tsmiConnections.Name = "tsmiConnections"
        Me.tsmiConnections.Size = New System.Drawing.Size(97, 23)
        Me.tsmiConnections.Text = "&Connections"
        '
        'tsmiConnectionsManage
        '
        Me.tsmiConnectionsManage.Image = My.Resources.Resources.manage_connections
        Me.tsmiConnectionsManage.Name = "tsmiConnectionsManage"
        Me.tsmiConnectionsManage.Size = New System.Drawing.Size(158, 30)
        Me.tsmiConnectionsManage.Text = "&Manage..."
        '
        'tsmiConnectionsReConnect
        '
        Me.tsmiConnectionsReConnect.Image = My.Resources.Resources.connect
        Me.tsmiConnectionsReConnect.Name = "tsmiConnectionsReConnect"
        Me.tsmiConnectionsReConnect.Size = New System.Drawing.Size(158, 30)
        Me.tsmiConnectionsReConnect.Text = "&Re-Connect"
        '
        'tsmiConnectionsDisconnect
        '
        Me.tsmiConnectionsDisconnect.Image = My.Resources.Resources.disconnect
        Me.tsmiConnectionsDisconnect.Name = "tsmiConnectionsDisconnect"
        Me.tsmiConnectionsDisconnect.Size = New System.Drawing.Size(158, 30)
        Me.tsmiConnectionsDisconnect.Text = "&Disconnect"
        '
        'tsmiView
        '
        Me.tsmiView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiViewToolbar, Me.tsmiViewStatusbar, Me.tsmiViewMenus, Me.tsmiViewConnectionInfo, Me.ToolStripSeparator3, Me.tsmiViewFullScreen, Me.tsmiViewSnap, Me.ToolStripSeparator4, Me.tsmiViewGoToCommandLine, Me.tsmiViewJumpToNextScreen})
        Me.tsmiView.Name = "tsmiView"
        Me.tsmiView.Size = New System.Drawing.Size(50, 23)
        Me.tsmiView.Text = "&View"
        '
        'tsmiViewToolbar
        '
        Me.tsmiViewToolbar.Image = My.Resources.Resources.view____toolbar
        Me.tsmiViewToolbar.Name = "tsmiViewToolbar"
        Me.tsmiViewToolbar.Size = New System.Drawing.Size(334, 30)
        Me.tsmiViewToolbar.Text = "&Toolbar"
        '
        'tsmiViewStatusbar
        '
        Me.tsmiViewStatusbar.Image = My.Resources.Resources.view____status_bar
        Me.tsmiViewStatusbar.Name = "tsmiViewStatusbar"
        Me.tsmiViewStatusbar.Size = New System.Drawing.Size(334, 30)
        Me.tsmiViewStatusbar.Text = "&Statusbar"
        '
        'tsmiViewMenus
        '
        Me.tsmiViewMenus.Image = My.Resources.Resources.menu_tree_opt3_open
        Me.tsmiViewMenus.Name = "tsmiViewMenus"
        Me.tsmiViewMenus.Size = New System.Drawing.Size(334, 30)
        Me.tsmiViewMenus.Text = "&Menus (Show/Hide Left pane)      Ctrl+Q"
        '
        'tsmiViewConnectionInfo
        '
        Me.tsmiViewConnectionInfo.Image = My.Resources.Resources.view____connection_info
        Me.tsmiViewConnectionInfo.Name = "tsmiViewConnectionInfo"
        Me.tsmiViewConnectionInfo.Size = New System.Drawing.Size(334, 30)
        Me.tsmiViewConnectionInfo.Text = "Connection &Information"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(331, 6)
        '
        'tsmiViewFullScreen
        '
        Me.tsmiViewFullScreen.Image = My.Resources.Resources.fullscreen
        Me.tsmiViewFullScreen.Name = "tsmiViewFullScreen"
        Me.tsmiViewFullScreen.Size = New System.Drawing.Size(334, 30)
        Me.tsmiViewFullScreen.Text = "Full Screen                                      F11"
        '
        'tsmiViewSnap
        '
        Me.tsmiViewSnap.Image = My.Resources.Resources.view___snap_out
        Me.tsmiViewSnap.Name = "tsmiViewSnap"
        Me.tsmiViewSnap.Size = New System.Drawing.Size(334, 30)
        Me.tsmiViewSnap.Text = "Snap                                Ctrl+Shift+L"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(331, 6)
        '
        'tsmiViewGoToCommandLine
        '
        Me.tsmiViewGoToCommandLine.Image = My.Resources.Resources.view____goto_cmd_line
        Me.tsmiViewGoToCommandLine.Name = "tsmiViewGoToCommandLine"
        Me.tsmiViewGoToCommandLine.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.tsmiViewGoToCommandLine.Size = New System.Drawing.Size(334, 30)
        Me.tsmiViewGoToCommandLine.Text = "Go to &Command Line"
        '
        'tsmiViewJumpToNextScreen
        '
        Me.tsmiViewJumpToNextScreen.Image = My.Resources.Resources.rocket_right
        Me.tsmiViewJumpToNextScreen.Name = "tsmiViewJumpToNextScreen"
        Me.tsmiViewJumpToNextScreen.ShortcutKeyDisplayString = "Ctrl+Tab"
        Me.tsmiViewJumpToNextScreen.Size = New System.Drawing.Size(334, 30)
        Me.tsmiViewJumpToNextScreen.Text = "&Jump to Next Screen"
        '
        'tsmiOptions
        '
        Me.tsmiOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiOptionsEnvironmentScheme, Me.tsmiOptionsMaintainUserDefinedToolbar, Me.tsmiOptionsLockSession, Me.tsmiOptionsRefreshLookupTables, Me.tsmiOptionsResetTypeAhead})
        Me.tsmiOptions.Name = "tsmiOptions"
        Me.tsmiOptions.Size = New System.Drawing.Size(70, 23)
        Me.tsmiOptions.Text = "&Options"
        '
        'tsmiOptionsEnvironmentScheme
        '
        Me.tsmiOptionsEnvironmentScheme.Image = My.Resources.Resources.options___Enviro_Scheme_opt1
        Me.tsmiOptionsEnvironmentScheme.Name = "tsmiOptionsEnvironmentScheme"
        Me.tsmiOptionsEnvironmentScheme.Size = New System.Drawing.Size(350, 30)
        Me.tsmiOptionsEnvironmentScheme.Text = "&AMS Client Configuration..."
        '
        'tsmiOptionsMaintainUserDefinedToolbar
        '
        Me.tsmiOptionsMaintainUserDefinedToolbar.Image = My.Resources.Resources.edit_user_toolbar
        Me.tsmiOptionsMaintainUserDefinedToolbar.Name = "tsmiOptionsMaintainUserDefinedToolbar"
        Me.tsmiOptionsMaintainUserDefinedToolbar.Size = New System.Drawing.Size(350, 30)
        Me.tsmiOptionsMaintainUserDefinedToolbar.Text = "Maintain &User Defined Toolbar..."
        '
        'tsmiOptionsLockSession
        '
        Me.tsmiOptionsLockSession.Image = My.Resources.Resources.lock_session
        Me.tsmiOptionsLockSession.Name = "tsmiOptionsLockSession"
        Me.tsmiOptionsLockSession.Size = New System.Drawing.Size(350, 30)
        Me.tsmiOptionsLockSession.Text = "&Lock Session"
        '
        'tsmiOptionsRefreshLookupTables
        '
        Me.tsmiOptionsRefreshLookupTables.Image = My.Resources.Resources.refresh1
        Me.tsmiOptionsRefreshLookupTables.Name = "tsmiOptionsRefreshLookupTables"
        Me.tsmiOptionsRefreshLookupTables.Size = New System.Drawing.Size(350, 30)
        Me.tsmiOptionsRefreshLookupTables.Text = "&Refresh Lookup Tables for the active screen"
        '
        'tsmiOptionsResetTypeAhead
        '
        Me.tsmiOptionsResetTypeAhead.Image = My.Resources.Resources.options___reset_typeahead
        Me.tsmiOptionsResetTypeAhead.Name = "tsmiOptionsResetTypeAhead"
        Me.tsmiOptionsResetTypeAhead.Size = New System.Drawing.Size(350, 30)
        Me.tsmiOptionsResetTypeAhead.Text = "Reset &Type Ahead"
        '
        'tsmiHelp
        '
        Me.tsmiHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiGetHelpWithDraderexSoftware, Me.DraderexSoftwareDocumentationWebsiteToolStripMenuItem, Me.DRADEREXUserForumWebsiteToolStripMenuItem, Me.tsmiHelpUsingZalsaVioHelp, Me.tsmiRevisionHistory, Me.ToolStripSeparator5, Me.tsmiHelpAbout})
        Me.tsmiHelp.Name = "tsmiHelp"
        Me.tsmiHelp.Size = New System.Drawing.Size(49, 23)
        Me.tsmiHelp.Text = "&Help"
        '
        'tsmiGetHelpWithDraderexSoftware
        '
        Me.tsmiGetHelpWithDraderexSoftware.Enabled = False
        Me.tsmiGetHelpWithDraderexSoftware.Name = "tsmiGetHelpWithDraderexSoftware"
        Me.tsmiGetHelpWithDraderexSoftware.Size = New System.Drawing.Size(280, 30)
        Me.tsmiGetHelpWithDraderexSoftware.Text = "Get help with AMS software..."
        '
        'DraderexSoftwareDocumentationWebsiteToolStripMenuItem
        '
        Me.DraderexSoftwareDocumentationWebsiteToolStripMenuItem.Enabled = False
        Me.DraderexSoftwareDocumentationWebsiteToolStripMenuItem.Name = "DraderexSoftwareDocumentationWebsiteToolStripMenuItem"
        Me.DraderexSoftwareDocumentationWebsiteToolStripMenuItem.Size = New System.Drawing.Size(280, 30)
        Me.DraderexSoftwareDocumentationWebsiteToolStripMenuItem.Text = "AMS Software Documentation..."
        '
        'DRADEREXUserForumWebsiteToolStripMenuItem
        '
        Me.DRADEREXUserForumWebsiteToolStripMenuItem.Enabled = False
        Me.DRADEREXUserForumWebsiteToolStripMenuItem.Name = "DRADEREXUserForumWebsiteToolStripMenuItem"
        Me.DRADEREXUserForumWebsiteToolStripMenuItem.Size = New System.Drawing.Size(280, 30)
        Me.DRADEREXUserForumWebsiteToolStripMenuItem.Text = "AMS Community Forum..."
        '
        'tsmiHelpUsingZalsaVioHelp
        '
        Me.tsmiHelpUsingZalsaVioHelp.Enabled = False
        Me.tsmiHelpUsingZalsaVioHelp.Name = "tsmiHelpUsingZalsaVioHelp"
        Me.tsmiHelpUsingZalsaVioHelp.Size = New System.Drawing.Size(280, 30)
        Me.tsmiHelpUsingZalsaVioHelp.Text = "&Using the AMS Client..."
        '
        'tsmiRevisionHistory
        '
        Me.tsmiRevisionHistory.Name = "tsmiRevisionHistory"
        Me.tsmiRevisionHistory.Size = New System.Drawing.Size(280, 30)
        Me.tsmiRevisionHistory.Text = "AMS Client &Revision History"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(277, 6)
        '
        'tsmiHelpAbout
        '
        Me.tsmiHelpAbout.Image = My.Resources.Resources.help_____about_ams_client
        Me.tsmiHelpAbout.Name = "tsmiHelpAbout"
        Me.tsmiHelpAbout.Size = New System.Drawing.Size(280, 30)
        Me.tsmiHelpAbout.Text = "&About..."
        '
        'tsmiAltK
        '
        Me.tsmiAltK.Name = "tsmiAltK"
        Me.tsmiAltK.Size = New System.Drawing.Size(29, 23)
        Me.tsmiAltK.Text = "&K"
        Me.tsmiAltK.Visible = False
        '
        'tsmiAltJ
        '
        Me.tsmiAltJ.Name = "tsmiAltJ"
        Me.tsmiAltJ.Size = New System.Drawing.Size(26, 23)
        Me.tsmiAltJ.Text = "&J"
        Me.tsmiAltJ.Visible = False
        '
        'ToolStripPanel1
        '
        Me.ToolStripPanel1.Controls.Add(Me.tsMain)
        Me.ToolStripPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStripPanel1.Location = New System.Drawing.Point(1, 28)
        Me.ToolStripPanel1.Name = "ToolStripPanel1"
        Me.ToolStripPanel1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanel1.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanel1.Size = New System.Drawing.Size(966, 31)
        '
        'tsMain
        '
        Me.tsMain.Dock = System.Windows.Forms.DockStyle.None
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.ImageList = Me.ImageList1
        Me.tsMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbOpen, Me.tsbSave, Me.tsbCopy, Me.tsbPrint, Me.tsbLockSession, Me.tsbManageConnections, Me.tsbConnect, Me.tsbTreeView, Me.tsbFullScreen, Me.tsbPriorScreen, Me.tsbNextScreen, Me.tsbPrintScreen, Me.tsbRefresh, Me.tsbClearField, Me.tsbClearAllFields, Me.tbsSize, Me.tsbUserDefinedToolbar})
        Me.tsMain.Location = New System.Drawing.Point(3, 0)
        Me.tsMain.MouseEvntArgs = Nothing
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Size = New System.Drawing.Size(479, 31)
        Me.tsMain.TabIndex = 0
        '
        'tsbOpen
        '
        Me.tsbOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbOpen.Image = My.Resources.Resources.open_opt2
        Me.tsbOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOpen.Name = "tsbOpen"
        Me.tsbOpen.Size = New System.Drawing.Size(28, 28)
        Me.tsbOpen.Tag = "Open"
        Me.tsbOpen.Text = "Open"
        Me.tsbOpen.ToolTipText = "Open (Ctrl-O)"
        '
        'tsbSave
        '
        Me.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSave.Image = My.Resources.Resources.save1
        Me.tsbSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSave.Name = "tsbSave"
        Me.tsbSave.Size = New System.Drawing.Size(28, 28)
        Me.tsbSave.Tag = "Save"
        Me.tsbSave.Text = "Save"
        Me.tsbSave.ToolTipText = "Save (Ctrl-S)"
        '
        'tsbCopy
        '
        Me.tsbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCopy.Image = My.Resources.Resources.copy_to_clipboard
        Me.tsbCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCopy.Name = "tsbCopy"
        Me.tsbCopy.Size = New System.Drawing.Size(28, 28)
        Me.tsbCopy.Tag = "Copy"
        Me.tsbCopy.Text = "f"
        Me.tsbCopy.ToolTipText = "Copy to Clipboard (Ctrl-C)"
        '
        'tsbPrint
        '
        Me.tsbPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrint.Image = My.Resources.Resources.printing
        Me.tsbPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrint.Name = "tsbPrint"
        Me.tsbPrint.Size = New System.Drawing.Size(28, 28)
        Me.tsbPrint.Tag = "Print"
        Me.tsbPrint.Text = "Print"
        Me.tsbPrint.ToolTipText = "Print (Ctrl-P)"
        '
        'tsbLockSession
        '
        Me.tsbLockSession.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLockSession.Image = My.Resources.Resources.lock_session
        Me.tsbLockSession.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLockSession.Name = "tsbLockSession"
        Me.tsbLockSession.Size = New System.Drawing.Size(28, 28)
        Me.tsbLockSession.Tag = "LockSession"
        Me.tsbLockSession.Text = "Lock the Session"
        '
        'tsbManageConnections
        '
        Me.tsbManageConnections.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbManageConnections.Image = My.Resources.Resources.manage_connections
        Me.tsbManageConnections.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbManageConnections.Name = "tsbManageConnections"
        Me.tsbManageConnections.Size = New System.Drawing.Size(28, 28)
        Me.tsbManageConnections.Tag = "ManageConnections"
        Me.tsbManageConnections.Text = "Manage Connections"
        '
        'tsbConnect
        '
        Me.tsbConnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbConnect.Image = My.Resources.Resources.connect
        Me.tsbConnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbConnect.Name = "tsbConnect"
        Me.tsbConnect.Size = New System.Drawing.Size(28, 28)
        Me.tsbConnect.Tag = "Connect"
        Me.tsbConnect.Text = "Connect to AMS server"
        '
        'tsbTreeView
        '
        Me.tsbTreeView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbTreeView.Image = My.Resources.Resources.menu_tree_opt3_open
        Me.tsbTreeView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTreeView.Name = "tsbTreeView"
        Me.tsbTreeView.Size = New System.Drawing.Size(28, 28)
        Me.tsbTreeView.Tag = "TreeView"
        Me.tsbTreeView.Text = "TreeView"
        Me.tsbTreeView.ToolTipText = "Show/Hide TreeView Menus (Ctrl-Q)"
        '
        'tsbFullScreen
        '
        Me.tsbFullScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFullScreen.Image = My.Resources.Resources.fullscreen
        Me.tsbFullScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFullScreen.Name = "tsbFullScreen"
        Me.tsbFullScreen.Size = New System.Drawing.Size(28, 28)
        Me.tsbFullScreen.Tag = "FullScreen"
        Me.tsbFullScreen.Text = "Full Screen"
        Me.tsbFullScreen.ToolTipText = "Full Screen (F11)"
        '
        'tsbPriorScreen
        '
        Me.tsbPriorScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPriorScreen.Image = My.Resources.Resources.rocket_left
        Me.tsbPriorScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPriorScreen.Name = "tsbPriorScreen"
        Me.tsbPriorScreen.Size = New System.Drawing.Size(28, 28)
        Me.tsbPriorScreen.Tag = "PriorScreen"
        Me.tsbPriorScreen.Text = "Prior screen"
        Me.tsbPriorScreen.ToolTipText = "Prior screen (Ctrl-Shift-Tab)"
        '
        'tsbNextScreen
        '
        Me.tsbNextScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNextScreen.Image = My.Resources.Resources.rocket_right
        Me.tsbNextScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNextScreen.Name = "tsbNextScreen"
        Me.tsbNextScreen.Size = New System.Drawing.Size(28, 28)
        Me.tsbNextScreen.Tag = "NextScreen"
        Me.tsbNextScreen.Text = "Next screen"
        Me.tsbNextScreen.ToolTipText = "Next screen (Ctrl-Tab)"
        '
        'tsbPrintScreen
        '
        Me.tsbPrintScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintScreen.Image = My.Resources.Resources.screenshot_opt2
        Me.tsbPrintScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrintScreen.Name = "tsbPrintScreen"
        Me.tsbPrintScreen.Size = New System.Drawing.Size(28, 28)
        Me.tsbPrintScreen.Tag = "PrintScreen"
        Me.tsbPrintScreen.Text = "Print Screen - Captures an image of the active screen and prints it."
        '
        'tsbRefresh
        '
        Me.tsbRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRefresh.Image = My.Resources.Resources.refresh1
        Me.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefresh.Name = "tsbRefresh"
        Me.tsbRefresh.Size = New System.Drawing.Size(28, 28)
        Me.tsbRefresh.Tag = "Refresh"
        Me.tsbRefresh.Text = "Refresh Lookup Tables"
        '
        'tsbClearField
        '
        Me.tsbClearField.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbClearField.Image = My.Resources.Resources.clear_cur_field
        Me.tsbClearField.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClearField.Name = "tsbClearField"
        Me.tsbClearField.Size = New System.Drawing.Size(28, 28)
        Me.tsbClearField.Tag = "ClearField"
        Me.tsbClearField.Text = "Clears the current field (Alt-K)"
        '
        'tsbClearAllFields
        '
        Me.tsbClearAllFields.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbClearAllFields.Image = My.Resources.Resources.clear_all_field
        Me.tsbClearAllFields.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClearAllFields.Name = "tsbClearAllFields"
        Me.tsbClearAllFields.Size = New System.Drawing.Size(28, 28)
        Me.tsbClearAllFields.Tag = "ClearAllFields"
        Me.tsbClearAllFields.Text = "Clears all open fields on the current screen (Alt-J)"
        '
        'tbsSize
        '
        Me.tbsSize.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbsSize.Image = My.Resources.Resources.FontSize
        Me.tbsSize.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbsSize.Name = "tbsSize"
        Me.tbsSize.Size = New System.Drawing.Size(28, 28)
        Me.tbsSize.Tag = "Size"
        Me.tbsSize.Text = "ToolStripButton1"
        Me.tbsSize.ToolTipText = "Change Size Of Font, Toolbar, Statusbar"
        '
        'tsbUserDefinedToolbar
        '
        Me.tsbUserDefinedToolbar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUserDefinedToolbar.Image = My.Resources.Resources.edit_user_toolbar
        Me.tsbUserDefinedToolbar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUserDefinedToolbar.Name = "tsbUserDefinedToolbar"
        Me.tsbUserDefinedToolbar.Size = New System.Drawing.Size(28, 28)
        Me.tsbUserDefinedToolbar.Tag = "UserDefinedToolbar"
        Me.tsbUserDefinedToolbar.Text = "Maintain User Defined Toolbar"
        '
        'tsUserDefined
        '
        Me.tsUserDefined.Dock = System.Windows.Forms.DockStyle.None
        Me.tsUserDefined.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsUserDefined.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsUserDefined.Location = New System.Drawing.Point(490, 28)
        Me.tsUserDefined.MouseEvntArgs = Nothing
        Me.tsUserDefined.Name = "tsUserDefined"
        Me.tsUserDefined.Size = New System.Drawing.Size(102, 25)
        Me.tsUserDefined.TabIndex = 1
        Me.tsUserDefined.Text = "User Defined Toolbar"
        '
        'Splitter1
        '
        Me.Splitter1.AnimationDelay = 10
        Me.Splitter1.AnimationStep = 10
        Me.Splitter1.BorderStyle3D = System.Windows.Forms.Border3DStyle.Flat
        Me.Splitter1.ControlToHide = Me.LeftPaneTabControl
        Me.Splitter1.ExpandParentForm = False
        Me.Splitter1.Location = New System.Drawing.Point(208, 59)
        Me.Splitter1.MyWidth = TreeViewCtxFontItemNum
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabIndex = 5
        Me.Splitter1.TabStop = False
        Me.Splitter1.UseAnimations = False
        Me.Splitter1.VisualStyle = NJFLib.Controls.VisualStyles.DoubleDots
        '
        'StatusBarMdiMain1
        '
        Me.StatusBarMdiMain1.AmsCompany = Nothing
        Me.StatusBarMdiMain1.AmsInsertOn = False
        Me.StatusBarMdiMain1.AmsShowDate = True
        Me.StatusBarMdiMain1.AmsShowTime = True
        Me.StatusBarMdiMain1.AmsUser = Nothing
        Me.StatusBarMdiMain1.AmsWriteLock = True
        Me.StatusBarMdiMain1.AmsWriteLockImage = Nothing
        Me.StatusBarMdiMain1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusBarMdiMain1.Location = New System.Drawing.Point(1, 501)
        Me.StatusBarMdiMain1.Name = "StatusBarMdiMain1"
        Me.StatusBarMdiMain1.Size = New System.Drawing.Size(966, 25)
        Me.StatusBarMdiMain1.StatusText = ""
        Me.StatusBarMdiMain1.TabIndex = 2
        Me.StatusBarMdiMain1.TabStop = True
        '
        'C1OutPageFavorites
        '
        Me.C1OutPageFavorites.Name = "C1OutPageFavorites"
        Me.C1OutPageFavorites.OutPageGuid = Nothing
        Me.C1OutPageFavorites.Size = New System.Drawing.Size(199, 393)
        Me.C1OutPageFavorites.Tag = ""
        Me.C1OutPageFavorites.Text = "My Favorites"
        '
        'C1ToolBar2
        '
        Me.C1ToolBar2.AccessibleName = "Tool Bar"
        Me.C1ToolBar2.AutoSize = False
        Me.C1ToolBar2.BackColor = System.Drawing.SystemColors.Window
        Me.C1ToolBar2.Border.LeftEdge = False
        Me.C1ToolBar2.Border.RightEdge = False
        Me.C1ToolBar2.Border.TopEdge = False
        Me.C1ToolBar2.ButtonAlign = System.Drawing.StringAlignment.Near
        Me.C1ToolBar2.ButtonLayoutVert = CType(1, C1.Win.C1Command.ButtonLayoutEnum)
        Me.C1ToolBar2.ButtonLookEnforceVert = True
        Me.C1ToolBar2.ButtonLookVert = CType((C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text), C1.Win.C1Command.ButtonLookFlags)
        Me.C1ToolBar2.Command1 = Nothing
        Me.C1ToolBar2.CommandHolder = Nothing
        Me.C1ToolBar2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1ToolBar2.Downloaded = False
        Me.C1ToolBar2.Horizontal = False
        Me.C1ToolBar2.Location = New System.Drawing.Point(0, 0)
        Me.C1ToolBar2.Movable = False
        Me.C1ToolBar2.Name = "C1ToolBar2"
        Me.C1ToolBar2.Size = New System.Drawing.Size(199, 393)
        Me.C1ToolBar2.Text = "Page 1"
        Me.C1ToolBar2.VisualStyle = CType(0, C1.Win.C1Command.VisualStyle)
        '
        'C1OutPageInbox
        '
        Me.C1OutPageInbox.Name = "C1OutPageInbox"
        Me.C1OutPageInbox.OutPageGuid = Nothing
        Me.C1OutPageInbox.Size = New System.Drawing.Size(199, 393)
        Me.C1OutPageInbox.Tag = "AMS"
        Me.C1OutPageInbox.Text = "InBox"
        '
        'C1OutPageDeleted
        '
        Me.C1OutPageDeleted.Name = "C1OutPageDeleted"
        Me.C1OutPageDeleted.OutPageGuid = Nothing
        Me.C1OutPageDeleted.Size = New System.Drawing.Size(199, 375)
        Me.C1OutPageDeleted.Tag = "AMS"
        Me.C1OutPageDeleted.Text = "Deleted"
        '
        'mdiMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(968, 527)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.tsUserDefined)
        Me.Controls.Add(Me.LeftPaneTabControl)
        Me.Controls.Add(Me.StatusBarMdiMain1)
        Me.Controls.Add(Me.ToolStripPanel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "mdiMain"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AMS"
        Me.LeftPaneTabControl.ResumeLayout(False)
        Me.tpMenu.ResumeLayout(False)
        Me.tpMenu.PerformLayout()
        CType(Me.AmsMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmsFavorites, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmsFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStripPanel1.ResumeLayout(False)
        Me.ToolStripPanel1.PerformLayout()
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class

Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)

    End Sub

    '''''''''''''''''''''''''''''''''''''''''''
    ' Windows Forms Designer Code
    '''''''''''''''''''''''''''''''''''''''''''
    Friend WithEvents mMainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents mmiFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiPageSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiSend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mToolBar As System.Windows.Forms.ToolStrip
    Friend WithEvents mImageList As System.Windows.Forms.ImageList
    Friend WithEvents mmiHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mtbbOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents mtbbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents mtbbSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mtbbPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents mtbbSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mtbbHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents mmiEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiFindNext As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiEditSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiFullScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiFitInWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiFitWidth As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiViewSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiViewSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiViewSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiSinglePage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiContinuous As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiFileSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiFileSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiFileSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiFileSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiFileSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiFileSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mViewer As TalmeLio.Viewer
    Friend WithEvents mmiZoomIn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiZoomOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiZoomTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiViewSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiViewSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiShowMargins As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiFindPrevious As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiSelectCurrentPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mtbbCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents mtbbSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiEditSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mViewerToolbar As TalmeLio.ViewerToolbar
    Friend WithEvents mmiEditSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiPreferences As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tspMain As System.Windows.Forms.ToolStripPanel
    Friend WithEvents milViewer As System.Windows.Forms.ImageList

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.mMainMenu = New System.Windows.Forms.MenuStrip()
        Me.mmiFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFileSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFileSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFileSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFileSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiPageSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFileSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiSend = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFileSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiEditSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiSelectCurrentPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiEditSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiFind = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFindNext = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFindPrevious = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiEditSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiPreferences = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiToolbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiViewSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiFullScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiViewSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiZoomIn = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiZoomOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiZoomTo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiViewSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiFitInWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiFitWidth = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiViewSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiSinglePage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiContinuous = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiViewSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mmiShowMargins = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mmiAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mToolBar = New System.Windows.Forms.ToolStrip()
        Me.mImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.mtbbOpen = New System.Windows.Forms.ToolStripButton()
        Me.mtbbSave = New System.Windows.Forms.ToolStripButton()
        Me.mtbbSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mtbbCopy = New System.Windows.Forms.ToolStripButton()
        Me.mtbbSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mtbbPrint = New System.Windows.Forms.ToolStripButton()
        Me.mtbbSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mtbbHelp = New System.Windows.Forms.ToolStripButton()
        Me.tspMain = New System.Windows.Forms.ToolStripPanel()
        Me.milViewer = New System.Windows.Forms.ImageList(Me.components)
        Me.mViewer = New TalmeLio.Viewer()
        Me.mViewerToolbar = New TalmeLio.ViewerToolbar()
        Me.mMainMenu.SuspendLayout()
        Me.mToolBar.SuspendLayout()
        Me.tspMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'mMainMenu
        '
        Me.mMainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiFile, Me.mmiEdit, Me.mmiView, Me.mmiHelp})
        Me.mMainMenu.Location = New System.Drawing.Point(0, 0)
        Me.mMainMenu.Name = "mMainMenu"
        Me.mMainMenu.Size = New System.Drawing.Size(855, 24)
        Me.mMainMenu.TabIndex = 1
        '
        'mmiFile
        '
        Me.mmiFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiOpen, Me.mmiClose, Me.mmiFileSeparator1, Me.mmiSaveAs, Me.mmiFileSeparator2, Me.mmiExport, Me.mmiFileSeparator3, Me.mmiProperties, Me.mmiFileSeparator4, Me.mmiPageSetup, Me.mmiPrint, Me.mmiFileSeparator5, Me.mmiSend, Me.mmiFileSeparator6, Me.mmiExit})
        Me.mmiFile.Name = "mmiFile"
        Me.mmiFile.Size = New System.Drawing.Size(37, 20)
        Me.mmiFile.Text = "&File"
        '
        'mmiOpen
        '
        Me.mmiOpen.Name = "mmiOpen"
        Me.mmiOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mmiOpen.Size = New System.Drawing.Size(163, 22)
        Me.mmiOpen.Text = "&Open..."
        '
        'mmiClose
        '
        Me.mmiClose.Name = "mmiClose"
        Me.mmiClose.Size = New System.Drawing.Size(163, 22)
        Me.mmiClose.Text = "&Close"
        '
        'mmiFileSeparator1
        '
        Me.mmiFileSeparator1.Name = "mmiFileSeparator1"
        Me.mmiFileSeparator1.Size = New System.Drawing.Size(160, 6)
        '
        'mmiSaveAs
        '
        Me.mmiSaveAs.Name = "mmiSaveAs"
        Me.mmiSaveAs.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mmiSaveAs.Size = New System.Drawing.Size(163, 22)
        Me.mmiSaveAs.Text = "Save &As..."
        '
        'mmiFileSeparator2
        '
        Me.mmiFileSeparator2.Name = "mmiFileSeparator2"
        Me.mmiFileSeparator2.Size = New System.Drawing.Size(160, 6)
        '
        'mmiExport
        '
        Me.mmiExport.Name = "mmiExport"
        Me.mmiExport.Size = New System.Drawing.Size(163, 22)
        Me.mmiExport.Text = "&Export..."
        '
        'mmiFileSeparator3
        '
        Me.mmiFileSeparator3.Name = "mmiFileSeparator3"
        Me.mmiFileSeparator3.Size = New System.Drawing.Size(160, 6)
        '
        'mmiProperties
        '
        Me.mmiProperties.Name = "mmiProperties"
        Me.mmiProperties.Size = New System.Drawing.Size(163, 22)
        Me.mmiProperties.Text = "Propert&ies..."
        '
        'mmiFileSeparator4
        '
        Me.mmiFileSeparator4.Name = "mmiFileSeparator4"
        Me.mmiFileSeparator4.Size = New System.Drawing.Size(160, 6)
        '
        'mmiPageSetup
        '
        Me.mmiPageSetup.Name = "mmiPageSetup"
        Me.mmiPageSetup.Size = New System.Drawing.Size(163, 22)
        Me.mmiPageSetup.Text = "Page &Setup..."
        '
        'mmiPrint
        '
        Me.mmiPrint.Name = "mmiPrint"
        Me.mmiPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mmiPrint.Size = New System.Drawing.Size(163, 22)
        Me.mmiPrint.Text = "&Print..."
        '
        'mmiFileSeparator5
        '
        Me.mmiFileSeparator5.Name = "mmiFileSeparator5"
        Me.mmiFileSeparator5.Size = New System.Drawing.Size(160, 6)
        '
        'mmiSend
        '
        Me.mmiSend.Name = "mmiSend"
        Me.mmiSend.Size = New System.Drawing.Size(163, 22)
        Me.mmiSend.Text = "Sen&d..."
        '
        'mmiFileSeparator6
        '
        Me.mmiFileSeparator6.Name = "mmiFileSeparator6"
        Me.mmiFileSeparator6.Size = New System.Drawing.Size(160, 6)
        '
        'mmiExit
        '
        Me.mmiExit.Name = "mmiExit"
        Me.mmiExit.Size = New System.Drawing.Size(163, 22)
        Me.mmiExit.Text = "E&xit"
        '
        'mmiEdit
        '
        Me.mmiEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiCopy, Me.mmiEditSeparator1, Me.mmiSelectAll, Me.mmiSelectCurrentPage, Me.mmiEditSeparator2, Me.mmiFind, Me.mmiFindNext, Me.mmiFindPrevious, Me.mmiEditSeparator3, Me.mmiPreferences})
        Me.mmiEdit.Name = "mmiEdit"
        Me.mmiEdit.Size = New System.Drawing.Size(39, 20)
        Me.mmiEdit.Text = "&Edit"
        '
        'mmiCopy
        '
        Me.mmiCopy.Name = "mmiCopy"
        Me.mmiCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mmiCopy.Size = New System.Drawing.Size(219, 22)
        Me.mmiCopy.Text = "&Copy"
        '
        'mmiEditSeparator1
        '
        Me.mmiEditSeparator1.Name = "mmiEditSeparator1"
        Me.mmiEditSeparator1.Size = New System.Drawing.Size(216, 6)
        '
        'mmiSelectAll
        '
        Me.mmiSelectAll.Name = "mmiSelectAll"
        Me.mmiSelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mmiSelectAll.Size = New System.Drawing.Size(219, 22)
        Me.mmiSelectAll.Text = "Select &All"
        '
        'mmiSelectCurrentPage
        '
        Me.mmiSelectCurrentPage.Name = "mmiSelectCurrentPage"
        Me.mmiSelectCurrentPage.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
        Me.mmiSelectCurrentPage.Size = New System.Drawing.Size(219, 22)
        Me.mmiSelectCurrentPage.Text = "Select Current Pa&ge"
        '
        'mmiEditSeparator2
        '
        Me.mmiEditSeparator2.Name = "mmiEditSeparator2"
        Me.mmiEditSeparator2.Size = New System.Drawing.Size(216, 6)
        '
        'mmiFind
        '
        Me.mmiFind.Name = "mmiFind"
        Me.mmiFind.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mmiFind.Size = New System.Drawing.Size(219, 22)
        Me.mmiFind.Text = "&Find..."
        '
        'mmiFindNext
        '
        Me.mmiFindNext.Name = "mmiFindNext"
        Me.mmiFindNext.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.mmiFindNext.Size = New System.Drawing.Size(219, 22)
        Me.mmiFindNext.Text = "Find &Next"
        '
        'mmiFindPrevious
        '
        Me.mmiFindPrevious.Name = "mmiFindPrevious"
        Me.mmiFindPrevious.ShortcutKeys = CType((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.F3), System.Windows.Forms.Keys)
        Me.mmiFindPrevious.Size = New System.Drawing.Size(219, 22)
        Me.mmiFindPrevious.Text = "Find &Previous"
        '
        'mmiEditSeparator3
        '
        Me.mmiEditSeparator3.Name = "mmiEditSeparator3"
        Me.mmiEditSeparator3.Size = New System.Drawing.Size(216, 6)
        '
        'mmiPreferences
        '
        Me.mmiPreferences.Name = "mmiPreferences"
        Me.mmiPreferences.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.mmiPreferences.Size = New System.Drawing.Size(219, 22)
        Me.mmiPreferences.Text = "P&references..."
        '
        'mmiView
        '
        Me.mmiView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiToolbar, Me.mmiViewSeparator1, Me.mmiFullScreen, Me.mmiViewSeparator4, Me.mmiZoomIn, Me.mmiZoomOut, Me.mmiZoomTo, Me.mmiViewSeparator2, Me.mmiFitInWindow, Me.mmiFitWidth, Me.mmiViewSeparator3, Me.mmiSinglePage, Me.mmiContinuous, Me.mmiViewSeparator5, Me.mmiShowMargins})
        Me.mmiView.Name = "mmiView"
        Me.mmiView.Size = New System.Drawing.Size(44, 20)
        Me.mmiView.Text = "&View"
        '
        'mmiToolbar
        '
        Me.mmiToolbar.Name = "mmiToolbar"
        Me.mmiToolbar.Size = New System.Drawing.Size(194, 22)
        Me.mmiToolbar.Text = "&Toolbar"
        '
        'mmiViewSeparator1
        '
        Me.mmiViewSeparator1.Name = "mmiViewSeparator1"
        Me.mmiViewSeparator1.Size = New System.Drawing.Size(191, 6)
        '
        'mmiFullScreen
        '
        Me.mmiFullScreen.Name = "mmiFullScreen"
        Me.mmiFullScreen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.mmiFullScreen.Size = New System.Drawing.Size(194, 22)
        Me.mmiFullScreen.Text = "Full Screen"
        '
        'mmiViewSeparator4
        '
        Me.mmiViewSeparator4.Name = "mmiViewSeparator4"
        Me.mmiViewSeparator4.Size = New System.Drawing.Size(191, 6)
        '
        'mmiZoomIn
        '
        Me.mmiZoomIn.Name = "mmiZoomIn"
        Me.mmiZoomIn.Size = New System.Drawing.Size(194, 22)
        Me.mmiZoomIn.Text = "Zoom In"
        '
        'mmiZoomOut
        '
        Me.mmiZoomOut.Name = "mmiZoomOut"
        Me.mmiZoomOut.Size = New System.Drawing.Size(194, 22)
        Me.mmiZoomOut.Text = "Zoom Out"
        '
        'mmiZoomTo
        '
        Me.mmiZoomTo.Name = "mmiZoomTo"
        Me.mmiZoomTo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mmiZoomTo.Size = New System.Drawing.Size(194, 22)
        Me.mmiZoomTo.Text = "Zoom To..."
        '
        'mmiViewSeparator2
        '
        Me.mmiViewSeparator2.Name = "mmiViewSeparator2"
        Me.mmiViewSeparator2.Size = New System.Drawing.Size(191, 6)
        '
        'mmiFitInWindow
        '
        Me.mmiFitInWindow.Checked = True
        Me.mmiFitInWindow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mmiFitInWindow.Name = "mmiFitInWindow"
        Me.mmiFitInWindow.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.mmiFitInWindow.Size = New System.Drawing.Size(194, 22)
        Me.mmiFitInWindow.Text = "Fit In Window"
        '
        'mmiFitWidth
        '
        Me.mmiFitWidth.Checked = True
        Me.mmiFitWidth.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mmiFitWidth.Name = "mmiFitWidth"
        Me.mmiFitWidth.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.mmiFitWidth.Size = New System.Drawing.Size(194, 22)
        Me.mmiFitWidth.Text = "Fit Width"
        '
        'mmiViewSeparator3
        '
        Me.mmiViewSeparator3.Name = "mmiViewSeparator3"
        Me.mmiViewSeparator3.Size = New System.Drawing.Size(191, 6)
        '
        'mmiSinglePage
        '
        Me.mmiSinglePage.Checked = True
        Me.mmiSinglePage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mmiSinglePage.Name = "mmiSinglePage"
        Me.mmiSinglePage.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.mmiSinglePage.Size = New System.Drawing.Size(194, 22)
        Me.mmiSinglePage.Text = "Single Page"
        '
        'mmiContinuous
        '
        Me.mmiContinuous.Checked = True
        Me.mmiContinuous.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mmiContinuous.Name = "mmiContinuous"
        Me.mmiContinuous.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.mmiContinuous.Size = New System.Drawing.Size(194, 22)
        Me.mmiContinuous.Text = "Continuous"
        '
        'mmiViewSeparator5
        '
        Me.mmiViewSeparator5.Name = "mmiViewSeparator5"
        Me.mmiViewSeparator5.Size = New System.Drawing.Size(191, 6)
        '
        'mmiShowMargins
        '
        Me.mmiShowMargins.Name = "mmiShowMargins"
        Me.mmiShowMargins.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.mmiShowMargins.Size = New System.Drawing.Size(194, 22)
        Me.mmiShowMargins.Text = "Show &Margins"
        '
        'mmiHelp
        '
        Me.mmiHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiAbout})
        Me.mmiHelp.Name = "mmiHelp"
        Me.mmiHelp.Size = New System.Drawing.Size(44, 20)
        Me.mmiHelp.Text = "&Help"
        '
        'mmiAbout
        '
        Me.mmiAbout.Name = "mmiAbout"
        Me.mmiAbout.Size = New System.Drawing.Size(116, 22)
        Me.mmiAbout.Text = "&About..."
        '
        'mToolBar
        '
        Me.mToolBar.Dock = System.Windows.Forms.DockStyle.None
        Me.mToolBar.ImageList = Me.mImageList
        Me.mToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mtbbOpen, Me.mtbbSave, Me.mtbbSeparator1, Me.mtbbCopy, Me.mtbbSeparator2, Me.mtbbPrint, Me.mtbbSeparator3, Me.mtbbHelp})
        Me.mToolBar.Location = New System.Drawing.Point(3, 0)
        Me.mToolBar.Name = "mToolBar"
        Me.mToolBar.Size = New System.Drawing.Size(219, 25)
        Me.mToolBar.TabIndex = 3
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
        Me.mImageList.Images.SetKeyName(5, "MAIL03.ICO")
        '
        'mtbbOpen
        '
        Me.mtbbOpen.ImageIndex = 0
        Me.mtbbOpen.Name = "mtbbOpen"
        Me.mtbbOpen.Size = New System.Drawing.Size(56, 22)
        Me.mtbbOpen.Text = "Open"
        Me.mtbbOpen.ToolTipText = "Open"
        '
        'mtbbSave
        '
        Me.mtbbSave.ImageIndex = 1
        Me.mtbbSave.Name = "mtbbSave"
        Me.mtbbSave.Size = New System.Drawing.Size(64, 22)
        Me.mtbbSave.Text = "SaveAs"
        Me.mtbbSave.ToolTipText = "Save As"
        '
        'mtbbSeparator1
        '
        Me.mtbbSeparator1.Name = "mtbbSeparator1"
        Me.mtbbSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'mtbbCopy
        '
        Me.mtbbCopy.ImageIndex = 2
        Me.mtbbCopy.Name = "mtbbCopy"
        Me.mtbbCopy.Size = New System.Drawing.Size(23, 22)
        Me.mtbbCopy.ToolTipText = "Copy"
        '
        'mtbbSeparator2
        '
        Me.mtbbSeparator2.Name = "mtbbSeparator2"
        Me.mtbbSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'mtbbPrint
        '
        Me.mtbbPrint.ImageIndex = 3
        Me.mtbbPrint.Name = "mtbbPrint"
        Me.mtbbPrint.Size = New System.Drawing.Size(23, 22)
        Me.mtbbPrint.ToolTipText = "Print"
        '
        'mtbbSeparator3
        '
        Me.mtbbSeparator3.Name = "mtbbSeparator3"
        Me.mtbbSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'mtbbHelp
        '
        Me.mtbbHelp.ImageIndex = 4
        Me.mtbbHelp.Name = "mtbbHelp"
        Me.mtbbHelp.Size = New System.Drawing.Size(23, 22)
        Me.mtbbHelp.ToolTipText = "Help"
        '
        'tspMain
        '
        Me.tspMain.Controls.Add(Me.mToolBar)
        Me.tspMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.tspMain.Location = New System.Drawing.Point(0, 24)
        Me.tspMain.Name = "tspMain"
        Me.tspMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.tspMain.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.tspMain.Size = New System.Drawing.Size(855, 25)
        '
        'milViewer
        '
        Me.milViewer.ImageStream = CType(resources.GetObject("milViewer.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.milViewer.TransparentColor = System.Drawing.Color.Transparent
        Me.milViewer.Images.SetKeyName(0, "")
        Me.milViewer.Images.SetKeyName(1, "")
        Me.milViewer.Images.SetKeyName(2, "")
        Me.milViewer.Images.SetKeyName(3, "")
        Me.milViewer.Images.SetKeyName(4, "")
        Me.milViewer.Images.SetKeyName(5, "")
        Me.milViewer.Images.SetKeyName(6, "")
        Me.milViewer.Images.SetKeyName(7, "")
        Me.milViewer.Images.SetKeyName(8, "")
        Me.milViewer.Images.SetKeyName(9, "")
        Me.milViewer.Images.SetKeyName(10, "")
        Me.milViewer.Images.SetKeyName(11, "")
        Me.milViewer.Images.SetKeyName(12, "")
        Me.milViewer.Images.SetKeyName(13, "")
        Me.milViewer.Images.SetKeyName(14, "")
        '
        'mViewer
        '
        Me.mViewer.AutoScrollMinSize = New System.Drawing.Size(1080, 1397)
        Me.mViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mViewer.Location = New System.Drawing.Point(53, 90)
        Me.mViewer.Name = "mViewer"
        Me.mViewer.PageContinuity = TalmeLio.Viewer.PageContinuityType.SinglePage
        Me.mViewer.PageScale = TalmeLio.Viewer.PageScaleType.FitWidth
        Me.mViewer.ShowMargins = False
        Me.mViewer.Size = New System.Drawing.Size(454, 298)
        Me.mViewer.TabIndex = 4
        Me.mViewer.Tool = TalmeLio.Viewer.ToolType.HandTool
        Me.mViewer.ViewerToolbar = Nothing
        '
        'mViewerToolbar
        '
        Me.mViewerToolbar.Location = New System.Drawing.Point(0, 30)
        Me.mViewerToolbar.Name = "mViewerToolbar"
        Me.mViewerToolbar.Size = New System.Drawing.Size(613, 15)
        Me.mViewerToolbar.TabIndex = 5
        '
        'MainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(855, 435)
        Me.Controls.Add(Me.mViewer)
        Me.Controls.Add(Me.tspMain)
        Me.Controls.Add(Me.mMainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mMainMenu
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRADEREX Report Viewer"
        Me.mMainMenu.ResumeLayout(False)
        Me.mMainMenu.PerformLayout()
        Me.mToolBar.ResumeLayout(False)
        Me.mToolBar.PerformLayout()
        Me.tspMain.ResumeLayout(False)
        Me.tspMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

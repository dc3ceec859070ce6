Imports Draderex.Utils

Partial Public Class TextViewer
    Inherits TelvaRen.TelvaRenMDIChildForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            RemoveHandler cUtils.OnMenuFontIndexChange, AddressOf MenuFontChanged
            RemoveHandler cUtils.OnIconHeightChange, AddressOf UpdateToolStripImages
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fgViewer As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents rtbViewer As ViewerRichTextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ViewDocAsMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents miTextViewer As System.Windows.Forms.MenuItem
    Friend WithEvents miGridViewer As System.Windows.Forms.MenuItem
    Friend WithEvents DocRightClickMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctx2SepBar As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctx2SaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctx2Print As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctx2SendTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctx2ViewAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctx2ViewAsTextView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctx2ViewAsGridView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctx2Find As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctx2ViewAsGridViewHeader As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miGridViewerHeader As System.Windows.Forms.MenuItem
    Friend WithEvents FormMenu As SoltaVel.draderexMenuStrip
    Friend WithEvents tsmiFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiSendTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiFullScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSnap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiViewAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTextView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiGridView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiGridViewWHeader As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripPanel1 As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbViewDocAs As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbSendTo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSaveAs As System.Windows.Forms.ToolStripButton
    Friend WithEvents TextViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GridViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GridViewWithHeaderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents ctx2CopyToClipboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctx2ExportToExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OptionsCopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsExportToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbFullScreenToggle As System.Windows.Forms.ToolStripButton
    Friend WithEvents ctx2SelectAll As System.Windows.Forms.ToolStripMenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TextViewer))
        Me.fgViewer = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ViewDocAsMenu = New System.Windows.Forms.ContextMenu()
        Me.miTextViewer = New System.Windows.Forms.MenuItem()
        Me.miGridViewer = New System.Windows.Forms.MenuItem()
        Me.miGridViewerHeader = New System.Windows.Forms.MenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.DocRightClickMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctx2SepBar = New System.Windows.Forms.ToolStripSeparator()
        Me.ctx2SaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2SendTo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2ViewAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2ViewAsTextView = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2ViewAsGridView = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2ViewAsGridViewHeader = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2Find = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2SelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2CopyToClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctx2ExportToExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormMenu = New SoltaVel.draderexMenuStrip()
        Me.tsmiFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiSendTo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiFullScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSnap = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiViewAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTextView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiGridView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiGridViewWHeader = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiFind = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.OptionsCopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsExportToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripPanel1 = New System.Windows.Forms.ToolStripPanel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbViewDocAs = New System.Windows.Forms.ToolStripDropDownButton()
        Me.TextViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GridViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GridViewWithHeaderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSendTo = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrint = New System.Windows.Forms.ToolStripButton()
        Me.tsbSaveAs = New System.Windows.Forms.ToolStripButton()
        Me.tsbFind = New System.Windows.Forms.ToolStripButton()
        Me.tsbFullScreenToggle = New System.Windows.Forms.ToolStripButton()
        Me.rtbViewer = New ViewerRichTextBox()
        CType(Me.fgViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DocRightClickMenu.SuspendLayout()
        Me.FormMenu.SuspendLayout()
        Me.ToolStripPanel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'fgViewer
        '
        Me.fgViewer.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgViewer.AllowEditing = False
        Me.fgViewer.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
        Me.fgViewer.AutoClipboard = True
        Me.fgViewer.ColumnInfo = "5,1,0,0,0,110,Columns:0{Width:24;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fgViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgViewer.Font = New System.Drawing.Font("DRADEREX01", 9.75!)
        Me.fgViewer.Location = New System.Drawing.Point(0, 49)
        Me.fgViewer.Name = "fgViewer"
        Me.fgViewer.Rows.Count = 5
        Me.fgViewer.Rows.DefaultSize = 22
        Me.fgViewer.Size = New System.Drawing.Size(592, 349)
        Me.fgViewer.StyleInfo = resources.GetString("fgViewer.StyleInfo")
        Me.fgViewer.TabIndex = 3
        '
        'ViewDocAsMenu
        '
        Me.ViewDocAsMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miTextViewer, Me.miGridViewer, Me.miGridViewerHeader})
        '
        'miTextViewer
        '
        Me.miTextViewer.Index = 0
        Me.miTextViewer.Shortcut = System.Windows.Forms.Shortcut.CtrlT
        Me.miTextViewer.Text = "&Text View"
        '
        'miGridViewer
        '
        Me.miGridViewer.Index = 1
        Me.miGridViewer.Shortcut = System.Windows.Forms.Shortcut.CtrlG
        Me.miGridViewer.Text = "&Grid View"
        '
        'miGridViewerHeader
        '
        Me.miGridViewerHeader.Index = 2
        Me.miGridViewerHeader.Shortcut = System.Windows.Forms.Shortcut.CtrlH
        Me.miGridViewerHeader.Text = "Grid View w/&Header"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "printing.png")
        Me.ImageList1.Images.SetKeyName(1, "save.png")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "MAIL03.ICO")
        '
        'DocRightClickMenu
        '
        Me.DocRightClickMenu.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.DocRightClickMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctx2SepBar, Me.ctx2SaveAs, Me.ctx2Print, Me.ctx2SendTo, Me.ctx2ViewAs, Me.ctx2Find, Me.ctx2SelectAll, Me.ctx2CopyToClipboard, Me.ctx2ExportToExcel})
        Me.DocRightClickMenu.Name = "ContextMenu2"
        Me.DocRightClickMenu.Size = New System.Drawing.Size(191, 202)
        '
        'ctx2SepBar
        '
        Me.ctx2SepBar.Name = "ctx2SepBar"
        Me.ctx2SepBar.Size = New System.Drawing.Size(187, 6)
        '
        'ctx2SaveAs
        '
        Me.ctx2SaveAs.Name = "ctx2SaveAs"
        Me.ctx2SaveAs.Size = New System.Drawing.Size(190, 24)
        Me.ctx2SaveAs.Text = "Save &As..."
        '
        'ctx2Print
        '
        Me.ctx2Print.Name = "ctx2Print"
        Me.ctx2Print.Size = New System.Drawing.Size(190, 24)
        Me.ctx2Print.Text = "&Print..."
        '
        'ctx2SendTo
        '
        Me.ctx2SendTo.Name = "ctx2SendTo"
        Me.ctx2SendTo.Size = New System.Drawing.Size(190, 24)
        Me.ctx2SendTo.Text = "Send &To..."
        '
        'ctx2ViewAs
        '
        Me.ctx2ViewAs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctx2ViewAsTextView, Me.ctx2ViewAsGridView, Me.ctx2ViewAsGridViewHeader})
        Me.ctx2ViewAs.Name = "ctx2ViewAs"
        Me.ctx2ViewAs.Size = New System.Drawing.Size(190, 24)
        Me.ctx2ViewAs.Text = "&View As"
        '
        'ctx2ViewAsTextView
        '
        Me.ctx2ViewAsTextView.Name = "ctx2ViewAsTextView"
        Me.ctx2ViewAsTextView.Size = New System.Drawing.Size(200, 24)
        Me.ctx2ViewAsTextView.Text = "Text View"
        '
        'ctx2ViewAsGridView
        '
        Me.ctx2ViewAsGridView.Name = "ctx2ViewAsGridView"
        Me.ctx2ViewAsGridView.Size = New System.Drawing.Size(200, 24)
        Me.ctx2ViewAsGridView.Text = "Grid View"
        '
        'ctx2ViewAsGridViewHeader
        '
        Me.ctx2ViewAsGridViewHeader.Name = "ctx2ViewAsGridViewHeader"
        Me.ctx2ViewAsGridViewHeader.Size = New System.Drawing.Size(200, 24)
        Me.ctx2ViewAsGridViewHeader.Text = "Grid View w/Header"
        '
        'ctx2Find
        '
        Me.ctx2Find.Name = "ctx2Find"
        Me.ctx2Find.Size = New System.Drawing.Size(190, 24)
        Me.ctx2Find.Text = "&Find..."
        '
        'ctx2SelectAll
        '
        Me.ctx2SelectAll.Name = "ctx2SelectAll"
        Me.ctx2SelectAll.Size = New System.Drawing.Size(190, 24)
        Me.ctx2SelectAll.Text = "&Select All"
        '
        'ctx2CopyToClipboard
        '
        Me.ctx2CopyToClipboard.Name = "ctx2CopyToClipboard"
        Me.ctx2CopyToClipboard.Size = New System.Drawing.Size(190, 24)
        Me.ctx2CopyToClipboard.Text = "Copy to Clipboard"
        '
        'ctx2ExportToExcel
        '
        Me.ctx2ExportToExcel.Name = "ctx2ExportToExcel"
        Me.ctx2ExportToExcel.Size = New System.Drawing.Size(190, 24)
        Me.ctx2ExportToExcel.Text = "Export to Excel"
        '
        'FormMenu
        '
        Me.FormMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFile, Me.tsmiView, Me.tsmiOptions})
        Me.FormMenu.Location = New System.Drawing.Point(0, 0)
        Me.FormMenu.Name = "FormMenu"
        Me.FormMenu.Size = New System.Drawing.Size(592, 24)
        Me.FormMenu.TabIndex = 8
        Me.FormMenu.Text = "MenuStrip1"
        '
        'tsmiFile
        '
        Me.tsmiFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiClose, Me.ToolStripSeparator1, Me.tsmiSaveAs, Me.ToolStripSeparator2, Me.tsmiPrint, Me.ToolStripSeparator3, Me.tsmiSendTo, Me.ToolStripSeparator6})
        Me.tsmiFile.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.tsmiFile.Name = "tsmiFile"
        Me.tsmiFile.Size = New System.Drawing.Size(37, 20)
        Me.tsmiFile.Text = "&File"
        '
        'tsmiClose
        '
        Me.tsmiClose.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.tsmiClose.MergeIndex = 4
        Me.tsmiClose.Name = "tsmiClose"
        Me.tsmiClose.Size = New System.Drawing.Size(163, 22)
        Me.tsmiClose.Text = "&Close"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.ToolStripSeparator1.MergeIndex = 5
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(160, 6)
        '
        'tsmiSaveAs
        '
        Me.tsmiSaveAs.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.tsmiSaveAs.MergeIndex = 6
        Me.tsmiSaveAs.Name = "tsmiSaveAs"
        Me.tsmiSaveAs.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.tsmiSaveAs.Size = New System.Drawing.Size(163, 22)
        Me.tsmiSaveAs.Text = "Save &As..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.ToolStripSeparator2.MergeIndex = 7
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(160, 6)
        '
        'tsmiPrint
        '
        Me.tsmiPrint.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.tsmiPrint.MergeIndex = 8
        Me.tsmiPrint.Name = "tsmiPrint"
        Me.tsmiPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.tsmiPrint.Size = New System.Drawing.Size(163, 22)
        Me.tsmiPrint.Text = "&Print..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.ToolStripSeparator3.MergeIndex = 9
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)
        '
        'tsmiSendTo
        '
        Me.tsmiSendTo.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.tsmiSendTo.MergeIndex = 10
        Me.tsmiSendTo.Name = "tsmiSendTo"
        Me.tsmiSendTo.Size = New System.Drawing.Size(163, 22)
        Me.tsmiSendTo.Text = "Sen&d To..."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.ToolStripSeparator6.MergeIndex = 11
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(160, 6)
        '
        'tsmiView
        '
        Me.tsmiView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFullScreen, Me.tsmiSnap, Me.ToolStripSeparator5, Me.tsmiViewAs})
        Me.tsmiView.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.tsmiView.Name = "tsmiView"
        Me.tsmiView.Size = New System.Drawing.Size(44, 20)
        Me.tsmiView.Text = "&View"
        '
        'tsmiFullScreen
        '
        Me.tsmiFullScreen.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.tsmiFullScreen.Name = "tsmiFullScreen"
        Me.tsmiFullScreen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.tsmiFullScreen.Size = New System.Drawing.Size(172, 22)
        Me.tsmiFullScreen.Text = "&Full Screen"
        '
        'tsmiSnap
        '
        Me.tsmiSnap.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.tsmiSnap.Name = "tsmiSnap"
        Me.tsmiSnap.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.tsmiSnap.Size = New System.Drawing.Size(172, 22)
        Me.tsmiSnap.Text = "&Snap"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(169, 6)
        '
        'tsmiViewAs
        '
        Me.tsmiViewAs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiTextView, Me.tsmiGridView, Me.tsmiGridViewWHeader})
        Me.tsmiViewAs.Name = "tsmiViewAs"
        Me.tsmiViewAs.Size = New System.Drawing.Size(172, 22)
        Me.tsmiViewAs.Text = "&View As"
        '
        'tsmiTextView
        '
        Me.tsmiTextView.Name = "tsmiTextView"
        Me.tsmiTextView.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.tsmiTextView.Size = New System.Drawing.Size(234, 22)
        Me.tsmiTextView.Text = "&Text View"
        '
        'tsmiGridView
        '
        Me.tsmiGridView.Name = "tsmiGridView"
        Me.tsmiGridView.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
        Me.tsmiGridView.Size = New System.Drawing.Size(234, 22)
        Me.tsmiGridView.Text = "&Grid View"
        '
        'tsmiGridViewWHeader
        '
        Me.tsmiGridViewWHeader.Name = "tsmiGridViewWHeader"
        Me.tsmiGridViewWHeader.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.tsmiGridViewWHeader.Size = New System.Drawing.Size(234, 22)
        Me.tsmiGridViewWHeader.Text = "Grid View wtih &Header"
        '
        'tsmiOptions
        '
        Me.tsmiOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFind, Me.ToolStripSeparator8, Me.OptionsCopyToClipboardToolStripMenuItem, Me.OptionsExportToExcelToolStripMenuItem})
        Me.tsmiOptions.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.tsmiOptions.Name = "tsmiOptions"
        Me.tsmiOptions.Size = New System.Drawing.Size(61, 20)
        Me.tsmiOptions.Text = "&Options"
        '
        'tsmiFind
        '
        Me.tsmiFind.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.tsmiFind.MergeIndex = 5
        Me.tsmiFind.Name = "tsmiFind"
        Me.tsmiFind.Size = New System.Drawing.Size(171, 22)
        Me.tsmiFind.Text = "&Find..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(168, 6)
        '
        'OptionsCopyToClipboardToolStripMenuItem
        '
        Me.OptionsCopyToClipboardToolStripMenuItem.Name = "OptionsCopyToClipboardToolStripMenuItem"
        Me.OptionsCopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.OptionsCopyToClipboardToolStripMenuItem.Text = "Copy to Clipboard"
        '
        'OptionsExportToExcelToolStripMenuItem
        '
        Me.OptionsExportToExcelToolStripMenuItem.Name = "OptionsExportToExcelToolStripMenuItem"
        Me.OptionsExportToExcelToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.OptionsExportToExcelToolStripMenuItem.Text = "Export to Excel"
        '
        'ToolStripPanel1
        '
        Me.ToolStripPanel1.Controls.Add(Me.ToolStrip1)
        Me.ToolStripPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStripPanel1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStripPanel1.Name = "ToolStripPanel1"
        Me.ToolStripPanel1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanel1.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanel1.Size = New System.Drawing.Size(592, 25)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbViewDocAs, Me.ToolStripSeparator4, Me.tsbSendTo, Me.tsbPrint, Me.tsbSaveAs, Me.tsbFind, Me.tsbFullScreenToggle})
        Me.ToolStrip1.Location = New System.Drawing.Point(5, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(177, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'tsbViewDocAs
        '
        Me.tsbViewDocAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewDocAs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TextViewToolStripMenuItem, Me.GridViewToolStripMenuItem, Me.GridViewWithHeaderToolStripMenuItem})
        Me.tsbViewDocAs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewDocAs.Name = "tsbViewDocAs"
        Me.tsbViewDocAs.Size = New System.Drawing.Size(13, 22)
        Me.tsbViewDocAs.Text = "View Mode"
        '
        'TextViewToolStripMenuItem
        '
        Me.TextViewToolStripMenuItem.Name = "TextViewToolStripMenuItem"
        Me.TextViewToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.TextViewToolStripMenuItem.Text = "&Text View"
        '
        'GridViewToolStripMenuItem
        '
        Me.GridViewToolStripMenuItem.Name = "GridViewToolStripMenuItem"
        Me.GridViewToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.GridViewToolStripMenuItem.Text = "&Grid View"
        '
        'GridViewWithHeaderToolStripMenuItem
        '
        Me.GridViewWithHeaderToolStripMenuItem.Name = "GridViewWithHeaderToolStripMenuItem"
        Me.GridViewWithHeaderToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.GridViewWithHeaderToolStripMenuItem.Text = "Grid View with &Header"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSendTo
        '
        Me.tsbSendTo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSendTo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSendTo.Name = "tsbSendTo"
        Me.tsbSendTo.Size = New System.Drawing.Size(23, 22)
        Me.tsbSendTo.Text = "Send To"
        Me.tsbSendTo.ToolTipText = "Send To"
        '
        'tsbPrint
        '
        Me.tsbPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrint.Name = "tsbPrint"
        Me.tsbPrint.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrint.Text = "Print"
        Me.tsbPrint.ToolTipText = "Print"
        '
        'tsbSaveAs
        '
        Me.tsbSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSaveAs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSaveAs.Name = "tsbSaveAs"
        Me.tsbSaveAs.Size = New System.Drawing.Size(23, 22)
        Me.tsbSaveAs.Text = "Save As"
        '
        'tsbFind
        '
        Me.tsbFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFind.Name = "tsbFind"
        Me.tsbFind.Size = New System.Drawing.Size(23, 22)
        Me.tsbFind.Text = "Find"
        '
        'tsbFullScreenToggle
        '
        Me.tsbFullScreenToggle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFullScreenToggle.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFullScreenToggle.Name = "tsbFullScreenToggle"
        Me.tsbFullScreenToggle.Size = New System.Drawing.Size(23, 22)
        Me.tsbFullScreenToggle.Text = "Full Screen Toggle"
        Me.tsbFullScreenToggle.ToolTipText = "Full Screen Toggle (Ctrl-L)"
        '
        'rtbViewer
        '
        Me.rtbViewer.AcceptsTab = True
        Me.rtbViewer.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.rtbViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbViewer.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbViewer.HideSelection = False
        Me.rtbViewer.Location = New System.Drawing.Point(0, 49)
        Me.rtbViewer.Name = "rtbViewer"
        Me.rtbViewer.ReadOnly = True
        Me.rtbViewer.Size = New System.Drawing.Size(592, 349)
        Me.rtbViewer.TabIndex = 4
        Me.rtbViewer.Text = ""
        Me.rtbViewer.TextViewerForm = Nothing
        Me.rtbViewer.WordWrap = False
        '
        'TextViewer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 16)
        Me.ClientSize = New System.Drawing.Size(592, 398)
        Me.Controls.Add(Me.rtbViewer)
        Me.Controls.Add(Me.fgViewer)
        Me.Controls.Add(Me.ToolStripPanel1)
        Me.Controls.Add(Me.FormMenu)
        Me.MainMenuStrip = Me.FormMenu
        Me.MinimumSize = New System.Drawing.Size(160, 123)
        Me.Name = "TextViewer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "TorvoLin"
        CType(Me.fgViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DocRightClickMenu.ResumeLayout(False)
        Me.FormMenu.ResumeLayout(False)
        Me.FormMenu.PerformLayout()
        Me.ToolStripPanel1.ResumeLayout(False)
        Me.ToolStripPanel1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

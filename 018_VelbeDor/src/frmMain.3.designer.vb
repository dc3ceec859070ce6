Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SSTab1 = New System.Windows.Forms.TabControl()
        Me.SSTab1_TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.nudHistory = New System.Windows.Forms.NumericUpDown()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.nudDeliveries = New System.Windows.Forms.NumericUpDown()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.nudRecentItems = New System.Windows.Forms.NumericUpDown()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkUseSelectWizard = New System.Windows.Forms.CheckBox()
        Me.chkShowUnderlineLetters = New System.Windows.Forms.CheckBox()
        Me.chkShowHelp = New System.Windows.Forms.CheckBox()
        Me.chkShowMenus = New System.Windows.Forms.CheckBox()
        Me.chkShowTime = New System.Windows.Forms.CheckBox()
        Me.chkShowDate = New System.Windows.Forms.CheckBox()
        Me.chkShowCommandBar = New System.Windows.Forms.CheckBox()
        Me.chkShowToolBar = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmdCancelMain = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.SSTab1_TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkPlusKeyToTab = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkBeeping = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmdFieldApply = New System.Windows.Forms.Button()
        Me.cmdFieldCancel = New System.Windows.Forms.Button()
        Me.cmdFieldOK = New System.Windows.Forms.Button()
        Me.fraMaxChar = New System.Windows.Forms.GroupBox()
        Me.chkMaxCharTab = New System.Windows.Forms.CheckBox()
        Me.lblMaxChar = New System.Windows.Forms.Label()
        Me.fraArrowKeys = New System.Windows.Forms.GroupBox()
        Me.chkArrowTab = New System.Windows.Forms.CheckBox()
        Me.lblArrowText = New System.Windows.Forms.Label()
        Me.fraSelect = New System.Windows.Forms.GroupBox()
        Me.chkSelectText = New System.Windows.Forms.CheckBox()
        Me.lblSelectText = New System.Windows.Forms.Label()
        Me.fraInsert = New System.Windows.Forms.GroupBox()
        Me.chkInsertKey = New System.Windows.Forms.CheckBox()
        Me.lblInsertModeText = New System.Windows.Forms.Label()
        Me.SSTab1_TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmdOKColor = New System.Windows.Forms.Button()
        Me.fraGrids = New System.Windows.Forms.GroupBox()
        Me.lblBGGridHeading = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblFGGridHeading = New System.Windows.Forms.Label()
        Me.lblBGGridColor = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblFGGridLineColor = New System.Windows.Forms.Label()
        Me.cmdAddNewScheme = New System.Windows.Forms.Button()
        Me.cmdColorApply = New System.Windows.Forms.Button()
        Me.fraFKeys = New System.Windows.Forms.GroupBox()
        Me.lblBgFKeyColor = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblFgFkeyColor = New System.Windows.Forms.Label()
        Me.fraMessage = New System.Windows.Forms.GroupBox()
        Me.lblMessageText = New System.Windows.Forms.Label()
        Me.lblMessageBG = New System.Windows.Forms.Label()
        Me.lblMessageTextDesc = New System.Windows.Forms.Label()
        Me.lblMessageBackgroundDesc = New System.Windows.Forms.Label()
        Me.fraError = New System.Windows.Forms.GroupBox()
        Me.lblErrorText = New System.Windows.Forms.Label()
        Me.lblErrorTextDesc = New System.Windows.Forms.Label()
        Me.lblErrorBG = New System.Windows.Forms.Label()
        Me.lblErrorBGDesc = New System.Windows.Forms.Label()
        Me.fraFields = New System.Windows.Forms.GroupBox()
        Me.lblKeyableText = New System.Windows.Forms.Label()
        Me.lblKeyableBG = New System.Windows.Forms.Label()
        Me.lblKeyableTextDesc = New System.Windows.Forms.Label()
        Me.lblKeyableBGDesc = New System.Windows.Forms.Label()
        Me.fraLabels = New System.Windows.Forms.GroupBox()
        Me.lblNonKeyableDesc = New System.Windows.Forms.Label()
        Me.lblNonKeyableText = New System.Windows.Forms.Label()
        Me.fraForm = New System.Windows.Forms.GroupBox()
        Me.lblLinesDesc = New System.Windows.Forms.Label()
        Me.lblLines = New System.Windows.Forms.Label()
        Me.lblUnderlineDesc = New System.Windows.Forms.Label()
        Me.lblUnderline = New System.Windows.Forms.Label()
        Me.lblFieldHdgDesc = New System.Windows.Forms.Label()
        Me.lblFieldHeadings = New System.Windows.Forms.Label()
        Me.lblFormInfo = New System.Windows.Forms.Label()
        Me.lblFormColor = New System.Windows.Forms.Label()
        Me.lblPanelColor = New System.Windows.Forms.Label()
        Me.lblPanelInfo = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboScheme = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.lblColorDesc = New System.Windows.Forms.Label()
        Me.SSSTab1_Retention = New System.Windows.Forms.TabPage()
        Me.cmdRetentionCancel = New System.Windows.Forms.Button()
        Me.cmdRetentionOK = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkDisableDocumentCache = New System.Windows.Forms.CheckBox()
        Me.lblRetentionInfo = New System.Windows.Forms.Label()
        Me.updnDeleted = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.updnInbox = New System.Windows.Forms.NumericUpDown()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.SSTab1.SuspendLayout()
        Me.SSTab1_TabPage3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.nudHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDeliveries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRecentItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SSTab1_TabPage1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.fraMaxChar.SuspendLayout()
        Me.fraArrowKeys.SuspendLayout()
        Me.fraSelect.SuspendLayout()
        Me.fraInsert.SuspendLayout()
        Me.SSTab1_TabPage2.SuspendLayout()
        Me.fraGrids.SuspendLayout()
        Me.fraFKeys.SuspendLayout()
        Me.fraMessage.SuspendLayout()
        Me.fraError.SuspendLayout()
        Me.fraFields.SuspendLayout()
        Me.fraLabels.SuspendLayout()
        Me.fraForm.SuspendLayout()
        Me.SSSTab1_Retention.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.updnDeleted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnInbox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SSTab1
        '
        Me.SSTab1.Controls.Add(Me.SSTab1_TabPage3)
        Me.SSTab1.Controls.Add(Me.SSTab1_TabPage1)
        Me.SSTab1.Controls.Add(Me.SSTab1_TabPage2)
        Me.SSTab1.Controls.Add(Me.SSSTab1_Retention)
        Me.SSTab1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SSTab1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTab1.ItemSize = New System.Drawing.Size(42, 25)
        Me.SSTab1.Location = New System.Drawing.Point(0, 0)
        Me.SSTab1.Name = "SSTab1"
        Me.SSTab1.SelectedIndex = 2
        Me.SSTab1.Size = New System.Drawing.Size(554, 450)
        Me.SSTab1.TabIndex = 0
        Me.SSTab1.TabStop = False
        '
        'SSTab1_TabPage3
        '
        Me.SSTab1_TabPage3.Controls.Add(Me.GroupBox5)
        Me.SSTab1_TabPage3.Controls.Add(Me.cmdApply)
        Me.SSTab1_TabPage3.Controls.Add(Me.GroupBox1)
        Me.SSTab1_TabPage3.Controls.Add(Me.Label6)
        Me.SSTab1_TabPage3.Controls.Add(Me.cmdCancelMain)
        Me.SSTab1_TabPage3.Controls.Add(Me.cmdOk)
        Me.SSTab1_TabPage3.Location = New System.Drawing.Point(4, 29)
        Me.SSTab1_TabPage3.Name = "SSTab1_TabPage3"
        Me.SSTab1_TabPage3.Size = New System.Drawing.Size(546, 417)
        Me.SSTab1_TabPage3.TabIndex = 3
        Me.SSTab1_TabPage3.Text = "Main App Settings"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.nudHistory)
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.Controls.Add(Me.nudDeliveries)
        Me.GroupBox5.Controls.Add(Me.Label15)
        Me.GroupBox5.Controls.Add(Me.nudRecentItems)
        Me.GroupBox5.Controls.Add(Me.Label14)
        Me.GroupBox5.Location = New System.Drawing.Point(8, 219)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(372, 113)
        Me.GroupBox5.TabIndex = 8
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "AMS Start Menu "
        '
        'nudHistory
        '
        Me.nudHistory.Location = New System.Drawing.Point(158, 79)
        Me.nudHistory.Name = "nudHistory"
        Me.nudHistory.Size = New System.Drawing.Size(54, 20)
        Me.nudHistory.TabIndex = 6
        Me.nudHistory.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(21, 85)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(115, 14)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "History Items to show:"
        '
        'nudDeliveries
        '
        Me.nudDeliveries.Location = New System.Drawing.Point(158, 53)
        Me.nudDeliveries.Name = "nudDeliveries"
        Me.nudDeliveries.Size = New System.Drawing.Size(54, 20)
        Me.nudDeliveries.TabIndex = 4
        Me.nudDeliveries.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(21, 59)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 14)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "Deliveries to show:"
        '
        'nudRecentItems
        '
        Me.nudRecentItems.Location = New System.Drawing.Point(158, 27)
        Me.nudRecentItems.Name = "nudRecentItems"
        Me.nudRecentItems.Size = New System.Drawing.Size(54, 20)
        Me.nudRecentItems.TabIndex = 2
        Me.nudRecentItems.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(21, 33)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(115, 14)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Recent Items to show:"
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(456, 16)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(80, 32)
        Me.cmdApply.TabIndex = 7
        Me.cmdApply.Text = "&Apply"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkUseSelectWizard)
        Me.GroupBox1.Controls.Add(Me.chkShowUnderlineLetters)
        Me.GroupBox1.Controls.Add(Me.chkShowHelp)
        Me.GroupBox1.Controls.Add(Me.chkShowMenus)
        Me.GroupBox1.Controls.Add(Me.chkShowTime)
        Me.GroupBox1.Controls.Add(Me.chkShowDate)
        Me.GroupBox1.Controls.Add(Me.chkShowCommandBar)
        Me.GroupBox1.Controls.Add(Me.chkShowToolBar)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(372, 181)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Show\Hide Window Objects "
        '
        'chkUseSelectWizard
        '
        Me.chkUseSelectWizard.Location = New System.Drawing.Point(24, 129)
        Me.chkUseSelectWizard.Name = "chkUseSelectWizard"
        Me.chkUseSelectWizard.Size = New System.Drawing.Size(149, 24)
        Me.chkUseSelectWizard.TabIndex = 7
        Me.chkUseSelectWizard.Text = "Use Select Wizard"
        '
        'chkShowUnderlineLetters
        '
        Me.chkShowUnderlineLetters.Location = New System.Drawing.Point(202, 122)
        Me.chkShowUnderlineLetters.Name = "chkShowUnderlineLetters"
        Me.chkShowUnderlineLetters.Size = New System.Drawing.Size(149, 38)
        Me.chkShowUnderlineLetters.TabIndex = 8
        Me.chkShowUnderlineLetters.Text = "Show Underline Letters (for ALT  Key)"
        '
        'chkShowHelp
        '
        Me.chkShowHelp.Location = New System.Drawing.Point(24, 92)
        Me.chkShowHelp.Name = "chkShowHelp"
        Me.chkShowHelp.Size = New System.Drawing.Size(149, 24)
        Me.chkShowHelp.TabIndex = 6
        Me.chkShowHelp.Text = "Show Help"
        '
        'chkShowMenus
        '
        Me.chkShowMenus.Location = New System.Drawing.Point(24, 32)
        Me.chkShowMenus.Name = "chkShowMenus"
        Me.chkShowMenus.Size = New System.Drawing.Size(149, 24)
        Me.chkShowMenus.TabIndex = 0
        Me.chkShowMenus.Text = "Show Menus"
        '
        'chkShowTime
        '
        Me.chkShowTime.Location = New System.Drawing.Point(218, 80)
        Me.chkShowTime.Name = "chkShowTime"
        Me.chkShowTime.Size = New System.Drawing.Size(104, 24)
        Me.chkShowTime.TabIndex = 5
        Me.chkShowTime.Text = "Show Time"
        '
        'chkShowDate
        '
        Me.chkShowDate.Location = New System.Drawing.Point(218, 56)
        Me.chkShowDate.Name = "chkShowDate"
        Me.chkShowDate.Size = New System.Drawing.Size(104, 24)
        Me.chkShowDate.TabIndex = 4
        Me.chkShowDate.Text = "Show Date"
        '
        'chkShowCommandBar
        '
        Me.chkShowCommandBar.Location = New System.Drawing.Point(202, 32)
        Me.chkShowCommandBar.Name = "chkShowCommandBar"
        Me.chkShowCommandBar.Size = New System.Drawing.Size(152, 24)
        Me.chkShowCommandBar.TabIndex = 3
        Me.chkShowCommandBar.Text = "Show Command Bar"
        '
        'chkShowToolBar
        '
        Me.chkShowToolBar.Location = New System.Drawing.Point(24, 62)
        Me.chkShowToolBar.Name = "chkShowToolBar"
        Me.chkShowToolBar.Size = New System.Drawing.Size(149, 24)
        Me.chkShowToolBar.TabIndex = 2
        Me.chkShowToolBar.Text = "Show Toolbar"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(268, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(168, 16)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Menu Tree Colors"
        Me.Label6.Visible = False
        '
        'cmdCancelMain
        '
        Me.cmdCancelMain.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancelMain.Location = New System.Drawing.Point(456, 96)
        Me.cmdCancelMain.Name = "cmdCancelMain"
        Me.cmdCancelMain.Size = New System.Drawing.Size(80, 32)
        Me.cmdCancelMain.TabIndex = 9
        Me.cmdCancelMain.Text = "&Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Location = New System.Drawing.Point(456, 56)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 32)
        Me.cmdOk.TabIndex = 8
        Me.cmdOk.Text = "&OK"
        '
        'SSTab1_TabPage1
        '
        Me.SSTab1_TabPage1.Controls.Add(Me.GroupBox2)
        Me.SSTab1_TabPage1.Controls.Add(Me.GroupBox3)
        Me.SSTab1_TabPage1.Controls.Add(Me.cmdFieldApply)
        Me.SSTab1_TabPage1.Controls.Add(Me.cmdFieldCancel)
        Me.SSTab1_TabPage1.Controls.Add(Me.cmdFieldOK)
        Me.SSTab1_TabPage1.Controls.Add(Me.fraMaxChar)
        Me.SSTab1_TabPage1.Controls.Add(Me.fraArrowKeys)
        Me.SSTab1_TabPage1.Controls.Add(Me.fraSelect)
        Me.SSTab1_TabPage1.Controls.Add(Me.fraInsert)
        Me.SSTab1_TabPage1.Location = New System.Drawing.Point(4, 29)
        Me.SSTab1_TabPage1.Name = "SSTab1_TabPage1"
        Me.SSTab1_TabPage1.Size = New System.Drawing.Size(546, 417)
        Me.SSTab1_TabPage1.TabIndex = 1
        Me.SSTab1_TabPage1.Text = "Field Movement"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.chkPlusKeyToTab)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox2.Location = New System.Drawing.Point(8, 266)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox2.Size = New System.Drawing.Size(216, 81)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "+ Key"
        '
        'chkPlusKeyToTab
        '
        Me.chkPlusKeyToTab.Location = New System.Drawing.Point(8, 56)
        Me.chkPlusKeyToTab.Name = "chkPlusKeyToTab"
        Me.chkPlusKeyToTab.Size = New System.Drawing.Size(192, 16)
        Me.chkPlusKeyToTab.TabIndex = 22
        Me.chkPlusKeyToTab.Text = "Map Plus Key (+) to TAB Key"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(200, 32)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "The 10-Key Pad's Plus Key (+) can be mapped to a TAB Key."
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.chkBeeping)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox3.Location = New System.Drawing.Point(232, 323)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox3.Size = New System.Drawing.Size(216, 72)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Beeping "
        Me.GroupBox3.Visible = False
        '
        'chkBeeping
        '
        Me.chkBeeping.Location = New System.Drawing.Point(8, 48)
        Me.chkBeeping.Name = "chkBeeping"
        Me.chkBeeping.Size = New System.Drawing.Size(192, 16)
        Me.chkBeeping.TabIndex = 22
        Me.chkBeeping.TabStop = False
        Me.chkBeeping.Text = "Beep"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(8, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(200, 32)
        Me.Label7.TabIndex = 44
        Me.Label7.Text = "Beep when at the end of a field or when tabbing into a new field."
        '
        'cmdFieldApply
        '
        Me.cmdFieldApply.Location = New System.Drawing.Point(456, 16)
        Me.cmdFieldApply.Name = "cmdFieldApply"
        Me.cmdFieldApply.Size = New System.Drawing.Size(80, 32)
        Me.cmdFieldApply.TabIndex = 25
        Me.cmdFieldApply.Text = "&Apply"
        '
        'cmdFieldCancel
        '
        Me.cmdFieldCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdFieldCancel.Location = New System.Drawing.Point(456, 96)
        Me.cmdFieldCancel.Name = "cmdFieldCancel"
        Me.cmdFieldCancel.Size = New System.Drawing.Size(80, 32)
        Me.cmdFieldCancel.TabIndex = 27
        Me.cmdFieldCancel.Text = "&Cancel"
        '
        'cmdFieldOK
        '
        Me.cmdFieldOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdFieldOK.Location = New System.Drawing.Point(456, 56)
        Me.cmdFieldOK.Name = "cmdFieldOK"
        Me.cmdFieldOK.Size = New System.Drawing.Size(80, 32)
        Me.cmdFieldOK.TabIndex = 26
        Me.cmdFieldOK.Text = "&OK"
        '
        'fraMaxChar
        '
        Me.fraMaxChar.BackColor = System.Drawing.SystemColors.Control
        Me.fraMaxChar.Controls.Add(Me.chkMaxCharTab)
        Me.fraMaxChar.Controls.Add(Me.lblMaxChar)
        Me.fraMaxChar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraMaxChar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraMaxChar.Location = New System.Drawing.Point(232, 195)
        Me.fraMaxChar.Name = "fraMaxChar"
        Me.fraMaxChar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraMaxChar.Size = New System.Drawing.Size(216, 111)
        Me.fraMaxChar.TabIndex = 5
        Me.fraMaxChar.TabStop = False
        Me.fraMaxChar.Text = "Auto Tab"
        '
        'chkMaxCharTab
        '
        Me.chkMaxCharTab.Location = New System.Drawing.Point(8, 83)
        Me.chkMaxCharTab.Name = "chkMaxCharTab"
        Me.chkMaxCharTab.Size = New System.Drawing.Size(200, 24)
        Me.chkMaxCharTab.TabIndex = 24
        Me.chkMaxCharTab.Text = "Tab when maximum characters have been entered"
        '
        'lblMaxChar
        '
        Me.lblMaxChar.BackColor = System.Drawing.SystemColors.Control
        Me.lblMaxChar.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxChar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxChar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxChar.Location = New System.Drawing.Point(8, 16)
        Me.lblMaxChar.Name = "lblMaxChar"
        Me.lblMaxChar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMaxChar.Size = New System.Drawing.Size(200, 64)
        Me.lblMaxChar.TabIndex = 40
        Me.lblMaxChar.Text = "When the last valid character (maximum number of characters allowed) is entered i" & _
    "n a field, the cursor can automatically tab to the next input field."
        '
        'fraArrowKeys
        '
        Me.fraArrowKeys.BackColor = System.Drawing.SystemColors.Control
        Me.fraArrowKeys.Controls.Add(Me.chkArrowTab)
        Me.fraArrowKeys.Controls.Add(Me.lblArrowText)
        Me.fraArrowKeys.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraArrowKeys.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraArrowKeys.Location = New System.Drawing.Point(8, 132)
        Me.fraArrowKeys.Name = "fraArrowKeys"
        Me.fraArrowKeys.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraArrowKeys.Size = New System.Drawing.Size(216, 120)
        Me.fraArrowKeys.TabIndex = 1
        Me.fraArrowKeys.TabStop = False
        Me.fraArrowKeys.Text = "Arrow Keys"
        '
        'chkArrowTab
        '
        Me.chkArrowTab.Location = New System.Drawing.Point(8, 96)
        Me.chkArrowTab.Name = "chkArrowTab"
        Me.chkArrowTab.Size = New System.Drawing.Size(200, 16)
        Me.chkArrowTab.TabIndex = 21
        Me.chkArrowTab.Text = "Automatically tab or back tab"
        '
        'lblArrowText
        '
        Me.lblArrowText.BackColor = System.Drawing.SystemColors.Control
        Me.lblArrowText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblArrowText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArrowText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblArrowText.Location = New System.Drawing.Point(8, 16)
        Me.lblArrowText.Name = "lblArrowText"
        Me.lblArrowText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblArrowText.Size = New System.Drawing.Size(200, 80)
        Me.lblArrowText.TabIndex = 44
        Me.lblArrowText.Text = "lblArrowText.Text"
        '
        'fraSelect
        '
        Me.fraSelect.BackColor = System.Drawing.SystemColors.Control
        Me.fraSelect.Controls.Add(Me.chkSelectText)
        Me.fraSelect.Controls.Add(Me.lblSelectText)
        Me.fraSelect.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraSelect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSelect.Location = New System.Drawing.Point(8, 8)
        Me.fraSelect.Name = "fraSelect"
        Me.fraSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSelect.Size = New System.Drawing.Size(216, 111)
        Me.fraSelect.TabIndex = 0
        Me.fraSelect.TabStop = False
        Me.fraSelect.Text = "Field Text"
        '
        'chkSelectText
        '
        Me.chkSelectText.Location = New System.Drawing.Point(8, 87)
        Me.chkSelectText.Name = "chkSelectText"
        Me.chkSelectText.Size = New System.Drawing.Size(184, 16)
        Me.chkSelectText.TabIndex = 20
        Me.chkSelectText.Text = "Select text when entering a field"
        '
        'lblSelectText
        '
        Me.lblSelectText.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectText.Location = New System.Drawing.Point(8, 16)
        Me.lblSelectText.Name = "lblSelectText"
        Me.lblSelectText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectText.Size = New System.Drawing.Size(200, 56)
        Me.lblSelectText.TabIndex = 48
        Me.lblSelectText.Text = "When the cursor moves into a text field, the existing text can be automatically  s" & _
    "elected.  When the first key is pressed the selected text will be replaced."
        '
        'fraInsert
        '
        Me.fraInsert.BackColor = System.Drawing.SystemColors.Control
        Me.fraInsert.Controls.Add(Me.chkInsertKey)
        Me.fraInsert.Controls.Add(Me.lblInsertModeText)
        Me.fraInsert.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraInsert.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraInsert.Location = New System.Drawing.Point(232, 8)
        Me.fraInsert.Name = "fraInsert"
        Me.fraInsert.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraInsert.Size = New System.Drawing.Size(216, 173)
        Me.fraInsert.TabIndex = 4
        Me.fraInsert.TabStop = False
        Me.fraInsert.Text = "Insert Mode"
        '
        'chkInsertKey
        '
        Me.chkInsertKey.Location = New System.Drawing.Point(8, 145)
        Me.chkInsertKey.Name = "chkInsertKey"
        Me.chkInsertKey.Size = New System.Drawing.Size(192, 21)
        Me.chkInsertKey.TabIndex = 23
        Me.chkInsertKey.Text = "Start in Insert Mode"
        '
        'lblInsertModeText
        '
        Me.lblInsertModeText.BackColor = System.Drawing.SystemColors.Control
        Me.lblInsertModeText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInsertModeText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInsertModeText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInsertModeText.Location = New System.Drawing.Point(8, 16)
        Me.lblInsertModeText.Name = "lblInsertModeText"
        Me.lblInsertModeText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInsertModeText.Size = New System.Drawing.Size(200, 112)
        Me.lblInsertModeText.TabIndex = 52
        Me.lblInsertModeText.Text = "lblInsertModeText.Text"
        '
        'SSTab1_TabPage2
        '
        Me.SSTab1_TabPage2.Controls.Add(Me.cmdOKColor)
        Me.SSTab1_TabPage2.Controls.Add(Me.fraGrids)
        Me.SSTab1_TabPage2.Controls.Add(Me.cmdAddNewScheme)
        Me.SSTab1_TabPage2.Controls.Add(Me.cmdColorApply)
        Me.SSTab1_TabPage2.Controls.Add(Me.fraFKeys)
        Me.SSTab1_TabPage2.Controls.Add(Me.fraMessage)
        Me.SSTab1_TabPage2.Controls.Add(Me.fraError)
        Me.SSTab1_TabPage2.Controls.Add(Me.fraFields)
        Me.SSTab1_TabPage2.Controls.Add(Me.fraLabels)
        Me.SSTab1_TabPage2.Controls.Add(Me.fraForm)
        Me.SSTab1_TabPage2.Controls.Add(Me.Label5)
        Me.SSTab1_TabPage2.Controls.Add(Me.cboScheme)
        Me.SSTab1_TabPage2.Controls.Add(Me.cmdCancel)
        Me.SSTab1_TabPage2.Controls.Add(Me.cmdDelete)
        Me.SSTab1_TabPage2.Controls.Add(Me.lblColorDesc)
        Me.SSTab1_TabPage2.Location = New System.Drawing.Point(4, 29)
        Me.SSTab1_TabPage2.Name = "SSTab1_TabPage2"
        Me.SSTab1_TabPage2.Size = New System.Drawing.Size(546, 417)
        Me.SSTab1_TabPage2.TabIndex = 2
        Me.SSTab1_TabPage2.Text = "Color Schemes"
        '
        'cmdOKColor
        '
        Me.cmdOKColor.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOKColor.Location = New System.Drawing.Point(456, 16)
        Me.cmdOKColor.Name = "cmdOKColor"
        Me.cmdOKColor.Size = New System.Drawing.Size(80, 32)
        Me.cmdOKColor.TabIndex = 44
        Me.cmdOKColor.Text = "&OK"
        '
        'fraGrids
        '
        Me.fraGrids.BackColor = System.Drawing.SystemColors.Control
        Me.fraGrids.Controls.Add(Me.lblBGGridHeading)
        Me.fraGrids.Controls.Add(Me.Label10)
        Me.fraGrids.Controls.Add(Me.Label11)
        Me.fraGrids.Controls.Add(Me.lblFGGridHeading)
        Me.fraGrids.Controls.Add(Me.lblBGGridColor)
        Me.fraGrids.Controls.Add(Me.Label8)
        Me.fraGrids.Controls.Add(Me.Label9)
        Me.fraGrids.Controls.Add(Me.lblFGGridLineColor)
        Me.fraGrids.Enabled = False
        Me.fraGrids.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraGrids.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraGrids.Location = New System.Drawing.Point(312, 232)
        Me.fraGrids.Name = "fraGrids"
        Me.fraGrids.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraGrids.Size = New System.Drawing.Size(136, 112)
        Me.fraGrids.TabIndex = 10
        Me.fraGrids.TabStop = False
        Me.fraGrids.Text = "Grids "
        '
        'lblBGGridHeading
        '
        Me.lblBGGridHeading.BackColor = System.Drawing.SystemColors.Window
        Me.lblBGGridHeading.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBGGridHeading.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBGGridHeading.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBGGridHeading.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblBGGridHeading.Location = New System.Drawing.Point(8, 67)
        Me.lblBGGridHeading.Name = "lblBGGridHeading"
        Me.lblBGGridHeading.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBGGridHeading.Size = New System.Drawing.Size(24, 16)
        Me.lblBGGridHeading.TabIndex = 58
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(40, 67)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(80, 15)
        Me.Label10.TabIndex = 55
        Me.Label10.Text = "Heading BG"
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.SystemColors.Control
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(40, 90)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(80, 15)
        Me.Label11.TabIndex = 56
        Me.Label11.Text = "Heading Text"
        '
        'lblFGGridHeading
        '
        Me.lblFGGridHeading.BackColor = System.Drawing.SystemColors.Window
        Me.lblFGGridHeading.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFGGridHeading.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFGGridHeading.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFGGridHeading.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFGGridHeading.Location = New System.Drawing.Point(8, 90)
        Me.lblFGGridHeading.Name = "lblFGGridHeading"
        Me.lblFGGridHeading.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFGGridHeading.Size = New System.Drawing.Size(24, 16)
        Me.lblFGGridHeading.TabIndex = 57
        '
        'lblBGGridColor
        '
        Me.lblBGGridColor.BackColor = System.Drawing.SystemColors.Window
        Me.lblBGGridColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBGGridColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBGGridColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBGGridColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblBGGridColor.Location = New System.Drawing.Point(8, 21)
        Me.lblBGGridColor.Name = "lblBGGridColor"
        Me.lblBGGridColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBGGridColor.Size = New System.Drawing.Size(24, 16)
        Me.lblBGGridColor.TabIndex = 54
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(40, 21)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(80, 15)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Background"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(40, 44)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(64, 15)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Lines Color"
        '
        'lblFGGridLineColor
        '
        Me.lblFGGridLineColor.BackColor = System.Drawing.SystemColors.Window
        Me.lblFGGridLineColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFGGridLineColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFGGridLineColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFGGridLineColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFGGridLineColor.Location = New System.Drawing.Point(8, 44)
        Me.lblFGGridLineColor.Name = "lblFGGridLineColor"
        Me.lblFGGridLineColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFGGridLineColor.Size = New System.Drawing.Size(24, 16)
        Me.lblFGGridLineColor.TabIndex = 10
        '
        'cmdAddNewScheme
        '
        Me.cmdAddNewScheme.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddNewScheme.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddNewScheme.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddNewScheme.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddNewScheme.Location = New System.Drawing.Point(8, 354)
        Me.cmdAddNewScheme.Name = "cmdAddNewScheme"
        Me.cmdAddNewScheme.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddNewScheme.Size = New System.Drawing.Size(144, 24)
        Me.cmdAddNewScheme.TabIndex = 41
        Me.cmdAddNewScheme.Text = "&Add New Scheme..."
        Me.cmdAddNewScheme.UseVisualStyleBackColor = False
        '
        'cmdColorApply
        '
        Me.cmdColorApply.Location = New System.Drawing.Point(456, 56)
        Me.cmdColorApply.Name = "cmdColorApply"
        Me.cmdColorApply.Size = New System.Drawing.Size(80, 32)
        Me.cmdColorApply.TabIndex = 45
        Me.cmdColorApply.Text = "&Apply"
        '
        'fraFKeys
        '
        Me.fraFKeys.BackColor = System.Drawing.SystemColors.Control
        Me.fraFKeys.Controls.Add(Me.lblBgFKeyColor)
        Me.fraFKeys.Controls.Add(Me.Label2)
        Me.fraFKeys.Controls.Add(Me.Label3)
        Me.fraFKeys.Controls.Add(Me.lblFgFkeyColor)
        Me.fraFKeys.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFKeys.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFKeys.Location = New System.Drawing.Point(168, 264)
        Me.fraFKeys.Name = "fraFKeys"
        Me.fraFKeys.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFKeys.Size = New System.Drawing.Size(136, 80)
        Me.fraFKeys.TabIndex = 6
        Me.fraFKeys.TabStop = False
        Me.fraFKeys.Text = "Function Keys "
        '
        'lblBgFKeyColor
        '
        Me.lblBgFKeyColor.BackColor = System.Drawing.SystemColors.Window
        Me.lblBgFKeyColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBgFKeyColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBgFKeyColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBgFKeyColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblBgFKeyColor.Location = New System.Drawing.Point(8, 24)
        Me.lblBgFKeyColor.Name = "lblBgFKeyColor"
        Me.lblBgFKeyColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBgFKeyColor.Size = New System.Drawing.Size(24, 16)
        Me.lblBgFKeyColor.TabIndex = 54
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(40, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(80, 15)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Background"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(40, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(56, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Text"
        '
        'lblFgFkeyColor
        '
        Me.lblFgFkeyColor.BackColor = System.Drawing.SystemColors.Window
        Me.lblFgFkeyColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFgFkeyColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFgFkeyColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFgFkeyColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFgFkeyColor.Location = New System.Drawing.Point(8, 48)
        Me.lblFgFkeyColor.Name = "lblFgFkeyColor"
        Me.lblFgFkeyColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFgFkeyColor.Size = New System.Drawing.Size(24, 16)
        Me.lblFgFkeyColor.TabIndex = 10
        '
        'fraMessage
        '
        Me.fraMessage.BackColor = System.Drawing.SystemColors.Control
        Me.fraMessage.Controls.Add(Me.lblMessageText)
        Me.fraMessage.Controls.Add(Me.lblMessageBG)
        Me.fraMessage.Controls.Add(Me.lblMessageTextDesc)
        Me.fraMessage.Controls.Add(Me.lblMessageBackgroundDesc)
        Me.fraMessage.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraMessage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraMessage.Location = New System.Drawing.Point(312, 16)
        Me.fraMessage.Name = "fraMessage"
        Me.fraMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraMessage.Size = New System.Drawing.Size(136, 72)
        Me.fraMessage.TabIndex = 7
        Me.fraMessage.TabStop = False
        Me.fraMessage.Text = "Message Area "
        '
        'lblMessageText
        '
        Me.lblMessageText.BackColor = System.Drawing.SystemColors.Window
        Me.lblMessageText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMessageText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMessageText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessageText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblMessageText.Location = New System.Drawing.Point(8, 24)
        Me.lblMessageText.Name = "lblMessageText"
        Me.lblMessageText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMessageText.Size = New System.Drawing.Size(24, 16)
        Me.lblMessageText.TabIndex = 61
        Me.lblMessageText.Tag = "0"
        '
        'lblMessageBG
        '
        Me.lblMessageBG.BackColor = System.Drawing.SystemColors.Window
        Me.lblMessageBG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMessageBG.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMessageBG.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessageBG.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblMessageBG.Location = New System.Drawing.Point(8, 48)
        Me.lblMessageBG.Name = "lblMessageBG"
        Me.lblMessageBG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMessageBG.Size = New System.Drawing.Size(24, 16)
        Me.lblMessageBG.TabIndex = 60
        Me.lblMessageBG.Tag = "1"
        '
        'lblMessageTextDesc
        '
        Me.lblMessageTextDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblMessageTextDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMessageTextDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessageTextDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMessageTextDesc.Location = New System.Drawing.Point(40, 24)
        Me.lblMessageTextDesc.Name = "lblMessageTextDesc"
        Me.lblMessageTextDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMessageTextDesc.Size = New System.Drawing.Size(56, 14)
        Me.lblMessageTextDesc.TabIndex = 59
        Me.lblMessageTextDesc.Text = "Text"
        '
        'lblMessageBackgroundDesc
        '
        Me.lblMessageBackgroundDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblMessageBackgroundDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMessageBackgroundDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessageBackgroundDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMessageBackgroundDesc.Location = New System.Drawing.Point(40, 48)
        Me.lblMessageBackgroundDesc.Name = "lblMessageBackgroundDesc"
        Me.lblMessageBackgroundDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMessageBackgroundDesc.Size = New System.Drawing.Size(88, 14)
        Me.lblMessageBackgroundDesc.TabIndex = 58
        Me.lblMessageBackgroundDesc.Text = "Background"
        '
        'fraError
        '
        Me.fraError.Controls.Add(Me.lblErrorText)
        Me.fraError.Controls.Add(Me.lblErrorTextDesc)
        Me.fraError.Controls.Add(Me.lblErrorBG)
        Me.fraError.Controls.Add(Me.lblErrorBGDesc)
        Me.fraError.Location = New System.Drawing.Point(312, 96)
        Me.fraError.Name = "fraError"
        Me.fraError.Size = New System.Drawing.Size(136, 72)
        Me.fraError.TabIndex = 8
        Me.fraError.TabStop = False
        Me.fraError.Text = "Error Fields"
        '
        'lblErrorText
        '
        Me.lblErrorText.BackColor = System.Drawing.SystemColors.Window
        Me.lblErrorText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblErrorText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblErrorText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblErrorText.Location = New System.Drawing.Point(8, 24)
        Me.lblErrorText.Name = "lblErrorText"
        Me.lblErrorText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblErrorText.Size = New System.Drawing.Size(24, 16)
        Me.lblErrorText.TabIndex = 8
        '
        'lblErrorTextDesc
        '
        Me.lblErrorTextDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblErrorTextDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblErrorTextDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorTextDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblErrorTextDesc.Location = New System.Drawing.Point(40, 24)
        Me.lblErrorTextDesc.Name = "lblErrorTextDesc"
        Me.lblErrorTextDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblErrorTextDesc.Size = New System.Drawing.Size(72, 15)
        Me.lblErrorTextDesc.TabIndex = 6
        Me.lblErrorTextDesc.Text = "Text"
        '
        'lblErrorBG
        '
        Me.lblErrorBG.BackColor = System.Drawing.SystemColors.Window
        Me.lblErrorBG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblErrorBG.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblErrorBG.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorBG.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblErrorBG.Location = New System.Drawing.Point(8, 48)
        Me.lblErrorBG.Name = "lblErrorBG"
        Me.lblErrorBG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblErrorBG.Size = New System.Drawing.Size(24, 16)
        Me.lblErrorBG.TabIndex = 7
        '
        'lblErrorBGDesc
        '
        Me.lblErrorBGDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblErrorBGDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblErrorBGDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorBGDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblErrorBGDesc.Location = New System.Drawing.Point(40, 48)
        Me.lblErrorBGDesc.Name = "lblErrorBGDesc"
        Me.lblErrorBGDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblErrorBGDesc.Size = New System.Drawing.Size(80, 15)
        Me.lblErrorBGDesc.TabIndex = 5
        Me.lblErrorBGDesc.Text = "Background"
        '
        'fraFields
        '
        Me.fraFields.BackColor = System.Drawing.SystemColors.Control
        Me.fraFields.Controls.Add(Me.lblKeyableText)
        Me.fraFields.Controls.Add(Me.lblKeyableBG)
        Me.fraFields.Controls.Add(Me.lblKeyableTextDesc)
        Me.fraFields.Controls.Add(Me.lblKeyableBGDesc)
        Me.fraFields.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFields.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFields.Location = New System.Drawing.Point(168, 176)
        Me.fraFields.Name = "fraFields"
        Me.fraFields.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFields.Size = New System.Drawing.Size(136, 80)
        Me.fraFields.TabIndex = 5
        Me.fraFields.TabStop = False
        Me.fraFields.Text = "Keyable Fields"
        '
        'lblKeyableText
        '
        Me.lblKeyableText.BackColor = System.Drawing.SystemColors.Window
        Me.lblKeyableText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKeyableText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKeyableText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKeyableText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblKeyableText.Location = New System.Drawing.Point(8, 24)
        Me.lblKeyableText.Name = "lblKeyableText"
        Me.lblKeyableText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKeyableText.Size = New System.Drawing.Size(24, 16)
        Me.lblKeyableText.TabIndex = 10
        '
        'lblKeyableBG
        '
        Me.lblKeyableBG.BackColor = System.Drawing.SystemColors.Window
        Me.lblKeyableBG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKeyableBG.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKeyableBG.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKeyableBG.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblKeyableBG.Location = New System.Drawing.Point(8, 48)
        Me.lblKeyableBG.Name = "lblKeyableBG"
        Me.lblKeyableBG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKeyableBG.Size = New System.Drawing.Size(24, 16)
        Me.lblKeyableBG.TabIndex = 9
        '
        'lblKeyableTextDesc
        '
        Me.lblKeyableTextDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblKeyableTextDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKeyableTextDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKeyableTextDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKeyableTextDesc.Location = New System.Drawing.Point(40, 24)
        Me.lblKeyableTextDesc.Name = "lblKeyableTextDesc"
        Me.lblKeyableTextDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKeyableTextDesc.Size = New System.Drawing.Size(56, 15)
        Me.lblKeyableTextDesc.TabIndex = 6
        Me.lblKeyableTextDesc.Text = "Text"
        '
        'lblKeyableBGDesc
        '
        Me.lblKeyableBGDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblKeyableBGDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKeyableBGDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKeyableBGDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKeyableBGDesc.Location = New System.Drawing.Point(40, 48)
        Me.lblKeyableBGDesc.Name = "lblKeyableBGDesc"
        Me.lblKeyableBGDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKeyableBGDesc.Size = New System.Drawing.Size(80, 15)
        Me.lblKeyableBGDesc.TabIndex = 5
        Me.lblKeyableBGDesc.Text = "Background"
        '
        'fraLabels
        '
        Me.fraLabels.BackColor = System.Drawing.SystemColors.Control
        Me.fraLabels.Controls.Add(Me.lblNonKeyableDesc)
        Me.fraLabels.Controls.Add(Me.lblNonKeyableText)
        Me.fraLabels.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraLabels.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraLabels.Location = New System.Drawing.Point(312, 176)
        Me.fraLabels.Name = "fraLabels"
        Me.fraLabels.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraLabels.Size = New System.Drawing.Size(136, 48)
        Me.fraLabels.TabIndex = 9
        Me.fraLabels.TabStop = False
        Me.fraLabels.Text = "Non-Keyable Fields"
        '
        'lblNonKeyableDesc
        '
        Me.lblNonKeyableDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblNonKeyableDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNonKeyableDesc.Font = New System.Drawing.Font("AMS01", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNonKeyableDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNonKeyableDesc.Location = New System.Drawing.Point(40, 24)
        Me.lblNonKeyableDesc.Name = "lblNonKeyableDesc"
        Me.lblNonKeyableDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNonKeyableDesc.Size = New System.Drawing.Size(88, 21)
        Me.lblNonKeyableDesc.TabIndex = 29
        Me.lblNonKeyableDesc.Text = "Text"
        '
        'lblNonKeyableText
        '
        Me.lblNonKeyableText.BackColor = System.Drawing.SystemColors.Window
        Me.lblNonKeyableText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNonKeyableText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNonKeyableText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNonKeyableText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblNonKeyableText.Location = New System.Drawing.Point(8, 24)
        Me.lblNonKeyableText.Name = "lblNonKeyableText"
        Me.lblNonKeyableText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNonKeyableText.Size = New System.Drawing.Size(24, 16)
        Me.lblNonKeyableText.TabIndex = 17
        Me.lblNonKeyableText.Tag = "6"
        '
        'fraForm
        '
        Me.fraForm.BackColor = System.Drawing.SystemColors.Control
        Me.fraForm.Controls.Add(Me.lblLinesDesc)
        Me.fraForm.Controls.Add(Me.lblLines)
        Me.fraForm.Controls.Add(Me.lblUnderlineDesc)
        Me.fraForm.Controls.Add(Me.lblUnderline)
        Me.fraForm.Controls.Add(Me.lblFieldHdgDesc)
        Me.fraForm.Controls.Add(Me.lblFieldHeadings)
        Me.fraForm.Controls.Add(Me.lblFormInfo)
        Me.fraForm.Controls.Add(Me.lblFormColor)
        Me.fraForm.Controls.Add(Me.lblPanelColor)
        Me.fraForm.Controls.Add(Me.lblPanelInfo)
        Me.fraForm.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraForm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraForm.Location = New System.Drawing.Point(168, 16)
        Me.fraForm.Name = "fraForm"
        Me.fraForm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraForm.Size = New System.Drawing.Size(136, 152)
        Me.fraForm.TabIndex = 4
        Me.fraForm.TabStop = False
        Me.fraForm.Text = "Form "
        '
        'lblLinesDesc
        '
        Me.lblLinesDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblLinesDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLinesDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLinesDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLinesDesc.Location = New System.Drawing.Point(40, 96)
        Me.lblLinesDesc.Name = "lblLinesDesc"
        Me.lblLinesDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLinesDesc.Size = New System.Drawing.Size(88, 24)
        Me.lblLinesDesc.TabIndex = 97
        Me.lblLinesDesc.Text = "Lines"
        '
        'lblLines
        '
        Me.lblLines.BackColor = System.Drawing.SystemColors.Window
        Me.lblLines.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLines.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLines.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLines.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblLines.Location = New System.Drawing.Point(8, 96)
        Me.lblLines.Name = "lblLines"
        Me.lblLines.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLines.Size = New System.Drawing.Size(24, 16)
        Me.lblLines.TabIndex = 96
        '
        'lblUnderlineDesc
        '
        Me.lblUnderlineDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblUnderlineDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUnderlineDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnderlineDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUnderlineDesc.Location = New System.Drawing.Point(40, 72)
        Me.lblUnderlineDesc.Name = "lblUnderlineDesc"
        Me.lblUnderlineDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUnderlineDesc.Size = New System.Drawing.Size(88, 24)
        Me.lblUnderlineDesc.TabIndex = 95
        Me.lblUnderlineDesc.Text = "Underline Text"
        '
        'lblUnderline
        '
        Me.lblUnderline.BackColor = System.Drawing.SystemColors.Window
        Me.lblUnderline.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblUnderline.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUnderline.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnderline.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblUnderline.Location = New System.Drawing.Point(8, 72)
        Me.lblUnderline.Name = "lblUnderline"
        Me.lblUnderline.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUnderline.Size = New System.Drawing.Size(24, 16)
        Me.lblUnderline.TabIndex = 94
        '
        'lblFieldHdgDesc
        '
        Me.lblFieldHdgDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblFieldHdgDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFieldHdgDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldHdgDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFieldHdgDesc.Location = New System.Drawing.Point(40, 48)
        Me.lblFieldHdgDesc.Name = "lblFieldHdgDesc"
        Me.lblFieldHdgDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFieldHdgDesc.Size = New System.Drawing.Size(88, 24)
        Me.lblFieldHdgDesc.TabIndex = 93
        Me.lblFieldHdgDesc.Text = "Text"
        '
        'lblFieldHeadings
        '
        Me.lblFieldHeadings.BackColor = System.Drawing.SystemColors.Window
        Me.lblFieldHeadings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFieldHeadings.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFieldHeadings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldHeadings.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFieldHeadings.Location = New System.Drawing.Point(8, 48)
        Me.lblFieldHeadings.Name = "lblFieldHeadings"
        Me.lblFieldHeadings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFieldHeadings.Size = New System.Drawing.Size(24, 16)
        Me.lblFieldHeadings.TabIndex = 92
        '
        'lblFormInfo
        '
        Me.lblFormInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblFormInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFormInfo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFormInfo.Location = New System.Drawing.Point(40, 120)
        Me.lblFormInfo.Name = "lblFormInfo"
        Me.lblFormInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFormInfo.Size = New System.Drawing.Size(88, 25)
        Me.lblFormInfo.TabIndex = 91
        Me.lblFormInfo.Text = "Border"
        '
        'lblFormColor
        '
        Me.lblFormColor.BackColor = System.Drawing.SystemColors.Window
        Me.lblFormColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFormColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFormColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFormColor.Location = New System.Drawing.Point(8, 120)
        Me.lblFormColor.Name = "lblFormColor"
        Me.lblFormColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFormColor.Size = New System.Drawing.Size(24, 16)
        Me.lblFormColor.TabIndex = 90
        '
        'lblPanelColor
        '
        Me.lblPanelColor.BackColor = System.Drawing.SystemColors.Window
        Me.lblPanelColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPanelColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPanelColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelColor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblPanelColor.Location = New System.Drawing.Point(8, 24)
        Me.lblPanelColor.Name = "lblPanelColor"
        Me.lblPanelColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPanelColor.Size = New System.Drawing.Size(24, 16)
        Me.lblPanelColor.TabIndex = 36
        '
        'lblPanelInfo
        '
        Me.lblPanelInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblPanelInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPanelInfo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPanelInfo.Location = New System.Drawing.Point(40, 24)
        Me.lblPanelInfo.Name = "lblPanelInfo"
        Me.lblPanelInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPanelInfo.Size = New System.Drawing.Size(88, 24)
        Me.lblPanelInfo.TabIndex = 35
        Me.lblPanelInfo.Text = "Background"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(8, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(144, 16)
        Me.Label5.TabIndex = 75
        Me.Label5.Text = "Environment Schemes:"
        '
        'cboScheme
        '
        Me.cboScheme.BackColor = System.Drawing.SystemColors.Window
        Me.cboScheme.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.cboScheme.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScheme.Location = New System.Drawing.Point(8, 24)
        Me.cboScheme.Name = "cboScheme"
        Me.cboScheme.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScheme.Size = New System.Drawing.Size(144, 330)
        Me.cboScheme.TabIndex = 40
        Me.cboScheme.TabStop = False
        Me.cboScheme.Text = "cboScheme"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(456, 96)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(80, 32)
        Me.cmdCancel.TabIndex = 46
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDelete.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDelete.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDelete.Location = New System.Drawing.Point(8, 384)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDelete.Size = New System.Drawing.Size(144, 24)
        Me.cmdDelete.TabIndex = 43
        Me.cmdDelete.Text = "&Delete Scheme..."
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'lblColorDesc
        '
        Me.lblColorDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblColorDesc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblColorDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColorDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblColorDesc.Location = New System.Drawing.Point(168, 352)
        Me.lblColorDesc.Name = "lblColorDesc"
        Me.lblColorDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblColorDesc.Size = New System.Drawing.Size(368, 56)
        Me.lblColorDesc.TabIndex = 56
        '
        'SSSTab1_Retention
        '
        Me.SSSTab1_Retention.Controls.Add(Me.cmdRetentionCancel)
        Me.SSSTab1_Retention.Controls.Add(Me.cmdRetentionOK)
        Me.SSSTab1_Retention.Controls.Add(Me.GroupBox4)
        Me.SSSTab1_Retention.Location = New System.Drawing.Point(4, 29)
        Me.SSSTab1_Retention.Name = "SSSTab1_Retention"
        Me.SSSTab1_Retention.Size = New System.Drawing.Size(546, 417)
        Me.SSSTab1_Retention.TabIndex = 4
        Me.SSSTab1_Retention.Text = "Retention Rules"
        '
        'cmdRetentionCancel
        '
        Me.cmdRetentionCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdRetentionCancel.Location = New System.Drawing.Point(456, 64)
        Me.cmdRetentionCancel.Name = "cmdRetentionCancel"
        Me.cmdRetentionCancel.Size = New System.Drawing.Size(80, 32)
        Me.cmdRetentionCancel.TabIndex = 31
        Me.cmdRetentionCancel.Text = "&Cancel"
        '
        'cmdRetentionOK
        '
        Me.cmdRetentionOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRetentionOK.Location = New System.Drawing.Point(456, 16)
        Me.cmdRetentionOK.Name = "cmdRetentionOK"
        Me.cmdRetentionOK.Size = New System.Drawing.Size(80, 32)
        Me.cmdRetentionOK.TabIndex = 30
        Me.cmdRetentionOK.Text = "&OK"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkDisableDocumentCache)
        Me.GroupBox4.Controls.Add(Me.lblRetentionInfo)
        Me.GroupBox4.Controls.Add(Me.updnDeleted)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.updnInbox)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(432, 401)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "File Delivery Grids "
        '
        'chkDisableDocumentCache
        '
        Me.chkDisableDocumentCache.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkDisableDocumentCache.Location = New System.Drawing.Point(51, 223)
        Me.chkDisableDocumentCache.Name = "chkDisableDocumentCache"
        Me.chkDisableDocumentCache.Size = New System.Drawing.Size(343, 36)
        Me.chkDisableDocumentCache.TabIndex = 5
        Me.chkDisableDocumentCache.Text = "Disable Local Document Cache. (Don’t store copies of your AMS reports on your wor" & _
    "kstation.)"
        Me.chkDisableDocumentCache.UseVisualStyleBackColor = True
        '
        'lblRetentionInfo
        '
        Me.lblRetentionInfo.Location = New System.Drawing.Point(16, 24)
        Me.lblRetentionInfo.Name = "lblRetentionInfo"
        Me.lblRetentionInfo.Size = New System.Drawing.Size(400, 112)
        Me.lblRetentionInfo.TabIndex = 4
        Me.lblRetentionInfo.Text = "Info..."
        '
        'updnDeleted
        '
        Me.updnDeleted.Location = New System.Drawing.Point(328, 179)
        Me.updnDeleted.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.updnDeleted.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.updnDeleted.Name = "updnDeleted"
        Me.updnDeleted.Size = New System.Drawing.Size(48, 20)
        Me.updnDeleted.TabIndex = 3
        Me.updnDeleted.Value = New Decimal(New Integer() {45, 0, 0, 0})
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(48, 181)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(256, 16)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Days to keep files that are in your Deleted Grid:"
        '
        'updnInbox
        '
        Me.updnInbox.Location = New System.Drawing.Point(328, 147)
        Me.updnInbox.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.updnInbox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.updnInbox.Name = "updnInbox"
        Me.updnInbox.Size = New System.Drawing.Size(48, 20)
        Me.updnInbox.TabIndex = 1
        Me.updnInbox.Value = New Decimal(New Integer() {45, 0, 0, 0})
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(48, 149)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(256, 16)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Days to keep files that are in your Inbox Grid:"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(272, 248)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(81, 33)
        Me.Label1.TabIndex = 67
        Me.Label1.Text = "Label1"
        '
        'ColorDialog1
        '
        Me.ColorDialog1.AnyColor = True
        '
        'frmMain
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancelMain
        Me.ClientSize = New System.Drawing.Size(554, 450)
        Me.Controls.Add(Me.SSTab1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Environment Setup"
        Me.SSTab1.ResumeLayout(False)
        Me.SSTab1_TabPage3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.nudHistory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDeliveries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRecentItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.SSTab1_TabPage1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.fraMaxChar.ResumeLayout(False)
        Me.fraArrowKeys.ResumeLayout(False)
        Me.fraSelect.ResumeLayout(False)
        Me.fraInsert.ResumeLayout(False)
        Me.SSTab1_TabPage2.ResumeLayout(False)
        Me.fraGrids.ResumeLayout(False)
        Me.fraFKeys.ResumeLayout(False)
        Me.fraMessage.ResumeLayout(False)
        Me.fraError.ResumeLayout(False)
        Me.fraFields.ResumeLayout(False)
        Me.fraLabels.ResumeLayout(False)
        Me.fraForm.ResumeLayout(False)
        Me.SSSTab1_Retention.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.updnDeleted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnInbox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class

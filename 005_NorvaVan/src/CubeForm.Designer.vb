Partial Class CubeForm
    Inherits TelvaRen.TelvaRenMDIChildForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mMainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents mmiFile As System.Windows.Forms.MenuItem
    Friend WithEvents mmiOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mmiClose As System.Windows.Forms.MenuItem
    Friend WithEvents mmiSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mmiExport As System.Windows.Forms.MenuItem
    Friend WithEvents mmiProperties As System.Windows.Forms.MenuItem
    Friend WithEvents mmiSend As System.Windows.Forms.MenuItem
    Friend WithEvents mmiExit As System.Windows.Forms.MenuItem
    Friend WithEvents mmiHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mmiAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mtbbSeparator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mtbbSeparator3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mmiView As System.Windows.Forms.MenuItem
    Friend WithEvents mmiToolbar As System.Windows.Forms.MenuItem
    Friend WithEvents mmiFullScreen As System.Windows.Forms.MenuItem
    Friend WithEvents mmiViewSeparator1 As System.Windows.Forms.MenuItem
    Friend WithEvents mmiFileSeparator1 As System.Windows.Forms.MenuItem
    Friend WithEvents mmiFileSeparator2 As System.Windows.Forms.MenuItem
    Friend WithEvents mmiFileSeparator3 As System.Windows.Forms.MenuItem
    Friend WithEvents mmiFileSeparator5 As System.Windows.Forms.MenuItem
    Friend WithEvents mmiFileSeparator6 As System.Windows.Forms.MenuItem
    Friend WithEvents mtbbSeparator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton8 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mCubeToolbar As ObviTia.CubeToolbar
    Friend WithEvents mCube As ObviTia.DRADEREXCubeControl
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mMainMenu = New System.Windows.Forms.MainMenu
        Me.mmiFile = New System.Windows.Forms.MenuItem
        Me.mmiOpen = New System.Windows.Forms.MenuItem
        Me.mmiClose = New System.Windows.Forms.MenuItem
        Me.mmiFileSeparator1 = New System.Windows.Forms.MenuItem
        Me.mmiSaveAs = New System.Windows.Forms.MenuItem
        Me.mmiFileSeparator2 = New System.Windows.Forms.MenuItem
        Me.mmiExport = New System.Windows.Forms.MenuItem
        Me.mmiFileSeparator3 = New System.Windows.Forms.MenuItem
        Me.mmiProperties = New System.Windows.Forms.MenuItem
        Me.mmiFileSeparator5 = New System.Windows.Forms.MenuItem
        Me.mmiSend = New System.Windows.Forms.MenuItem
        Me.mmiFileSeparator6 = New System.Windows.Forms.MenuItem
        Me.mmiExit = New System.Windows.Forms.MenuItem
        Me.mmiView = New System.Windows.Forms.MenuItem
        Me.mmiToolbar = New System.Windows.Forms.MenuItem
        Me.mmiViewSeparator1 = New System.Windows.Forms.MenuItem
        Me.mmiFullScreen = New System.Windows.Forms.MenuItem
        Me.mmiHelp = New System.Windows.Forms.MenuItem
        Me.mmiAbout = New System.Windows.Forms.MenuItem
        Me.mtbbSeparator1 = New System.Windows.Forms.ToolBarButton
        Me.mtbbSeparator2 = New System.Windows.Forms.ToolBarButton
        Me.mtbbSeparator3 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton6 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton7 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton8 = New System.Windows.Forms.ToolBarButton
        Me.mCubeToolbar = New ObviTia.CubeToolbar
        Me.mCube = New ObviTia.DRADEREXCubeControl
        Me.SuspendLayout()
        '
        'mMainMenu
        '
        Me.mMainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmiFile, Me.mmiView, Me.mmiHelp})
        '
        'mmiFile
        '
        Me.mmiFile.Index = 0
        Me.mmiFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmiOpen, Me.mmiClose, Me.mmiFileSeparator1, Me.mmiSaveAs, Me.mmiFileSeparator2, Me.mmiExport, Me.mmiFileSeparator3, Me.mmiProperties, Me.mmiFileSeparator5, Me.mmiSend, Me.mmiFileSeparator6, Me.mmiExit})
        Me.mmiFile.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mmiFile.Text = "&File"
        '
        'mmiOpen
        '
        Me.mmiOpen.Index = 0
        Me.mmiOpen.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mmiOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mmiOpen.Text = "&Open..."
        '
        'mmiClose
        '
        Me.mmiClose.Index = 1
        Me.mmiClose.MergeOrder = 1
        Me.mmiClose.Text = "&Close"
        '
        'mmiFileSeparator1
        '
        Me.mmiFileSeparator1.Index = 2
        Me.mmiFileSeparator1.MergeOrder = 2
        Me.mmiFileSeparator1.Text = "-"
        '
        'mmiSaveAs
        '
        Me.mmiSaveAs.Index = 3
        Me.mmiSaveAs.MergeOrder = 3
        Me.mmiSaveAs.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mmiSaveAs.Text = "Save &As..."
        '
        'mmiFileSeparator2
        '
        Me.mmiFileSeparator2.Index = 4
        Me.mmiFileSeparator2.MergeOrder = 4
        Me.mmiFileSeparator2.Text = "-"
        '
        'mmiExport
        '
        Me.mmiExport.Index = 5
        Me.mmiExport.MergeOrder = 5
        Me.mmiExport.Text = "&Export..."
        '
        'mmiFileSeparator3
        '
        Me.mmiFileSeparator3.Index = 6
        Me.mmiFileSeparator3.MergeOrder = 6
        Me.mmiFileSeparator3.Text = "-"
        '
        'mmiProperties
        '
        Me.mmiProperties.Index = 7
        Me.mmiProperties.MergeOrder = 7
        Me.mmiProperties.Text = "Propert&ies..."
        '
        'mmiFileSeparator5
        '
        Me.mmiFileSeparator5.Index = 8
        Me.mmiFileSeparator5.MergeOrder = 11
        Me.mmiFileSeparator5.Text = "-"
        '
        'mmiSend
        '
        Me.mmiSend.Index = 9
        Me.mmiSend.MergeOrder = 12
        Me.mmiSend.Text = "Sen&d..."
        '
        'mmiFileSeparator6
        '
        Me.mmiFileSeparator6.Index = 10
        Me.mmiFileSeparator6.MergeOrder = 13
        Me.mmiFileSeparator6.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mmiFileSeparator6.Text = "-"
        '
        'mmiExit
        '
        Me.mmiExit.Index = 11
        Me.mmiExit.MergeOrder = 14
        Me.mmiExit.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mmiExit.Text = "E&xit"
        '
        'mmiView
        '
        Me.mmiView.Index = 1
        Me.mmiView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmiToolbar, Me.mmiViewSeparator1, Me.mmiFullScreen})
        Me.mmiView.MergeOrder = 3
        Me.mmiView.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mmiView.Text = "&View"
        '
        'mmiToolbar
        '
        Me.mmiToolbar.Index = 0
        Me.mmiToolbar.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mmiToolbar.Text = "&Toolbar"
        '
        'mmiViewSeparator1
        '
        Me.mmiViewSeparator1.Index = 1
        Me.mmiViewSeparator1.MergeOrder = 2
        Me.mmiViewSeparator1.Text = "-"
        '
        'mmiFullScreen
        '
        Me.mmiFullScreen.Index = 2
        Me.mmiFullScreen.MergeOrder = 3
        Me.mmiFullScreen.Shortcut = System.Windows.Forms.Shortcut.CtrlL
        Me.mmiFullScreen.Text = "Full Screen"
        '
        'mmiHelp
        '
        Me.mmiHelp.Index = 2
        Me.mmiHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmiAbout})
        Me.mmiHelp.MergeOrder = 3
        Me.mmiHelp.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mmiHelp.Text = "&Help"
        '
        'mmiAbout
        '
        Me.mmiAbout.Index = 0
        Me.mmiAbout.Text = "&About..."
        '
        'mtbbSeparator1
        '
        Me.mtbbSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'mtbbSeparator2
        '
        Me.mtbbSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'mtbbSeparator3
        '
        Me.mtbbSeparator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.ImageIndex = 0
        Me.ToolBarButton1.Text = "Open"
        Me.ToolBarButton1.ToolTipText = "Open"
        '
        'ToolBarButton2
        '
        Me.ToolBarButton2.ImageIndex = 1
        Me.ToolBarButton2.Text = "SaveAs"
        Me.ToolBarButton2.ToolTipText = "Save As"
        '
        'ToolBarButton3
        '
        Me.ToolBarButton3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarButton4
        '
        Me.ToolBarButton4.ImageIndex = 2
        Me.ToolBarButton4.ToolTipText = "Copy"
        '
        'ToolBarButton5
        '
        Me.ToolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarButton6
        '
        Me.ToolBarButton6.ImageIndex = 3
        Me.ToolBarButton6.ToolTipText = "Print"
        '
        'ToolBarButton7
        '
        Me.ToolBarButton7.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarButton8
        '
        Me.ToolBarButton8.ImageIndex = 4
        Me.ToolBarButton8.ToolTipText = "Help"
        '
        'mCubeToolbar
        '
        Me.mCubeToolbar.AppendToToolbar = Nothing
        Me.mCubeToolbar.Dock = System.Windows.Forms.DockStyle.None
        Me.mCubeToolbar.DropDownArrows = True
        Me.mCubeToolbar.Location = New System.Drawing.Point(272, 48)
        Me.mCubeToolbar.Name = "mCubeToolbar"
        Me.mCubeToolbar.NoOfSeparatorsToPrepend = 1
        Me.mCubeToolbar.ShowToolTips = True
        Me.mCubeToolbar.Size = New System.Drawing.Size(288, 28)
        Me.mCubeToolbar.TabIndex = 5
        Me.mCubeToolbar.Visible = False
        '
        'mCube
        '
        Me.mCube.CubeToolbar = Nothing
        Me.mCube.Location = New System.Drawing.Point(224, 168)
        Me.mCube.Name = "mCube"
        Me.mCube.Size = New System.Drawing.Size(352, 272)
        Me.mCube.TabIndex = 6
        '
        'CubeForm
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(824, 575)
        Me.Controls.Add(Me.mCube)
        Me.Controls.Add(Me.mCubeToolbar)
        Me.Menu = Me.mMainMenu
        Me.Name = "CubeForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRADEREX Cube"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class ReportViewerForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Me.Visible = False
            ' Under Mono the MDI client disposes a closed child from inside its Closed event, after
            ' taking it out of the client, and then still reads its MdiParent there; the form is
            ' detached from the parent already in that case.
            If Me.Parent IsNot Nothing Then Me.MdiParent = Nothing

            If mMainMenu IsNot Nothing Then
                For Each objMenuItem As ToolStripMenuItem In mMainMenu.Items
                    objMenuItem.ShortcutKeys = Keys.None
                    For Each objSubItem As Object In objMenuItem.DropDownItems
                        If TypeOf objSubItem Is ToolStripMenuItem Then
                            Dim objSubMenuItem As ToolStripMenuItem = CType(objSubItem, ToolStripMenuItem)
                            objSubMenuItem.ShortcutKeys = Keys.None
                        End If
                    Next
                Next
                mMainMenu.Items.Clear()
                mMainMenu.Dispose()
                mMainMenu = Nothing
            End If

            If mViewer IsNot Nothing Then
                mViewer.RevertContextMenus()
                RemoveHandler mViewer.OpenReportOnDragDrop, AddressOf mViewer_OpenReportOnDragDrop
                RemoveHandler mViewer.PageContinuityChanged, AddressOf mViewer_PageContinuityChanged
                RemoveHandler mViewer.PageScaleChanged, AddressOf mViewer_PageScaleChanged
                RemoveHandler mViewer.ShowMarginsChanged, AddressOf mViewer_ShowMarginsChanged
                RemoveHandler mViewer.UpdatePreferences, AddressOf mViewer_UpdatePreferences
                RemoveHandler mViewerToolbar.ZoomChanged, AddressOf mViewerToolbar_ZoomChanged
                RemoveHandler mViewerToolbar.ItemClicked, AddressOf mViewerToolbar_ButtonClick
            End If

            RemoveHandler mmiClose.Click, AddressOf mmiClose_Click
            RemoveHandler mmiSaveAs.Click, AddressOf mmiSaveAs_Click
            RemoveHandler mmiExport.Click, AddressOf mmiExport_Click
            RemoveHandler mmiProperties.Click, AddressOf mmiProperties_Click
            RemoveHandler mmiPageSetup.Click, AddressOf mmiPageSetup_Click
            RemoveHandler mmiPrint.Click, AddressOf mmiPrint_Click
            RemoveHandler mmiSend.Click, AddressOf mmiSend_Click
            RemoveHandler mmiCopy.Click, AddressOf mmiCopy_Click
            RemoveHandler mmiFind.Click, AddressOf mmiFind_Click
            RemoveHandler mmiFindNext.Click, AddressOf mmiFindNext_Click
            RemoveHandler mmiFindPrevious.Click, AddressOf mmiFindPrevious_Click
            RemoveHandler mmiFitInWindow.Click, AddressOf mmiFitInWindow_Click
            RemoveHandler mmiFitWidth.Click, AddressOf mmiFitWidth_Click
            RemoveHandler mmiSinglePage.Click, AddressOf mmiSinglePage_Click
            RemoveHandler mmiContinuous.Click, AddressOf mmiContinuous_Click
            RemoveHandler mmiShowMargins.Click, AddressOf mmiShowMargins_Click
            RemoveHandler mmiZoomIn.Click, AddressOf mmiZoomIn_Click
            RemoveHandler mmiZoomOut.Click, AddressOf mmiZoomOut_Click
            RemoveHandler mmiZoomTo.Click, AddressOf mmiZoomTo_Click
            RemoveHandler mmiSelectAll.Click, AddressOf mmiSelectAll_Click
            RemoveHandler mmiSelectCurrentPage.Click, AddressOf mmiSelectCurrentPage_Click
            RemoveHandler mmiPreferences.Click, AddressOf mmiPreferences_Click
            RemoveHandler Draderex.Utils.cUtils.OnIconHeightChange, AddressOf UpdateToolStripImages

            If components IsNot Nothing Then
                components.Dispose()
            End If

            If mImageList IsNot Nothing Then
                mImageList.Dispose()
                mImageList = Nothing
            End If

            mUpdateAllOpenReportPrefs = Nothing

            If milViewer IsNot Nothing Then
                milViewer.Dispose()
                milViewer = Nothing
            End If

            If mViewerToolbar IsNot Nothing Then
                mViewerToolbar.Dispose()
                mViewerToolbar = Nothing
            End If

            If mViewer IsNot Nothing Then
                mViewer.ViewerToolbar = Nothing
                mViewer.Dispose()
                mViewer = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents mImageList As System.Windows.Forms.ImageList
    Friend WithEvents milViewer As System.Windows.Forms.ImageList
    Friend WithEvents mMainMenu As SoltaVel.draderexMenuStrip
    Friend WithEvents mmiFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiPageSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiSend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mtbbSeparator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mtbbSeparator3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mmiEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiFindNext As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mmiEditSeparator1 As System.Windows.Forms.ToolStripSeparator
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
    Friend WithEvents mtbbSeparator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mmiEditSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mViewerToolbar As TalmeLio.ViewerToolbar
    Friend WithEvents mmiEditSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mmiPreferences As System.Windows.Forms.ToolStripMenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportViewerForm))
        Me.mMainMenu = New SoltaVel.draderexMenuStrip
        Me.mmiFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiClose = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFileSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFileSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiExport = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFileSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiProperties = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFileSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiPageSetup = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiPrint = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFileSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiSend = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFileSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiEditSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiSelectAll = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiSelectCurrentPage = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiEditSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiFind = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFindNext = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFindPrevious = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiEditSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiPreferences = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiView = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiViewSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiViewSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiZoomIn = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiZoomOut = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiZoomTo = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiViewSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiFitInWindow = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiFitWidth = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiViewSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiSinglePage = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiContinuous = New System.Windows.Forms.ToolStripMenuItem
        Me.mmiViewSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.mmiShowMargins = New System.Windows.Forms.ToolStripMenuItem
        Me.mtbbSeparator1 = New System.Windows.Forms.ToolBarButton
        Me.mtbbSeparator2 = New System.Windows.Forms.ToolBarButton
        Me.mtbbSeparator3 = New System.Windows.Forms.ToolBarButton
        Me.mViewer = New TalmeLio.Viewer
        Me.mViewerToolbar = New TalmeLio.ViewerToolbar
        Me.mImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.milViewer = New System.Windows.Forms.ImageList(Me.components)
        Me.mMainMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'mMainMenu
        '
        Me.mMainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiFile, Me.mmiEdit, Me.mmiView})
        Me.mMainMenu.Location = New System.Drawing.Point(0, 0)
        Me.mMainMenu.Name = "mMainMenu"
        Me.mMainMenu.Size = New System.Drawing.Size(672, 24)
        Me.mMainMenu.TabIndex = 6
        '
        'mmiFile
        '
        Me.mmiFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiClose, Me.mmiFileSeparator1, Me.mmiSaveAs, Me.mmiFileSeparator2, Me.mmiExport, Me.mmiFileSeparator3, Me.mmiProperties, Me.mmiFileSeparator4, Me.mmiPageSetup, Me.mmiPrint, Me.mmiFileSeparator5, Me.mmiSend, Me.mmiFileSeparator6})
        Me.mmiFile.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.mmiFile.Name = "mmiFile"
        Me.mmiFile.Size = New System.Drawing.Size(37, 20)
        Me.mmiFile.Text = "&File"
        '
        'mmiClose
        '
        Me.mmiClose.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiClose.MergeIndex = 3
        Me.mmiClose.Name = "mmiClose"
        Me.mmiClose.Size = New System.Drawing.Size(163, 22)
        Me.mmiClose.Text = "&Close"
        '
        'mmiFileSeparator1
        '
        Me.mmiFileSeparator1.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiFileSeparator1.MergeIndex = 4
        Me.mmiFileSeparator1.Name = "mmiFileSeparator1"
        Me.mmiFileSeparator1.Size = New System.Drawing.Size(160, 6)
        '
        'mmiSaveAs
        '
        Me.mmiSaveAs.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiSaveAs.MergeIndex = 5
        Me.mmiSaveAs.Name = "mmiSaveAs"
        Me.mmiSaveAs.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mmiSaveAs.Size = New System.Drawing.Size(163, 22)
        Me.mmiSaveAs.Text = "Save &As..."
        '
        'mmiFileSeparator2
        '
        Me.mmiFileSeparator2.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiFileSeparator2.MergeIndex = 6
        Me.mmiFileSeparator2.Name = "mmiFileSeparator2"
        Me.mmiFileSeparator2.Size = New System.Drawing.Size(160, 6)
        '
        'mmiExport
        '
        Me.mmiExport.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiExport.MergeIndex = 7
        Me.mmiExport.Name = "mmiExport"
        Me.mmiExport.Size = New System.Drawing.Size(163, 22)
        Me.mmiExport.Text = "&Export..."
        '
        'mmiFileSeparator3
        '
        Me.mmiFileSeparator3.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiFileSeparator3.MergeIndex = 8
        Me.mmiFileSeparator3.Name = "mmiFileSeparator3"
        Me.mmiFileSeparator3.Size = New System.Drawing.Size(160, 6)
        '
        'mmiProperties
        '
        Me.mmiProperties.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiProperties.MergeIndex = 9
        Me.mmiProperties.Name = "mmiProperties"
        Me.mmiProperties.Size = New System.Drawing.Size(163, 22)
        Me.mmiProperties.Text = "Propert&ies..."
        '
        'mmiFileSeparator4
        '
        Me.mmiFileSeparator4.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiFileSeparator4.MergeIndex = 10
        Me.mmiFileSeparator4.Name = "mmiFileSeparator4"
        Me.mmiFileSeparator4.Size = New System.Drawing.Size(160, 6)
        '
        'mmiPageSetup
        '
        Me.mmiPageSetup.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiPageSetup.MergeIndex = 11
        Me.mmiPageSetup.Name = "mmiPageSetup"
        Me.mmiPageSetup.Size = New System.Drawing.Size(163, 22)
        Me.mmiPageSetup.Text = "Page &Setup..."
        '
        'mmiPrint
        '
        Me.mmiPrint.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiPrint.MergeIndex = 12
        Me.mmiPrint.Name = "mmiPrint"
        Me.mmiPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mmiPrint.Size = New System.Drawing.Size(163, 22)
        Me.mmiPrint.Text = "&Print..."
        '
        'mmiFileSeparator5
        '
        Me.mmiFileSeparator5.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiFileSeparator5.MergeIndex = 13
        Me.mmiFileSeparator5.Name = "mmiFileSeparator5"
        Me.mmiFileSeparator5.Size = New System.Drawing.Size(160, 6)
        '
        'mmiSend
        '
        Me.mmiSend.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiSend.MergeIndex = 14
        Me.mmiSend.Name = "mmiSend"
        Me.mmiSend.Size = New System.Drawing.Size(163, 22)
        Me.mmiSend.Text = "Sen&d..."
        '
        'mmiFileSeparator6
        '
        Me.mmiFileSeparator6.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.mmiFileSeparator6.MergeIndex = 15
        Me.mmiFileSeparator6.Name = "mmiFileSeparator6"
        Me.mmiFileSeparator6.Size = New System.Drawing.Size(160, 6)
        '
        'mmiEdit
        '
        Me.mmiEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiCopy, Me.mmiEditSeparator1, Me.mmiSelectAll, Me.mmiSelectCurrentPage, Me.mmiEditSeparator2, Me.mmiFind, Me.mmiFindNext, Me.mmiFindPrevious, Me.mmiEditSeparator3, Me.mmiPreferences})
        Me.mmiEdit.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mmiEdit.MergeIndex = 1
        Me.mmiEdit.Name = "mmiEdit"
        Me.mmiEdit.Size = New System.Drawing.Size(39, 20)
        Me.mmiEdit.Text = "&Edit"
        '
        'mmiCopy
        '
        Me.mmiCopy.MergeAction = System.Windows.Forms.MergeAction.Replace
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
        Me.mmiView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmiViewSeparator4, Me.mmiZoomIn, Me.mmiZoomOut, Me.mmiZoomTo, Me.mmiViewSeparator2, Me.mmiFitInWindow, Me.mmiFitWidth, Me.mmiViewSeparator3, Me.mmiSinglePage, Me.mmiContinuous, Me.mmiViewSeparator5, Me.mmiShowMargins})
        Me.mmiView.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.mmiView.MergeIndex = 3
        Me.mmiView.Name = "mmiView"
        Me.mmiView.Size = New System.Drawing.Size(44, 20)
        Me.mmiView.Text = "&View"
        '
        'mmiViewSeparator1
        '
        Me.mmiViewSeparator1.MergeIndex = 31
        Me.mmiViewSeparator1.Name = "mmiViewSeparator1"
        Me.mmiViewSeparator1.Size = New System.Drawing.Size(191, 6)
        '
        'mmiViewSeparator4
        '
        Me.mmiViewSeparator4.MergeAction = System.Windows.Forms.MergeAction.Replace
        Me.mmiViewSeparator4.MergeIndex = 34
        Me.mmiViewSeparator4.Name = "mmiViewSeparator4"
        Me.mmiViewSeparator4.Size = New System.Drawing.Size(191, 6)
        '
        'mmiZoomIn
        '
        Me.mmiZoomIn.MergeIndex = 35
        Me.mmiZoomIn.Name = "mmiZoomIn"
        Me.mmiZoomIn.Size = New System.Drawing.Size(194, 22)
        Me.mmiZoomIn.Text = "Zoom In"
        '
        'mmiZoomOut
        '
        Me.mmiZoomOut.MergeIndex = 36
        Me.mmiZoomOut.Name = "mmiZoomOut"
        Me.mmiZoomOut.Size = New System.Drawing.Size(194, 22)
        Me.mmiZoomOut.Text = "Zoom Out"
        '
        'mmiZoomTo
        '
        Me.mmiZoomTo.MergeIndex = 37
        Me.mmiZoomTo.Name = "mmiZoomTo"
        Me.mmiZoomTo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mmiZoomTo.Size = New System.Drawing.Size(194, 22)
        Me.mmiZoomTo.Text = "Zoom To..."
        '
        'mmiViewSeparator2
        '
        Me.mmiViewSeparator2.MergeIndex = 38
        Me.mmiViewSeparator2.Name = "mmiViewSeparator2"
        Me.mmiViewSeparator2.Size = New System.Drawing.Size(191, 6)
        '
        'mmiFitInWindow
        '
        Me.mmiFitInWindow.Checked = True
        Me.mmiFitInWindow.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.mmiFitInWindow.MergeIndex = 39
        Me.mmiFitInWindow.Name = "mmiFitInWindow"
        Me.mmiFitInWindow.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.mmiFitInWindow.Size = New System.Drawing.Size(194, 22)
        Me.mmiFitInWindow.Text = "Fit In Window"
        '
        'mmiFitWidth
        '
        Me.mmiFitWidth.Checked = True
        Me.mmiFitWidth.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.mmiFitWidth.MergeIndex = 41
        Me.mmiFitWidth.Name = "mmiFitWidth"
        Me.mmiFitWidth.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.mmiFitWidth.Size = New System.Drawing.Size(194, 22)
        Me.mmiFitWidth.Text = "Fit Width"
        '
        'mmiViewSeparator3
        '
        Me.mmiViewSeparator3.MergeIndex = 42
        Me.mmiViewSeparator3.Name = "mmiViewSeparator3"
        Me.mmiViewSeparator3.Size = New System.Drawing.Size(191, 6)
        '
        'mmiSinglePage
        '
        Me.mmiSinglePage.Checked = True
        Me.mmiSinglePage.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.mmiSinglePage.MergeIndex = 43
        Me.mmiSinglePage.Name = "mmiSinglePage"
        Me.mmiSinglePage.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.mmiSinglePage.Size = New System.Drawing.Size(194, 22)
        Me.mmiSinglePage.Text = "Single Page"
        '
        'mmiContinuous
        '
        Me.mmiContinuous.Checked = True
        Me.mmiContinuous.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.mmiContinuous.MergeIndex = 44
        Me.mmiContinuous.Name = "mmiContinuous"
        Me.mmiContinuous.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.mmiContinuous.Size = New System.Drawing.Size(194, 22)
        Me.mmiContinuous.Text = "Continuous"
        '
        'mmiViewSeparator5
        '
        Me.mmiViewSeparator5.MergeIndex = 45
        Me.mmiViewSeparator5.Name = "mmiViewSeparator5"
        Me.mmiViewSeparator5.Size = New System.Drawing.Size(191, 6)
        '
        'mmiShowMargins
        '
        Me.mmiShowMargins.MergeIndex = 46
        Me.mmiShowMargins.Name = "mmiShowMargins"
        Me.mmiShowMargins.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.mmiShowMargins.Size = New System.Drawing.Size(194, 22)
        Me.mmiShowMargins.Text = "Show &Margins"
        '
        'mtbbSeparator1
        '
        Me.mtbbSeparator1.Name = "mtbbSeparator1"
        Me.mtbbSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'mtbbSeparator2
        '
        Me.mtbbSeparator2.Name = "mtbbSeparator2"
        Me.mtbbSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'mtbbSeparator3
        '
        Me.mtbbSeparator3.Name = "mtbbSeparator3"
        Me.mtbbSeparator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'mViewer
        '
        Me.mViewer.AutoScrollMinSize = New System.Drawing.Size(1080, 1397)
        Me.mViewer.Location = New System.Drawing.Point(56, 72)
        Me.mViewer.Name = "mViewer"
        Me.mViewer.PageContinuity = TalmeLio.Viewer.PageContinuityType.Continuous
        Me.mViewer.PageScale = TalmeLio.Viewer.PageScaleType.FitWidth
        Me.mViewer.ShowMargins = False
        Me.mViewer.Size = New System.Drawing.Size(532, 351)
        Me.mViewer.TabIndex = 4
        Me.mViewer.Tool = TalmeLio.Viewer.ToolType.HandTool
        Me.mViewer.ViewerToolbar = Nothing
        '
        'mViewerToolbar
        '
        Me.mViewerToolbar.Location = New System.Drawing.Point(0, 24)
        Me.mViewerToolbar.Name = "mViewerToolbar"
        Me.mViewerToolbar.Size = New System.Drawing.Size(672, 25)
        Me.mViewerToolbar.TabIndex = 5
        Me.mViewerToolbar.Visible = False
        '
        'mImageList
        '
        Me.mImageList.ImageStream = CType(resources.GetObject("mImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.mImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.mImageList.Images.SetKeyName(0, "open opt2.png")
        Me.mImageList.Images.SetKeyName(1, "save.png")
        Me.mImageList.Images.SetKeyName(2, "copy to clipboard.png")
        Me.mImageList.Images.SetKeyName(3, "printing.png")
        Me.mImageList.Images.SetKeyName(4, "help-----about draderex client.png")
        Me.mImageList.Images.SetKeyName(5, "MAIL03.ICO")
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
        'ReportViewerForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(672, 475)
        Me.Controls.Add(Me.mViewer)
        Me.Controls.Add(Me.mViewerToolbar)
        Me.Controls.Add(Me.mMainMenu)
        Me.MainMenuStrip = Me.mMainMenu
        Me.Name = "ReportViewerForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRADEREX Report Viewer"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.mMainMenu.ResumeLayout(False)
        Me.mMainMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

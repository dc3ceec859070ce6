Partial Class frmPowerGrid
    Inherits TelvaRen.TelvaRenMDIChildForm

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents mnuFileLoad As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSepBar1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents mnuFilePrintPreview As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFilePrintGrid As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSepBar2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSavewLayout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditPaste As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsHideSelected As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsShowAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsTotalCol As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSortSel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsGroupSel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSepBar1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSepBar2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsZoom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSepBar3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSepBar4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsFilter As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSepBar5 As System.Windows.Forms.MenuItem
    Friend WithEvents tbOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPrintPreview As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPrint As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbHideSel As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbShowAllCols As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbTotal As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbGroup As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbTreeLevels As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbZoom As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep8 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbFilter As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuZoom200 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom175 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom150 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom125 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom100 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom75 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom50 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom25 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomCustom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomAuto As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTreeLvl1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTreeLvl2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTreeLvl3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTreeLvl4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTreeLvl5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTreeLvl6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTreeLvl7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSortAsc As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSortDesc As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsExtRightCol As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSepBar6 As System.Windows.Forms.MenuItem
    Friend WithEvents ctxTreeLvl As System.Windows.Forms.ContextMenu
    Friend WithEvents ctxZoomLvl As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuOptionsShowTreeLevels As System.Windows.Forms.MenuItem
    Friend WithEvents tbSortAsc As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSortDesc As System.Windows.Forms.ToolBarButton
    Friend WithEvents DraderexGridCtl2 As SoltaVel.PowerGrid
    Friend WithEvents tbSaveLayout As System.Windows.Forms.ToolBarButton
    Friend WithEvents ctxFilter As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuFilterbyExample As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFilterbyForm As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFilterOff As System.Windows.Forms.MenuItem
    Public WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSepBar7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsReset As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep9 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbResetGrid As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuOptionsSepBar8 As System.Windows.Forms.MenuItem
    Friend WithEvents ctxGroup As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuOptionsGroupAsc As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsGroupDsc As System.Windows.Forms.MenuItem
    Friend WithEvents C1FlexGrid1 As C1.Win.C1FlexGrid.C1FlexGrid
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPowerGrid))
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuFileLoad = New System.Windows.Forms.MenuItem()
        Me.mnuFileSave = New System.Windows.Forms.MenuItem()
        Me.mnuFileSavewLayout = New System.Windows.Forms.MenuItem()
        Me.mnuFileSepBar1 = New System.Windows.Forms.MenuItem()
        Me.mnuFilePrintPreview = New System.Windows.Forms.MenuItem()
        Me.mnuFilePrintGrid = New System.Windows.Forms.MenuItem()
        Me.mnuFileSepBar2 = New System.Windows.Forms.MenuItem()
        Me.mnuFileExit = New System.Windows.Forms.MenuItem()
        Me.mnuEdit = New System.Windows.Forms.MenuItem()
        Me.mnuEditCopy = New System.Windows.Forms.MenuItem()
        Me.mnuEditPaste = New System.Windows.Forms.MenuItem()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsHideSelected = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsShowAll = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSepBar1 = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsTotalCol = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSepBar2 = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSortSel = New System.Windows.Forms.MenuItem()
        Me.mnuSortAsc = New System.Windows.Forms.MenuItem()
        Me.mnuSortDesc = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsGroupSel = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsGroupAsc = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsGroupDsc = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSepBar3 = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsShowTreeLevels = New System.Windows.Forms.MenuItem()
        Me.mnuTreeLvl1 = New System.Windows.Forms.MenuItem()
        Me.mnuTreeLvl2 = New System.Windows.Forms.MenuItem()
        Me.mnuTreeLvl3 = New System.Windows.Forms.MenuItem()
        Me.mnuTreeLvl4 = New System.Windows.Forms.MenuItem()
        Me.mnuTreeLvl5 = New System.Windows.Forms.MenuItem()
        Me.mnuTreeLvl6 = New System.Windows.Forms.MenuItem()
        Me.mnuTreeLvl7 = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSepBar4 = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsZoom = New System.Windows.Forms.MenuItem()
        Me.mnuZoomAuto = New System.Windows.Forms.MenuItem()
        Me.mnuZoom200 = New System.Windows.Forms.MenuItem()
        Me.mnuZoom175 = New System.Windows.Forms.MenuItem()
        Me.mnuZoom150 = New System.Windows.Forms.MenuItem()
        Me.mnuZoom125 = New System.Windows.Forms.MenuItem()
        Me.mnuZoom100 = New System.Windows.Forms.MenuItem()
        Me.mnuZoom75 = New System.Windows.Forms.MenuItem()
        Me.mnuZoom50 = New System.Windows.Forms.MenuItem()
        Me.mnuZoom25 = New System.Windows.Forms.MenuItem()
        Me.mnuZoomCustom = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSepBar5 = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsFilter = New System.Windows.Forms.MenuItem()
        Me.mnuFilterbyExample = New System.Windows.Forms.MenuItem()
        Me.mnuFilterbyForm = New System.Windows.Forms.MenuItem()
        Me.mnuFilterOff = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSepBar6 = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsExtRightCol = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSepBar7 = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsReset = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSepBar8 = New System.Windows.Forms.MenuItem()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.ToolBar1 = New System.Windows.Forms.ToolBar()
        Me.tbOpen = New System.Windows.Forms.ToolBarButton()
        Me.tbSave = New System.Windows.Forms.ToolBarButton()
        Me.tbSaveLayout = New System.Windows.Forms.ToolBarButton()
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton()
        Me.tbPrintPreview = New System.Windows.Forms.ToolBarButton()
        Me.tbPrint = New System.Windows.Forms.ToolBarButton()
        Me.tbSep2 = New System.Windows.Forms.ToolBarButton()
        Me.tbCopy = New System.Windows.Forms.ToolBarButton()
        Me.tbPaste = New System.Windows.Forms.ToolBarButton()
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton()
        Me.tbHideSel = New System.Windows.Forms.ToolBarButton()
        Me.tbShowAllCols = New System.Windows.Forms.ToolBarButton()
        Me.tbSep4 = New System.Windows.Forms.ToolBarButton()
        Me.tbTotal = New System.Windows.Forms.ToolBarButton()
        Me.tbSep5 = New System.Windows.Forms.ToolBarButton()
        Me.tbSortAsc = New System.Windows.Forms.ToolBarButton()
        Me.tbSortDesc = New System.Windows.Forms.ToolBarButton()
        Me.tbGroup = New System.Windows.Forms.ToolBarButton()
        Me.ctxGroup = New System.Windows.Forms.ContextMenu()
        Me.tbSep6 = New System.Windows.Forms.ToolBarButton()
        Me.tbTreeLevels = New System.Windows.Forms.ToolBarButton()
        Me.ctxTreeLvl = New System.Windows.Forms.ContextMenu()
        Me.tbSep7 = New System.Windows.Forms.ToolBarButton()
        Me.tbZoom = New System.Windows.Forms.ToolBarButton()
        Me.ctxZoomLvl = New System.Windows.Forms.ContextMenu()
        Me.tbSep8 = New System.Windows.Forms.ToolBarButton()
        Me.tbFilter = New System.Windows.Forms.ToolBarButton()
        Me.ctxFilter = New System.Windows.Forms.ContextMenu()
        Me.tbSep9 = New System.Windows.Forms.ToolBarButton()
        Me.tbResetGrid = New System.Windows.Forms.ToolBarButton()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.DraderexGridCtl2 = New SoltaVel.PowerGrid()
        Me.C1FlexGrid1 = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.DraderexGridCtl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1FlexGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.TabIndex = 5
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuEdit, Me.mnuOptions})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileLoad, Me.mnuFileSave, Me.mnuFileSavewLayout, Me.mnuFileSepBar1, Me.mnuFilePrintPreview, Me.mnuFilePrintGrid, Me.mnuFileSepBar2, Me.mnuFileExit})
        Me.mnuFile.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuFile.Text = "&File"
        '
        'mnuFileLoad
        '
        Me.mnuFileLoad.Index = 0
        Me.mnuFileLoad.Text = "&Load CSV File"
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Index = 1
        Me.mnuFileSave.MergeOrder = 1
        Me.mnuFileSave.Text = "&Save CSV File"
        '
        'mnuFileSavewLayout
        '
        Me.mnuFileSavewLayout.Index = 2
        Me.mnuFileSavewLayout.MergeOrder = 2
        Me.mnuFileSavewLayout.Text = "Save CSV w/&Layout"
        '
        'mnuFileSepBar1
        '
        Me.mnuFileSepBar1.Index = 3
        Me.mnuFileSepBar1.MergeOrder = 3
        Me.mnuFileSepBar1.Text = "-"
        '
        'mnuFilePrintPreview
        '
        Me.mnuFilePrintPreview.Index = 4
        Me.mnuFilePrintPreview.MergeOrder = 4
        Me.mnuFilePrintPreview.Text = "Print &Preview"
        '
        'mnuFilePrintGrid
        '
        Me.mnuFilePrintGrid.Index = 5
        Me.mnuFilePrintGrid.MergeOrder = 5
        Me.mnuFilePrintGrid.Text = "Print &Grid"
        '
        'mnuFileSepBar2
        '
        Me.mnuFileSepBar2.Index = 6
        Me.mnuFileSepBar2.MergeOrder = 6
        Me.mnuFileSepBar2.Text = "-"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 7
        Me.mnuFileExit.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuEdit
        '
        Me.mnuEdit.Index = 1
        Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditCopy, Me.mnuEditPaste})
        Me.mnuEdit.MergeOrder = 1
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuEditCopy
        '
        Me.mnuEditCopy.Index = 0
        Me.mnuEditCopy.Text = "&Copy"
        '
        'mnuEditPaste
        '
        Me.mnuEditPaste.Index = 1
        Me.mnuEditPaste.Text = "&Paste"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 2
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptionsHideSelected, Me.mnuOptionsShowAll, Me.mnuOptionsSepBar1, Me.mnuOptionsTotalCol, Me.mnuOptionsSepBar2, Me.mnuOptionsSortSel, Me.mnuOptionsGroupSel, Me.mnuOptionsSepBar3, Me.mnuOptionsShowTreeLevels, Me.mnuOptionsSepBar4, Me.mnuOptionsZoom, Me.mnuOptionsSepBar5, Me.mnuOptionsFilter, Me.mnuOptionsSepBar6, Me.mnuOptionsExtRightCol, Me.mnuOptionsSepBar7, Me.mnuOptionsReset, Me.mnuOptionsSepBar8})
        Me.mnuOptions.MergeOrder = 3
        Me.mnuOptions.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuOptions.Text = "&Options"
        '
        'mnuOptionsHideSelected
        '
        Me.mnuOptionsHideSelected.Index = 0
        Me.mnuOptionsHideSelected.Text = "&Hide Selected Column(s)"
        '
        'mnuOptionsShowAll
        '
        Me.mnuOptionsShowAll.Index = 1
        Me.mnuOptionsShowAll.MergeOrder = 1
        Me.mnuOptionsShowAll.Text = "Show &All Columns"
        '
        'mnuOptionsSepBar1
        '
        Me.mnuOptionsSepBar1.Index = 2
        Me.mnuOptionsSepBar1.MergeOrder = 2
        Me.mnuOptionsSepBar1.Text = "-"
        '
        'mnuOptionsTotalCol
        '
        Me.mnuOptionsTotalCol.Index = 3
        Me.mnuOptionsTotalCol.MergeOrder = 3
        Me.mnuOptionsTotalCol.Text = "&Total Column"
        '
        'mnuOptionsSepBar2
        '
        Me.mnuOptionsSepBar2.Index = 4
        Me.mnuOptionsSepBar2.MergeOrder = 4
        Me.mnuOptionsSepBar2.Text = "-"
        '
        'mnuOptionsSortSel
        '
        Me.mnuOptionsSortSel.Index = 5
        Me.mnuOptionsSortSel.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSortAsc, Me.mnuSortDesc})
        Me.mnuOptionsSortSel.MergeOrder = 5
        Me.mnuOptionsSortSel.Text = "&Sort Selected Column(s)"
        '
        'mnuSortAsc
        '
        Me.mnuSortAsc.Index = 0
        Me.mnuSortAsc.Text = "Ascending"
        '
        'mnuSortDesc
        '
        Me.mnuSortDesc.Index = 1
        Me.mnuSortDesc.Text = "Descending"
        '
        'mnuOptionsGroupSel
        '
        Me.mnuOptionsGroupSel.Index = 6
        Me.mnuOptionsGroupSel.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptionsGroupAsc, Me.mnuOptionsGroupDsc})
        Me.mnuOptionsGroupSel.MergeOrder = 6
        Me.mnuOptionsGroupSel.Text = "&Group && Sort Selected Column(s)"
        '
        'mnuOptionsGroupAsc
        '
        Me.mnuOptionsGroupAsc.Index = 0
        Me.mnuOptionsGroupAsc.Text = "Ascending"
        '
        'mnuOptionsGroupDsc
        '
        Me.mnuOptionsGroupDsc.Index = 1
        Me.mnuOptionsGroupDsc.Text = "Descending"
        '
        'mnuOptionsSepBar3
        '
        Me.mnuOptionsSepBar3.Index = 7
        Me.mnuOptionsSepBar3.MergeOrder = 7
        Me.mnuOptionsSepBar3.Text = "-"
        '
        'mnuOptionsShowTreeLevels
        '
        Me.mnuOptionsShowTreeLevels.Index = 8
        Me.mnuOptionsShowTreeLevels.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTreeLvl1, Me.mnuTreeLvl2, Me.mnuTreeLvl3, Me.mnuTreeLvl4, Me.mnuTreeLvl5, Me.mnuTreeLvl6, Me.mnuTreeLvl7})
        Me.mnuOptionsShowTreeLevels.MergeOrder = 8
        Me.mnuOptionsShowTreeLevels.Text = "Show Tree &Levels"
        '
        'mnuTreeLvl1
        '
        Me.mnuTreeLvl1.Index = 0
        Me.mnuTreeLvl1.Text = "1"
        '
        'mnuTreeLvl2
        '
        Me.mnuTreeLvl2.Index = 1
        Me.mnuTreeLvl2.Text = "2"
        '
        'mnuTreeLvl3
        '
        Me.mnuTreeLvl3.Index = 2
        Me.mnuTreeLvl3.Text = "3"
        '
        'mnuTreeLvl4
        '
        Me.mnuTreeLvl4.Index = 3
        Me.mnuTreeLvl4.Text = "4"
        '
        'mnuTreeLvl5
        '
        Me.mnuTreeLvl5.Index = 4
        Me.mnuTreeLvl5.Text = "5"
        '
        'mnuTreeLvl6
        '
        Me.mnuTreeLvl6.Index = 5
        Me.mnuTreeLvl6.Text = "6"
        '
        'mnuTreeLvl7
        '
        Me.mnuTreeLvl7.Index = 6
        Me.mnuTreeLvl7.Text = "7"
        '
        'mnuOptionsSepBar4
        '
        Me.mnuOptionsSepBar4.Index = 9
        Me.mnuOptionsSepBar4.MergeOrder = 9
        Me.mnuOptionsSepBar4.Text = "-"
        '
        'mnuOptionsZoom
        '
        Me.mnuOptionsZoom.Index = 10
        Me.mnuOptionsZoom.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuZoomAuto, Me.mnuZoom200, Me.mnuZoom175, Me.mnuZoom150, Me.mnuZoom125, Me.mnuZoom100, Me.mnuZoom75, Me.mnuZoom50, Me.mnuZoom25, Me.mnuZoomCustom})
        Me.mnuOptionsZoom.MergeOrder = 10
        Me.mnuOptionsZoom.Text = "&Zoom Grid"
        '
        'mnuZoomAuto
        '
        Me.mnuZoomAuto.Index = 0
        Me.mnuZoomAuto.Text = "Auto Zoom"
        '
        'mnuZoom200
        '
        Me.mnuZoom200.Index = 1
        Me.mnuZoom200.Text = "200%"
        '
        'mnuZoom175
        '
        Me.mnuZoom175.Index = 2
        Me.mnuZoom175.Text = "175%"
        '
        'mnuZoom150
        '
        Me.mnuZoom150.Index = 3
        Me.mnuZoom150.Text = "150%"
        '
        'mnuZoom125
        '
        Me.mnuZoom125.Index = 4
        Me.mnuZoom125.Text = "125%"
        '
        'mnuZoom100
        '
        Me.mnuZoom100.Index = 5
        Me.mnuZoom100.Text = "100%"
        '
        'mnuZoom75
        '
        Me.mnuZoom75.Index = 6
        Me.mnuZoom75.Text = "75%"
        '
        'mnuZoom50
        '
        Me.mnuZoom50.Index = 7
        Me.mnuZoom50.Text = "50%"
        '
        'mnuZoom25
        '
        Me.mnuZoom25.Index = 8
        Me.mnuZoom25.Text = "25%"
        '
        'mnuZoomCustom
        '
        Me.mnuZoomCustom.Index = 9
        Me.mnuZoomCustom.Text = "Custom"
        '
        'mnuOptionsSepBar5
        '
        Me.mnuOptionsSepBar5.Index = 11
        Me.mnuOptionsSepBar5.MergeOrder = 11
        Me.mnuOptionsSepBar5.Text = "-"
        '
        'mnuOptionsFilter
        '
        Me.mnuOptionsFilter.Index = 12
        Me.mnuOptionsFilter.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFilterbyExample, Me.mnuFilterbyForm, Me.mnuFilterOff})
        Me.mnuOptionsFilter.MergeOrder = 12
        Me.mnuOptionsFilter.Text = "&Filtering"
        '
        'mnuFilterbyExample
        '
        Me.mnuFilterbyExample.Index = 0
        Me.mnuFilterbyExample.Text = "Filter by Example"
        '
        'mnuFilterbyForm
        '
        Me.mnuFilterbyForm.Index = 1
        Me.mnuFilterbyForm.Text = "Filter by Form"
        '
        'mnuFilterOff
        '
        Me.mnuFilterOff.Index = 2
        Me.mnuFilterOff.Text = "Turn Off Filtering"
        '
        'mnuOptionsSepBar6
        '
        Me.mnuOptionsSepBar6.Index = 13
        Me.mnuOptionsSepBar6.MergeOrder = 13
        Me.mnuOptionsSepBar6.Text = "-"
        '
        'mnuOptionsExtRightCol
        '
        Me.mnuOptionsExtRightCol.Index = 14
        Me.mnuOptionsExtRightCol.MergeOrder = 14
        Me.mnuOptionsExtRightCol.Text = "&Extend Last Column"
        '
        'mnuOptionsSepBar7
        '
        Me.mnuOptionsSepBar7.Index = 15
        Me.mnuOptionsSepBar7.MergeOrder = 15
        Me.mnuOptionsSepBar7.Text = "-"
        '
        'mnuOptionsReset
        '
        Me.mnuOptionsReset.Index = 16
        Me.mnuOptionsReset.MergeOrder = 16
        Me.mnuOptionsReset.Text = "&Reset Grid"
        '
        'mnuOptionsSepBar8
        '
        Me.mnuOptionsSepBar8.Index = 17
        Me.mnuOptionsSepBar8.MergeOrder = 17
        Me.mnuOptionsSepBar8.Text = "-"
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(8, 56)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(680, 16)
        Me.lblInfo.TabIndex = 2
        Me.lblInfo.Text = "Grid info goes here!"
        '
        'ToolBar1
        '
        Me.ToolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbOpen, Me.tbSave, Me.tbSaveLayout, Me.tbSep1, Me.tbPrintPreview, Me.tbPrint, Me.tbSep2, Me.tbCopy, Me.tbPaste, Me.tbSep3, Me.tbHideSel, Me.tbShowAllCols, Me.tbSep4, Me.tbTotal, Me.tbSep5, Me.tbSortAsc, Me.tbSortDesc, Me.tbGroup, Me.tbSep6, Me.tbTreeLevels, Me.tbSep7, Me.tbZoom, Me.tbSep8, Me.tbFilter, Me.tbSep9, Me.tbResetGrid})
        Me.ToolBar1.ButtonSize = New System.Drawing.Size(36, 36)
        Me.ToolBar1.DropDownArrows = True
        Me.ToolBar1.ImageList = Me.ImageList1
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.ShowToolTips = True
        Me.ToolBar1.Size = New System.Drawing.Size(760, 42)
        Me.ToolBar1.TabIndex = 3
        '
        'tbOpen
        '
        Me.tbOpen.ImageIndex = 0
        Me.tbOpen.Text = "Open"
        Me.tbOpen.ToolTipText = "Load CSV File"
        '
        'tbSave
        '
        Me.tbSave.ImageIndex = 17
        Me.tbSave.Text = "Save"
        Me.tbSave.ToolTipText = "Save Grid to CSV File"
        '
        'tbSaveLayout
        '
        Me.tbSaveLayout.ImageIndex = 16
        Me.tbSaveLayout.Text = "Layout"
        Me.tbSaveLayout.ToolTipText = "Save Grid to CSV with  Layout"
        '
        'tbSep1
        '
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbPrintPreview
        '
        Me.tbPrintPreview.ImageIndex = 2
        Me.tbPrintPreview.Text = "Prev"
        Me.tbPrintPreview.ToolTipText = "Print Preview"
        '
        'tbPrint
        '
        Me.tbPrint.ImageIndex = 3
        Me.tbPrint.Text = "Print"
        Me.tbPrint.ToolTipText = "Print Grid"
        '
        'tbSep2
        '
        Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCopy
        '
        Me.tbCopy.ImageIndex = 4
        Me.tbCopy.Text = "Copy"
        Me.tbCopy.ToolTipText = "Copy"
        '
        'tbPaste
        '
        Me.tbPaste.ImageIndex = 5
        Me.tbPaste.Text = "Paste"
        Me.tbPaste.ToolTipText = "Paste"
        '
        'tbSep3
        '
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbHideSel
        '
        Me.tbHideSel.ImageIndex = 6
        Me.tbHideSel.Text = "Hide"
        Me.tbHideSel.ToolTipText = "Hide Selected Column(s)"
        '
        'tbShowAllCols
        '
        Me.tbShowAllCols.ImageIndex = 7
        Me.tbShowAllCols.Text = "Show"
        Me.tbShowAllCols.ToolTipText = "Show All Hidden Columns"
        '
        'tbSep4
        '
        Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbTotal
        '
        Me.tbTotal.ImageIndex = 8
        Me.tbTotal.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbTotal.Text = "Total"
        Me.tbTotal.ToolTipText = "Total Column"
        '
        'tbSep5
        '
        Me.tbSep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbSortAsc
        '
        Me.tbSortAsc.ImageIndex = 14
        Me.tbSortAsc.Text = "Asc"
        Me.tbSortAsc.ToolTipText = "Sort Selected Column(s) Ascending"
        '
        'tbSortDesc
        '
        Me.tbSortDesc.ImageIndex = 9
        Me.tbSortDesc.Text = "Desc"
        Me.tbSortDesc.ToolTipText = "Sort Selected Col(s) Descending"
        '
        'tbGroup
        '
        Me.tbGroup.DropDownMenu = Me.ctxGroup
        Me.tbGroup.ImageIndex = 10
        Me.tbGroup.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbGroup.Text = "Group"
        Me.tbGroup.ToolTipText = "Group and Total Selected Column(s)"
        '
        'tbSep6
        '
        Me.tbSep6.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbTreeLevels
        '
        Me.tbTreeLevels.DropDownMenu = Me.ctxTreeLvl
        Me.tbTreeLevels.ImageIndex = 11
        Me.tbTreeLevels.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbTreeLevels.Text = "Tree"
        Me.tbTreeLevels.ToolTipText = "Adjust Tree Levels"
        '
        'tbSep7
        '
        Me.tbSep7.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbZoom
        '
        Me.tbZoom.DropDownMenu = Me.ctxZoomLvl
        Me.tbZoom.ImageIndex = 13
        Me.tbZoom.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbZoom.Text = "Zoom"
        Me.tbZoom.ToolTipText = "Adjust Zoom Levels"
        '
        'tbSep8
        '
        Me.tbSep8.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbFilter
        '
        Me.tbFilter.DropDownMenu = Me.ctxFilter
        Me.tbFilter.ImageIndex = 15
        Me.tbFilter.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbFilter.Text = "Filter"
        Me.tbFilter.ToolTipText = "Filtering Options"
        '
        'tbSep9
        '
        Me.tbSep9.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbResetGrid
        '
        Me.tbResetGrid.ImageIndex = 18
        Me.tbResetGrid.Text = "Reset"
        Me.tbResetGrid.ToolTipText = "Reset the Grid"
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'DraderexGridCtl2
        '
        Me.DraderexGridCtl2.draderexAutoZoom = False
        Me.DraderexGridCtl2.draderexExtendLastColumn = False
        Me.DraderexGridCtl2.draderexGridTextFile = ""
        Me.DraderexGridCtl2.draderexNumRowsToCheck = 100
        Me.DraderexGridCtl2.draderexZoomPercentage = CType(100, Short)
        Me.DraderexGridCtl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DraderexGridCtl2.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.DraderexGridCtl2.BackColor = System.Drawing.Color.White
        Me.DraderexGridCtl2.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.DraderexGridCtl2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DraderexGridCtl2.ForeColor = System.Drawing.Color.Black
        Me.DraderexGridCtl2.Location = New System.Drawing.Point(8, 72)
        Me.DraderexGridCtl2.Name = "DraderexGridCtl2"
        Me.DraderexGridCtl2.ShowSort = False
        Me.DraderexGridCtl2.Size = New System.Drawing.Size(744, 328)
        Me.DraderexGridCtl2.SortingAndGrouping = False
        Me.DraderexGridCtl2.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{BackColor:White;ForeColor:Black;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{Back" & _
    "Color:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:HighlightText;" & _
    "}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Emp" & _
    "tyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDa" & _
    "rk,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
    "al0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
    "total2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
    "total4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9))
        Me.DraderexGridCtl2.TabIndex = 4
        '
        'C1FlexGrid1
        '
        Me.C1FlexGrid1.BackColor = System.Drawing.SystemColors.Window
        Me.C1FlexGrid1.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.C1FlexGrid1.Location = New System.Drawing.Point(472, 416)
        Me.C1FlexGrid1.Name = "C1FlexGrid1"
        Me.C1FlexGrid1.Size = New System.Drawing.Size(72, 16)
        Me.C1FlexGrid1.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Microsoft Sans Serif, 8.25pt;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackC" & _
    "olor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Se" & _
    "arch{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;B" & _
    "order:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:Contr" & _
    "olDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:C" & _
    "ontrolDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColo" & _
    "r:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9))
        Me.C1FlexGrid1.TabIndex = 6
        '
        'frmPowerGrid
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(760, 425)
        Me.Controls.Add(Me.C1FlexGrid1)
        Me.Controls.Add(Me.DraderexGridCtl2)
        Me.Controls.Add(Me.ToolBar1)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblStatus)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmPowerGrid"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "DraderexPowerGrid"
        CType(Me.DraderexGridCtl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1FlexGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

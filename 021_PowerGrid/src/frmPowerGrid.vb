' Hosts the grid control DraderexGridCtl2 and keeps the form's main menu, context menus and
' toolbar in step with what the grid currently allows. On load, the form builds the context
' submenus in code, disables every command that needs data, and then hands the grid a file named
' on the command line if there is one. User commands from menu items, context items and toolbar
' buttons are forwarded to the grid's draderex methods. The grid raises events such as file
' loaded, columns selected or hidden, sort, group, tree level, zoom level, filtering and total
' column, and their handlers here enable, disable or check the matching items. Main-menu and
' context items mirror each other, so the check helpers clear both sets before checking one pair.
Option Explicit On 

Imports System.IO
Imports C1.Win.C1FlexGrid

Public Class frmPowerGrid

    ''' <summary>
    ''' Startup order matters here. InitializeGrid runs first, so the disabled starting state is in
    ''' place before any file is given to the grid. Any exception is shown through
    ''' GarreFen.GarreFenDlg.ShowError, and the Finally block restores the default cursor whether or
    ''' not loading fails.
    ''' </summary>
    Private Sub frmFlexGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblInfo.Text = "Drag columns by column headings to the left for sorting and grouping. Right-Click" & _
                       " on grid or column headings for options."

        ' Environment.GetCommandLineArgs puts the program path at index 0, so a length above 1
        ' means at least one user argument was passed. Only args(1) is used, and any further
        ' arguments are ignored.
        Dim args() As String = Environment.GetCommandLineArgs
        Dim csvFile As String = ""

        Try

            Me.Cursor = Cursors.WaitCursor

            InitializeGrid()

            If args.Length > 1 Then
                csvFile = args(1)
                ' An empty first argument is skipped silently. A path that does not exist shows a
                ' warning box instead of throwing, and the grid is left empty.
                If csvFile.Length > 0 Then
                    If File.Exists(csvFile) Then
                        ' Assigning the path to this property is how a command-line file reaches
                        ' the grid. No draderexLoadGridFile call is made here.
                        DraderexGridCtl2.draderexGridTextFile = csvFile
                    Else
                        MessageBox.Show("File '" & csvFile & "' does not exist!", "Bad File", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.frmFlexGrid_Load.", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Puts the form into its "no data loaded" state. The context submenus are created here, and
    ''' because MenuItems.Add appends, calling this method a second time would add duplicate zoom,
    ''' tree, filter and group entries.
    ''' </summary>
    Private Sub InitializeGrid()

        Me.Cursor = Cursors.WaitCursor
        'load zooms

        AddZoomSubMenu()
        ' The order in which items are added inside these builders sets their indexes.
        ' ZoomLevelCheck, TreeLevelCheck, the draderexGroup handler and the filtering handler all
        ' address context items by index.
        AddTreeSubMenu()
        AddFilterSubMenu()
        AddGroupSubMenu()

        'grid is empty so everything is off : fix menu items
        mnuFilePrintGrid.Enabled = False
        mnuFilePrintPreview.Enabled = False
        mnuFileSave.Enabled = False
        mnuFileSavewLayout.Enabled = False
        mnuEditCopy.Enabled = False
        mnuEditPaste.Enabled = False
        mnuOptionsFilter.Enabled = False
        mnuFilterOff.Enabled = False
        mnuOptionsGroupSel.Enabled = False
        mnuOptionsHideSelected.Enabled = False
        mnuOptionsShowAll.Enabled = False
        mnuOptionsSortSel.Enabled = False
        mnuOptionsTotalCol.Enabled = False
        mnuOptionsZoom.Enabled = False
        mnuOptionsShowTreeLevels.Enabled = False
        mnuOptionsReset.Enabled = False

        ' Toolbar buttons are addressed by zero-based index, and the trailing comments name each
        ' one. Indexes not listed here keep their designer state. ToolBar1_ButtonClick dispatches
        ' by button Text rather than index, so reordering buttons changes what these lines disable
        ' but not what a click does.
        With ToolBar1
            .Buttons(1).Enabled = False 'save
            .Buttons(2).Enabled = False 'savelayout
            .Buttons(4).Enabled = False 'print preview
            .Buttons(5).Enabled = False 'print grid
            .Buttons(7).Enabled = False 'copy
            .Buttons(8).Enabled = False 'paste
            .Buttons(10).Enabled = False 'hide columns
            .Buttons(11).Enabled = False 'show columns
            .Buttons(13).Enabled = False 'total column)
            .Buttons(15).Enabled = False 'sort asc
            .Buttons(16).Enabled = False 'sort desc
            .Buttons(17).Enabled = False 'group
            .Buttons(19).Enabled = False 'tree levels
            .Buttons(21).Enabled = False 'zoom
            .Buttons(23).Enabled = False 'filtering
            .Buttons(25).Enabled = False 'reset grid
        End With

        ' The status label stays hidden until the grid raises its first draderexRowOfRows event.
        lblStatus.Visible = False

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Both entries share SortTotalGroup, which tells them apart only by their Text. Ascending must
    ''' stay at index 0 and Descending at index 1, because the draderexGroup handler checks them by
    ''' those indexes.
    ''' </summary>
    Private Sub AddGroupSubMenu()
        Dim itemAsc As New MenuItem("Ascending")
        Dim itemDesc As New MenuItem("Descending")

        ctxGroup.MenuItems.Add(itemAsc)
        ctxGroup.MenuItems.Add(itemDesc)

        AddHandler itemAsc.Click, AddressOf SortTotalGroup
        AddHandler itemDesc.Click, AddressOf SortTotalGroup

    End Sub

    ''' <summary>
    ''' The add order differs from the declaration order. Auto Zoom is index 0, 200% through 25% are
    ''' indexes 1 to 8, and Custom is index 9. ZoomLevelCheck depends on exactly this layout, while
    ''' Zoom dispatches on each item's Text.
    ''' </summary>
    Private Sub AddZoomSubMenu()
        Dim item200 As New MenuItem("200%")
        Dim item175 As New MenuItem("175%")
        Dim item150 As New MenuItem("150%")
        Dim item125 As New MenuItem("125%")
        Dim item100 As New MenuItem("100%")
        Dim item75 As New MenuItem("75%")
        Dim item50 As New MenuItem("50%")
        Dim item25 As New MenuItem("25%")
        Dim itemAutoZoom As New MenuItem("Auto Zoom")
        Dim itemCustom As New MenuItem("Custom")

        ctxZoomLvl.MenuItems.Add(itemAutoZoom)
        ctxZoomLvl.MenuItems.Add(item200)
        ctxZoomLvl.MenuItems.Add(item175)
        ctxZoomLvl.MenuItems.Add(item150)
        ctxZoomLvl.MenuItems.Add(item125)
        ctxZoomLvl.MenuItems.Add(item100)
        ctxZoomLvl.MenuItems.Add(item75)
        ctxZoomLvl.MenuItems.Add(item50)
        ctxZoomLvl.MenuItems.Add(item25)
        ctxZoomLvl.MenuItems.Add(itemCustom)

        AddHandler item200.Click, AddressOf Zoom
        AddHandler item175.Click, AddressOf Zoom
        AddHandler item150.Click, AddressOf Zoom
        AddHandler item125.Click, AddressOf Zoom
        AddHandler item100.Click, AddressOf Zoom
        AddHandler item75.Click, AddressOf Zoom
        AddHandler item50.Click, AddressOf Zoom
        AddHandler item25.Click, AddressOf Zoom
        AddHandler itemAutoZoom.Click, AddressOf Zoom
        AddHandler itemCustom.Click, AddressOf Zoom


    End Sub

    ''' <summary>
    ''' Each item's Text is a digit from "1" to "7". ExpandTree parses that text with CInt, and
    ''' TreeLevelCheck checks the item at index level minus one, so text and position must agree.
    ''' </summary>
    Private Sub AddTreeSubMenu()

        Dim item As New MenuItem("1")
        Dim item2 As New MenuItem("2")
        Dim item3 As New MenuItem("3")
        Dim item4 As New MenuItem("4")
        Dim item5 As New MenuItem("5")
        Dim item6 As New MenuItem("6")
        Dim item7 As New MenuItem("7")

        ctxTreeLvl.MenuItems.Add(item)
        ctxTreeLvl.MenuItems.Add(item2)
        ctxTreeLvl.MenuItems.Add(item3)
        ctxTreeLvl.MenuItems.Add(item4)
        ctxTreeLvl.MenuItems.Add(item5)
        ctxTreeLvl.MenuItems.Add(item6)
        ctxTreeLvl.MenuItems.Add(item7)

        AddHandler item.Click, AddressOf ExpandTree
        AddHandler item2.Click, AddressOf ExpandTree
        AddHandler item3.Click, AddressOf ExpandTree
        AddHandler item4.Click, AddressOf ExpandTree
        AddHandler item5.Click, AddressOf ExpandTree
        AddHandler item6.Click, AddressOf ExpandTree
        AddHandler item7.Click, AddressOf ExpandTree

    End Sub

    ''' <summary>
    ''' Any text other than "Ascending" is treated as descending. After the grid call, every context
    ''' group item is unchecked and only the clicked one is checked, so the pair always shows a
    ''' single choice.
    ''' </summary>
    Private Sub SortTotalGroup(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As MenuItem = CType(sender, MenuItem)

        Try
            If item.Text = "Ascending" Then
                DraderexGridCtl2.draderexSortTotalGroups(True)
            Else
                DraderexGridCtl2.draderexSortTotalGroups(False)
            End If

            For Each mnuItem As MenuItem In ctxGroup.MenuItems
                mnuItem.Checked = False
            Next

            item.Checked = True

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.SortTotalGroup.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each of the three entries routes to Filtering by Text. Their positions matter too, because
    ''' the Off entry is addressed as index 2 both here and in the draderexFiltering handler.
    ''' </summary>
    Private Sub AddFilterSubMenu()
        Dim item1 As New MenuItem("Filter By Example")
        Dim item2 As New MenuItem("Filter By Form")
        Dim item3 As New MenuItem("Turn Filtering Off")

        ctxFilter.MenuItems.Add(item1)
        ctxFilter.MenuItems.Add(item2)
        ctxFilter.MenuItems.Add(item3)
        ' Index 2 is "Turn Filtering Off", which stays disabled until the grid raises
        ' draderexFiltering with filtered set to True.
        ctxFilter.MenuItems(2).Enabled = False

        AddHandler item1.Click, AddressOf Filtering
        AddHandler item2.Click, AddressOf Filtering
        AddHandler item3.Click, AddressOf Filtering

    End Sub

    ''' <summary>
    ''' Dispatches on the clicked item's Text. Text matching none of the three cases does nothing,
    ''' and a failure inside the grid call is reported through ShowError rather than propagated.
    ''' </summary>
    Private Sub Filtering(ByVal sender As Object, ByVal e As EventArgs)

        Dim item As MenuItem = CType(sender, MenuItem)

        Try
            Select Case item.Text

                Case "Filter By Example"
                    DraderexGridCtl2.draderexFilterExample()

                Case "Filter By Form"
                    DraderexGridCtl2.draderexFilterByForm()

                Case "Turn Filtering Off"
                    DraderexGridCtl2.draderexFilteringOff()

            End Select
        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmpowerGrid.Filtering", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Handles the grid's row-position event, which first makes the status label visible. Only the
    ''' row values are shown: iRow 5 and iRows 120 give "Row 5 of 120", and the column arguments are
    ''' not used.
    ''' </summary>
    Private Sub FlexGridCtl1_RowOfRows(ByVal iRow As Integer, ByVal iRows As Integer, ByVal iCol As Integer, ByVal iCols As Integer) Handles DraderexGridCtl2.draderexRowOfRows

        Try

            lblStatus.Visible = True
            lblStatus.Text = "Row " & iRow & " of " & iRows

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmpowerGrid.FlexGridCtl1_RowOfRows", ex)
        End Try

    End Sub

    Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    Private Sub mnuFileLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileLoad.Click
        ' Called with no argument, as from the toolbar's Open button. OpenFile, by contrast,
        ' passes an explicit file name.
        DraderexGridCtl2.draderexLoadGridFile()
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked button's Text. Each match calls one grid method and returns at
    ''' once, so at most one action runs per click. Text that matches no case falls through to the
    ''' "Button not coded" message box at the end.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        Dim toolButton As String = e.Button.Text

        If toolButton = "Open" Then
            DraderexGridCtl2.draderexLoadGridFile()
            Exit Sub
        End If
        If toolButton = "Save" Then
            DraderexGridCtl2.draderexSaveToFile()
            Exit Sub
        End If

        If toolButton = "Layout" Then
            DraderexGridCtl2.draderexSaveLayoutToFile()
            Exit Sub
        End If

        If toolButton = "Prev" Then
            DraderexGridCtl2.draderexPrintPreview()
            Exit Sub
        End If
        If toolButton = "Print" Then
            DraderexGridCtl2.draderexPrintTheGrid()
            Exit Sub
        End If
        If toolButton = "Copy" Then
            DraderexGridCtl2.draderexCopyGrid()
            Exit Sub
        End If
        If toolButton = "Paste" Then
            DraderexGridCtl2.draderexPaste()
            Exit Sub
        End If
        If toolButton = "Hide" Then
            DraderexGridCtl2.draderexHideCol()
            Exit Sub
        End If
        If toolButton = "Show" Then
            DraderexGridCtl2.draderexShowAllHiddenCols()
            Exit Sub
        End If
        If toolButton = "Total" Then
            DraderexGridCtl2.draderexTotalColumn()
            Exit Sub
        End If
        If toolButton = "Asc" Then
            DraderexGridCtl2.draderexSortGrid(True)
            Exit Sub
        End If
        If toolButton = "Desc" Then
            DraderexGridCtl2.draderexSortGrid(False)
            Exit Sub
        End If
        ' Group, Tree, Zoom and Filter return here without calling the grid. Their commands come
        ' from menu and context items, and this return only keeps them from reaching the "not
        ' coded" message.
        If toolButton = "Group" Then
            Exit Sub
        End If
        If toolButton = "Tree" Then
            Exit Sub
        End If
        If toolButton = "Zoom" Then
            Exit Sub
        End If
        If toolButton = "Filter" Then
            Exit Sub
        End If
        If toolButton = "Reset" Then
            DraderexGridCtl2.draderexResetGrid()
            Exit Sub
        End If

        ' Reached only when a button's Text matches none of the cases above, for example after a
        ' button is renamed in the designer.
        MessageBox.Show("Button not coded.", "Error frmFlexGrid_Toolbar1_buttonclick", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

    Private Sub mnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click
        DraderexGridCtl2.draderexSaveToFile()
    End Sub

    Private Sub mnuFileSavewLayout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSavewLayout.Click
        DraderexGridCtl2.draderexSaveLayoutToFile()
    End Sub

    Private Sub mnuFilePrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilePrintPreview.Click
        DraderexGridCtl2.draderexPrintPreview()
    End Sub

    Private Sub mnuFilePrintGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilePrintGrid.Click
        DraderexGridCtl2.draderexPrintTheGrid()
    End Sub

    Private Sub mnuEditCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditCopy.Click
        DraderexGridCtl2.draderexCopyGrid()
    End Sub

    Private Sub mnuEditPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditPaste.Click
        DraderexGridCtl2.draderexPaste()
    End Sub

    Private Sub mnuOptionsHideSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsHideSelected.Click
        DraderexGridCtl2.draderexHideCol()
    End Sub

    Private Sub mnuOptionsShowAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsShowAll.Click
        DraderexGridCtl2.draderexShowAllHiddenCols()
    End Sub

    Private Sub mnuOptionsTotalCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsTotalCol.Click
        DraderexGridCtl2.draderexTotalColumn()
    End Sub

    Private Sub mnuOptionsFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsFilter.Click
        DraderexGridCtl2.draderexFilterByForm()
    End Sub

    ''' <summary>
    ''' Shared handler for both main-menu sort items, told apart by Text. Any other text does
    ''' nothing.
    ''' </summary>
    Private Sub SortGrid(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSortAsc.Click, mnuSortDesc.Click

        Dim sortMenuItem As System.Windows.Forms.MenuItem
        Try
            sortMenuItem = CType(sender, System.Windows.Forms.MenuItem)

            Select Case sortMenuItem.Text
                Case "Ascending"
                    DraderexGridCtl2.draderexSortGrid(True)
                    Exit Sub
                Case "Descending"
                    DraderexGridCtl2.draderexSortGrid(False)
                    Exit Sub
            End Select
        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.SortGrid.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the seven main-menu tree items directly and the seven context items through
    ''' AddHandler in AddTreeSubMenu. CInt on a non-numeric Text throws, and that error goes to
    ''' ShowError. A number outside 1 to 7 makes no grid call, yet TreeLevelCheck still clears every
    ''' check mark. For example, text "3" calls draderexExpandTree(3) and then checks mnuTreeLvl3
    ''' and context index 2.
    ''' </summary>
    Private Sub ExpandTree(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTreeLvl1.Click, _
        mnuTreeLvl2.Click, mnuTreeLvl3.Click, mnuTreeLvl4.Click, mnuTreeLvl5.Click, mnuTreeLvl6.Click, mnuTreeLvl7.Click
        Try
            Dim item As MenuItem = CType(sender, MenuItem)

            Select Case CInt(item.Text)
                Case 1
                    DraderexGridCtl2.draderexExpandTree(1)
                Case 2
                    DraderexGridCtl2.draderexExpandTree(2)
                Case 3
                    DraderexGridCtl2.draderexExpandTree(3)
                Case 4
                    DraderexGridCtl2.draderexExpandTree(4)
                Case 5
                    DraderexGridCtl2.draderexExpandTree(5)
                Case 6
                    DraderexGridCtl2.draderexExpandTree(6)
                Case 7
                    DraderexGridCtl2.draderexExpandTree(7)
            End Select

            TreeLevelCheck(CShort(CInt(item.Text)))

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.ExpandTree.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears every check in both tree menus and then checks the pair for the given level. A level
    ''' outside 1 to 7 leaves nothing checked. Besides ExpandTree, the grid's draderexTreeLevel and
    ''' draderexGroup events call this, so the marks follow the grid's own level changes too.
    ''' </summary>
    Private Sub TreeLevelCheck(ByVal lvl As Short)
        Dim item As MenuItem
        Try
            For Each item In mnuOptionsShowTreeLevels.MenuItems
                item.Checked = False
            Next

            For Each item In ctxTreeLvl.MenuItems
                item.Checked = False
            Next


            Select Case lvl
                Case 1
                    mnuTreeLvl1.Checked = True
                    ctxTreeLvl.MenuItems(0).Checked = True
                Case 2
                    mnuTreeLvl2.Checked = True
                    ctxTreeLvl.MenuItems(1).Checked = True
                Case 3
                    mnuTreeLvl3.Checked = True
                    ctxTreeLvl.MenuItems(2).Checked = True
                Case 4
                    mnuTreeLvl4.Checked = True
                    ctxTreeLvl.MenuItems(3).Checked = True
                Case 5
                    mnuTreeLvl5.Checked = True
                    ctxTreeLvl.MenuItems(4).Checked = True
                Case 6
                    mnuTreeLvl6.Checked = True
                    ctxTreeLvl.MenuItems(5).Checked = True
                Case 7
                    mnuTreeLvl7.Checked = True
                    ctxTreeLvl.MenuItems(6).Checked = True
            End Select

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.ExpandTree.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Level codes: 1 means Custom (context index 9), a listed percentage picks its own entry, and
    ''' 0 or any other unlisted value falls to Case Else and checks Auto Zoom at index 0. For
    ''' example, 75 checks mnuZoom75 and context index 6. The Count guard avoids indexing the
    ''' context menu before AddZoomSubMenu has filled it, in which case only the main-menu checks
    ''' are cleared.
    ''' </summary>
    Private Sub ZoomLevelCheck(ByVal lvl As Short)
        Dim item As MenuItem
        Try
            For Each item In mnuOptionsZoom.MenuItems
                item.Checked = False
            Next

            For Each item In ctxZoomLvl.MenuItems
                item.Checked = False
            Next

            If ctxZoomLvl.MenuItems.Count > 0 Then
                Select Case lvl
                    Case 1
                        mnuZoomCustom.Checked = True
                        ctxZoomLvl.MenuItems(9).Checked = True
                    Case 200
                        mnuZoom200.Checked = True
                        ctxZoomLvl.MenuItems(1).Checked = True
                    Case 175
                        mnuZoom175.Checked = True
                        ctxZoomLvl.MenuItems(2).Checked = True
                    Case 150
                        mnuZoom150.Checked = True
                        ctxZoomLvl.MenuItems(3).Checked = True
                    Case 125
                        mnuZoom125.Checked = True
                        ctxZoomLvl.MenuItems(4).Checked = True
                    Case 100
                        mnuZoom100.Checked = True
                        ctxZoomLvl.MenuItems(5).Checked = True
                    Case 75
                        mnuZoom75.Checked = True
                        ctxZoomLvl.MenuItems(6).Checked = True
                    Case 50
                        mnuZoom50.Checked = True
                        ctxZoomLvl.MenuItems(7).Checked = True
                    Case 25
                        mnuZoom25.Checked = True
                        ctxZoomLvl.MenuItems(8).Checked = True
                    Case Else
                        mnuZoomAuto.Checked = True
                        ctxZoomLvl.MenuItems(0).Checked = True

                End Select
            End If

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.ZoomLevelCheck.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Serves both the main-menu zoom items and the context items added in AddZoomSubMenu. The
    ''' item's Text is passed unchanged to the grid, then the matching numeric code goes to
    ''' ZoomLevelCheck: Auto Zoom uses 0 and Custom uses 1, so neither collides with a percentage.
    ''' </summary>
    Private Sub Zoom(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom200.Click, _
                mnuZoom175.Click, mnuZoom150.Click, mnuZoom125.Click, mnuZoom100.Click, mnuZoom75.Click, _
                mnuZoom50.Click, mnuZoom25.Click, mnuZoomCustom.Click, mnuZoomAuto.Click

        Try
            Dim zoomItem As MenuItem = CType(sender, MenuItem)

            Select Case zoomItem.Text
                Case "200%"
                    DraderexGridCtl2.draderexZoom("200%")
                    ZoomLevelCheck(200)
                    Exit Sub
                Case "175%"
                    DraderexGridCtl2.draderexZoom("175%")
                    ZoomLevelCheck(175)
                    Exit Sub
                Case "150%"
                    DraderexGridCtl2.draderexZoom("150%")
                    ZoomLevelCheck(150)
                    Exit Sub
                Case "125%"
                    DraderexGridCtl2.draderexZoom("125%")
                    ZoomLevelCheck(125)
                    Exit Sub
                Case "100%"
                    DraderexGridCtl2.draderexZoom("100%")
                    ZoomLevelCheck(100)
                    Exit Sub
                Case "75%"
                    DraderexGridCtl2.draderexZoom("75%")
                    ZoomLevelCheck(75)
                    Exit Sub
                Case "50%"
                    DraderexGridCtl2.draderexZoom("50%")
                    ZoomLevelCheck(50)
                    Exit Sub
                Case "25%"
                    DraderexGridCtl2.draderexZoom("25%")
                    ZoomLevelCheck(25)
                    Exit Sub
                Case "Auto Zoom"
                    DraderexGridCtl2.draderexZoom("Auto Zoom")
                    ZoomLevelCheck(0)
                    Exit Sub
                Case "Custom"
                    DraderexGridCtl2.draderexZoom("Custom")
                    ZoomLevelCheck(1)
                    Exit Sub

            End Select

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.Zoom.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' While the grid is in auto-zoom this option is forced off; otherwise each click flips it.
    ''' Either way, the resulting check state is copied to ExtendLastCol, so the grid and the menu
    ''' never disagree after a click.
    ''' </summary>
    Private Sub mnuOptionsExtRightCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsExtRightCol.Click
        If DraderexGridCtl2.draderexAutoZoom = True Then
            mnuOptionsExtRightCol.Checked = False
        Else
            mnuOptionsExtRightCol.Checked = Not mnuOptionsExtRightCol.Checked
        End If
        DraderexGridCtl2.ExtendLastCol = mnuOptionsExtRightCol.Checked
    End Sub

    ''' <summary>
    ''' Enables the commands that only need loaded data. Paste, in both the menu and the toolbar,
    ''' follows the grid's AllowEditing instead. Hide, show-all, group and tree levels are not
    ''' turned on here; the column-selection, column-hidden, sort and group events manage them.
    ''' </summary>
    Private Sub FlexGridCtl1_draderexFileLoaded() Handles DraderexGridCtl2.draderexFileLoaded
        Try
            mnuFilePrintGrid.Enabled = True
            mnuFilePrintPreview.Enabled = True
            mnuFileSave.Enabled = True
            ' Save with layout stays off after a load, and only draderexGroup turns the toolbar
            ' button on.
            mnuFileSavewLayout.Enabled = False
            mnuEditCopy.Enabled = True
            mnuEditPaste.Enabled = DraderexGridCtl2.AllowEditing
            mnuOptionsFilter.Enabled = True
            mnuOptionsSortSel.Enabled = True
            mnuOptionsTotalCol.Enabled = True
            mnuOptionsZoom.Enabled = True
            mnuOptionsReset.Enabled = True

            With ToolBar1
                .Buttons(1).Enabled = True 'save
                .Buttons(2).Enabled = False 'savelayout
                .Buttons(4).Enabled = True 'print preview
                .Buttons(5).Enabled = True 'print grid
                .Buttons(7).Enabled = True 'copy
                .Buttons(8).Enabled = DraderexGridCtl2.AllowEditing 'paste
                .Buttons(13).Enabled = True 'total column)
                .Buttons(15).Enabled = True 'sort asc
                .Buttons(16).Enabled = True 'sort desc
                .Buttons(21).Enabled = True 'zoom
                .Buttons(23).Enabled = True 'filtering
                .Buttons(25).Enabled = True 'reset grid
            End With

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.FlexGridCtl1_draderexFileLoaded.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Hide and sort follow the Selected flag. Group is updated only when the selection's c1 equals
    ''' 2; for any other first column the group items keep whatever state they had. Button 18 also
    ''' follows Selected, and the range argument is not used.
    ''' </summary>
    Private Sub FlexGridCtl1_draderexColsSelected(ByVal Selected As Boolean, ByVal range As C1.Win.C1FlexGrid.CellRange) Handles DraderexGridCtl2.draderexColsSelected
        Try
            mnuOptionsHideSelected.Enabled = Selected
            mnuOptionsSortSel.Enabled = Selected

            With ToolBar1
                .Buttons(10).Enabled = Selected 'hide col(s)
                .Buttons(15).Enabled = Selected 'sort asc
                .Buttons(16).Enabled = Selected 'sort desc

                If DraderexGridCtl2.Selection.c1 = 2 Then
                    .Buttons(17).Enabled = Selected 'group
                    mnuOptionsGroupSel.Enabled = Selected
                End If
                .Buttons(18).Enabled = Selected
            End With

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.FlexGridCtl1_draderexColSelected.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hide and show-all are kept opposite: while columns are hidden, only show-all is available,
    ''' and when none are hidden, only hide is.
    ''' </summary>
    Private Sub FlexGridCtl1_draderexColsHidden(ByVal hidden As Boolean) Handles DraderexGridCtl2.draderexColsHidden
        Try
            mnuOptionsHideSelected.Enabled = Not hidden
            mnuOptionsShowAll.Enabled = hidden

            With ToolBar1
                .Buttons(10).Enabled = Not hidden 'hide col(s)
                .Buttons(11).Enabled = hidden 'show all cols
            End With

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.FlexGridCtl1_draderexColsHidden.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The grid decides both the enabled and checked state. The toolbar button shows the checked
    ''' state as Pushed, so it reads as a toggle.
    ''' </summary>
    Private Sub FlexGridCtl1_draderexTotalCol(ByVal enabled As Boolean, ByVal checked As Boolean) Handles DraderexGridCtl2.draderexTotalCol
        mnuOptionsTotalCol.Enabled = enabled
        mnuOptionsTotalCol.Checked = checked

        ToolBar1.Buttons(13).Pushed = checked
        ToolBar1.Buttons(13).Enabled = enabled
    End Sub

    Private Sub FlexGridCtl1_draderexTreeLevel(ByVal level As Short) Handles DraderexGridCtl2.draderexTreeLevel
        TreeLevelCheck(level)
    End Sub

    ''' <summary>
    ''' Grouping turns on tree-level selection, the save-with-layout toolbar button and the group
    ''' command. Both tree menus are checked at the grid's current level, and the
    ''' Ascending/Descending marks in the main menu and in context indexes 0 and 1 are set to match
    ''' sortAscending.
    ''' </summary>
    Private Sub FlexGridCtl1_draderexGroup(ByVal currentTreeLevel As Short, ByVal sortAscending As Boolean) Handles DraderexGridCtl2.draderexGroup
        Try

            mnuOptionsShowTreeLevels.Enabled = True

            ToolBar1.Buttons(19).Enabled = True
            TreeLevelCheck(currentTreeLevel)

            ToolBar1.Buttons(2).Enabled = True

            mnuOptionsGroupSel.Enabled = True
            If sortAscending Then
                mnuOptionsGroupAsc.Checked = True
                mnuOptionsGroupDsc.Checked = False
                ctxGroup.MenuItems(0).Checked = True
                ctxGroup.MenuItems(1).Checked = False
            Else
                mnuOptionsGroupAsc.Checked = False
                mnuOptionsGroupDsc.Checked = True
                ctxGroup.MenuItems(0).Checked = False
                ctxGroup.MenuItems(1).Checked = True
            End If

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.FlexGridCtl1_draderexGroup.", ex)
        End Try
    End Sub

    Private Sub FlexGridCtl1_draderexZoomLevel(ByVal level As Short) Handles DraderexGridCtl2.draderexZoomLevel
        ZoomLevelCheck(level)
    End Sub

    ''' <summary>
    ''' Reports the row and column the grid gives for the error, along with the full exception text,
    ''' in a message box. The error is not rethrown.
    ''' </summary>
    Private Sub FlexGridCtl1_GridError(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles DraderexGridCtl2.GridError
        Try
            Dim nRow, nCol As Integer
            nRow = e.Row
            nCol = e.Col
            MessageBox.Show("Row " & nRow.ToString & ", Col " & nCol.ToString & vbCrLf & e.Exception.ToString, _
                "Error FlexGridCtl1_GridError", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.FlexGridCtl1_GridError.", ex)
        End Try
    End Sub

    Private Sub mnuFilterbyExample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilterbyExample.Click
        DraderexGridCtl2.draderexFilterExample()
    End Sub

    Private Sub mnuFilterbyForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilterbyForm.Click
        DraderexGridCtl2.draderexFilterByForm()
    End Sub

    Private Sub mnuFilterOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilterOff.Click
        DraderexGridCtl2.draderexFilteringOff()
    End Sub

    ''' <summary>
    ''' Any sort event makes grouping available and turns save-with-layout off again; the
    ''' draderexGroup handler is what turns it back on. The sorted argument is not read.
    ''' </summary>
    Private Sub DraderexGridCtl2_draderexSort(ByVal sorted As Boolean) Handles DraderexGridCtl2.draderexSort
        Try
            ToolBar1.Buttons(17).Enabled = True 'group enabled
            mnuOptionsGroupSel.Enabled = True
            ToolBar1.Buttons(2).Enabled = False 'save w/ layout
        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.DraderexGridCtl2_draderexSort.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the "Turn Filtering Off" entry in both the main menu and the context
    ''' menu, depending on whether the grid reports an active filter.
    ''' </summary>
    Private Sub DraderexGridCtl2_draderexFiltering(ByVal filtered As Boolean) Handles DraderexGridCtl2.draderexFiltering
        Try
            mnuFilterOff.Enabled = filtered
            ctxFilter.MenuItems(2).Enabled = filtered
        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.DraderexGridCtl2_draderexFiltering.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Empty handler: closing is never cancelled and nothing is saved here.
    ''' </summary>
    Private Sub frmPowerGrid_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' After the grid is reset, the group command in the menu and on the toolbar is disabled until
    ''' a later draderexSort event enables it again.
    ''' </summary>
    Private Sub mnuOptionsReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsReset.Click
        Try
            DraderexGridCtl2.draderexResetGrid()
            mnuOptionsGroupSel.Enabled = False
            ToolBar1.Buttons(17).Enabled = False


        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.mnuOptionsReset_Click.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts group totals ascending through the grid, then checks Ascending and unchecks Descending
    ''' in the main menu. In the context menu, each item is matched by its Text so that only
    ''' Ascending ends up checked.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsGroupAsc.Click
        Try
            DraderexGridCtl2.draderexSortTotalGroups(True)
            mnuOptionsGroupAsc.Checked = True
            mnuOptionsGroupDsc.Checked = False
            For Each mnuGroupSortAsc As MenuItem In ctxGroup.MenuItems
                If mnuGroupSortAsc.Text = "Ascending" Then mnuGroupSortAsc.Checked = True Else mnuGroupSortAsc.Checked = False
            Next

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in " & _
                "PowerGrid.frmPowerGrid.MenuItem1_Click.", ex)
        End Try
    End Sub

    Private Sub mnuOptionsGroupDsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsGroupDsc.Click
        DraderexGridCtl2.draderexSortTotalGroups(False)
    End Sub

    ''' <summary>
    ''' Loads the named file through the grid's overload that takes a path, then shows the form.
    ''' </summary>
    Public Overrides Sub OpenFile(ByVal strFileName As String)
        DraderexGridCtl2.draderexLoadGridFile(strFileName)
        Me.Show()
    End Sub

    Public Overrides Sub PrintFile()

    End Sub

    Public Overrides Sub SaveFile()

    End Sub

    ''' <summary>
    ''' Exposes ToolBar1 through the base class's RebarBandChild property.
    ''' </summary>
    Public Overrides ReadOnly Property RebarBandChild() As System.Windows.Forms.Control
        Get
            Return ToolBar1
        End Get
    End Property
End Class

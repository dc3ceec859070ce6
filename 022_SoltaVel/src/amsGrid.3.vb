' Handles the grid's right-click menu commands, the font-size menu, design-time geometry tracking,
' resizing, initial focus placement, and column resize and drag events. Menu commands that need
' every row present (copying the whole grid, printing, exporting, selecting all) are not run
' directly: they go through StartLoadOfAllMissingGridRows with a DeferedGridActionType naming what
' to do once loading ends. Layout changes are saved through SaveGridLayout("", True) and usually
' set mGridLayoutChanged. Check, uncheck and invert edits set mCheckingUnCheckingViaRightClickMenu
' while they write cells, then raise ProcessControl with SnglClick so the owning buffer processes
' the change. Each handler catches its own exceptions and reports them through
' GarreFenDlg.ShowError.
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils

Partial Public Class draderexGrid
    Inherits C1FlexGrid
    Implements iDraderexBufferControl


    ''' <summary>
    ''' Dispatches on the clicked item's Tag, which holds a ctxMI value. A tag that matches no Case
    ''' does nothing, and the Chart case has an empty body.
    ''' </summary>
    Private Sub ctxGridMenu_OnClick(sender As Object, e As EventArgs)

        Try
            Dim mnuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim SelectedRows As String
            Select Case mnuItem.Tag
                Case draderexGrid.ctxMI.AdjustColWidthsToFixData
                    ' The layout is saved here only when auto-adjust is off; in auto-adjust mode
                    ' widths are recomputed on resize instead.
                    AutoSizeGridColumns(True)
                    If Not mAutoAdjustGrid Then
                        SaveGridLayout("", True)
                        mGridLayoutChanged = True
                    End If
                Case draderexGrid.ctxMI.AllowLongTextToBeTruncated
                    ' The toggle is always saved, but column widths are recomputed only in
                    ' auto-adjust mode.
                    mAllowLongTextToBeTruncated = Not mAllowLongTextToBeTruncated
                    If mAutoAdjustGrid Then AutoSizeGridColumns(True)
                    SaveGridLayout("", True)
                Case draderexGrid.ctxMI.AutoAdjustGrid
                    mAutoAdjustGrid = Not mAutoAdjustGrid
                    If mAutoAdjustGrid Then AutoSizeGridColumns(True)
                    SaveGridLayout("", True)
                Case draderexGrid.ctxMI.CopyGridToClipboard
                    ' Copying the whole grid waits until all missing rows are loaded; the action
                    ' type says what to run when loading finishes.
                    StartLoadOfAllMissingGridRows(DeferedGridActionType.CopyGridToClipboard, False)
                Case draderexGrid.ctxMI.CopyCellToClipboard
                    'this is the cell that was right clicked on
                    Dim strCellText As String
                    ' When the cursor is over a hyperlink, its link is copied instead of the cell
                    ' text. Otherwise the value comes from the cell recorded at mouse-down. If
                    ' neither yields text, strCellText stays Nothing and the clipboard is not
                    ' touched.
                    If mHasHyperlink AndAlso (HyperlinkCursorIsOver IsNot Nothing) Then
                        strCellText = HyperlinkCursorIsOver.Link
                    Else
                        Dim cellValue As Object = Me(mMouseDownHitTest.Row, mMouseDownHitTest.Column)
                        If cellValue IsNot Nothing Then strCellText = cellValue.ToString
                    End If
                    If Not strCellText Is Nothing Then
                        System.Windows.Forms.Clipboard.SetDataObject(strCellText)
                    End If
                Case draderexGrid.ctxMI.CopyRowsToClipboard
                    'these are the rows that have been selected
                    If Selection.IsValid Then
                        ' The copied range depends on SelectionMode. Cell and CellRange copy the
                        ' selection rectangle. Row copies the current row from the first non-fixed
                        ' column to the last column. ListBox passes the indexes of the first and
                        ' last entries of Rows.Selected as the row bounds. Any other mode leaves
                        ' SelectedRows as Nothing, so nothing is copied.
                        Select Case SelectionMode
                            Case SelectionModeEnum.Cell, SelectionModeEnum.CellRange
                                SelectedRows = ClipGrid(Selection.r1, Selection.c1, Selection.BottomRow, Selection.RightCol, True)
                            Case SelectionModeEnum.Row
                                SelectedRows = ClipGrid(Row, Cols.Fixed, Row, Cols.Count - 1, False)
                            Case SelectionModeEnum.ListBox
                                SelectedRows = ClipGrid(Rows.Selected(0).Index, Cols.Fixed, Rows.Selected(Rows.Selected.Count - 1).Index, Cols.Count - 1, True)
                        End Select
                        If Not SelectedRows Is Nothing Then
                            System.Windows.Forms.Clipboard.SetDataObject(SelectedRows)
                        End If
                    End If

                Case draderexGrid.ctxMI.DeleteRows 'this is the row selected
                    ' Acts only when the right-click landed below the fixed rows. The current Row
                    ' is then compared with TotalRows + mServerRowToLocalRowAdj. For example, with
                    ' TotalRows 10 and an adjustment of 1, row 11 takes the ProcessControl path
                    ' and row 12 goes to DeleteAddRow.
                    If mMouseDownHitTest.Row >= Rows.Fixed Then
                        If Row <= (TotalRows + mServerRowToLocalRowAdj) Then
                            DraderexEditMode = draderexGrid.draderexGridEditMode.D
                            'You have to call this so the entire amsEdit is written to the server or wsClientData so it thinks the delete happened
                            RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.SnglClick)
                        Else
                            DeleteAddRow()
                        End If
                    End If
                Case draderexGrid.ctxMI.FontLarger
                    If mAutoAdjustGrid Then
                        ' In auto-adjust mode, size is driven by the shared
                        ' Common.StdGridFontIndex, which FontLarger decrements and FontSmaller
                        ' increments. The user setting stores the screen-height percentage derived
                        ' from the new index. Outside auto-adjust mode, ChangeGridFontSize is
                        ' called instead.
                        Common.StdGridFontIndex -= 1
                        UserSettingsSavedInDatabaseOnServer.UserSettings.SizeOfStandardAutoSizeGridFont = Common.GetPercentScreenHeightBasedOnGridFontIndex(Common.StdGridFontIndex)

                    Else
                        ChangeGridFontSize(True)
                    End If
                Case draderexGrid.ctxMI.FontSmaller
                    If mAutoAdjustGrid Then
                        Common.StdGridFontIndex += 1
                        UserSettingsSavedInDatabaseOnServer.UserSettings.SizeOfStandardAutoSizeGridFont = Common.GetPercentScreenHeightBasedOnGridFontIndex(Common.StdGridFontIndex)

                    Else
                        ChangeGridFontSize(False)
                    End If
                Case draderexGrid.ctxMI.Print
                    StartLoadOfAllMissingGridRows(DeferedGridActionType.PrintGrid, False)
                Case draderexGrid.ctxMI.Chart
                Case draderexGrid.ctxMI.Export
                    Dim Frm As New ExportGrid
                    ' The .xls choice is disabled above 65,536 rows or 256 columns, the sheet
                    ' limits of the legacy Excel binary format. Rows.Count and Cols.Count here
                    ' include the fixed rows and columns.
                    If Rows.Count > 65536 OrElse Cols.Count > 256 Then
                        Frm.rbExcelXls.Enabled = False
                    End If
                    Dim WinStf As New WindowStuff
                    ' A fresh ExportInfo is created before the dialog opens and is filled only on
                    ' OK. It is set back to Nothing if the save-file dialog is cancelled. If the
                    ' ExportGrid form itself is cancelled, the empty instance is left in place.
                    mExportInfo = New ExportInfo
                    If Frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                        mExportInfo.FileFormat = Frm.FileFormat
                        mExportInfo.OpenFile = Frm.chkOpenFile.Checked
                        mExportInfo.IncludeHeader = Frm.chkIncludeHeader.Checked
                        Dim SaveFileDlg As New System.Windows.Forms.SaveFileDialog
                        With SaveFileDlg
                            .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                            ' The custom-delimited format gets a fixed .txt filter; every other
                            ' format uses the filter text the export form supplies.
                            If Frm.FileFormat = FileFormatEnum.TextCustom Then
                                .Filter = "Custom Delimited (*.txt)|*.txt"
                            Else
                                .Filter = Frm.FileNameFilterText
                            End If
                            .RestoreDirectory = True
                            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                                mExportInfo.ExportFileName = SaveFileDlg.FileName
                                ' The deferred export reads the file name and options from
                                ' mExportInfo after the rows have loaded.
                                StartLoadOfAllMissingGridRows(DeferedGridActionType.ExportGrid, False)
                            Else
                                mExportInfo = Nothing
                            End If
                        End With
                    End If
                Case draderexGrid.ctxMI.CheckSelected
                    ' The flag is true only while the loop writes check cells, and it is cleared
                    ' before ProcessControl is raised.
                    mCheckingUnCheckingViaRightClickMenu = True
                    Dim ItemsChanged As Boolean
                    Select Case mMutiSelectMode
                        Case draderexGrid.MutiSelectModes.MutliSelectVisableCheck
                            ' In visible-check mode, the check value lives in the first non-fixed
                            ' column. Only rows whose value actually flips set ItemsChanged, so
                            ' ProcessControl is raised only if something changed. Hidden-check
                            ' mode does nothing in this method.
                            Dim ColIntId = Cols.Fixed
                            For Each selRow As C1.Win.C1FlexGrid.Row In Rows.Selected
                                If Me(selRow.Index, ColIntId) = False Then
                                    Me(selRow.Index, ColIntId) = True
                                    ItemsChanged = True
                                End If
                            Next
                        Case draderexGrid.MutiSelectModes.MultiSelectHidenCheck
                            'Handled in AmsMultiselectGrid:ctxGridMenu_OnClick
                    End Select
                    mCheckingUnCheckingViaRightClickMenu = False
                    If ItemsChanged Then
                        mUserAction = iDraderexBufferControl.UserAction.SnglClick
                        mRowNumberOfUserFocus = Me.Row
                        RaiseEvent ProcessControl(Me, mUserAction)
                    End If

                Case draderexGrid.ctxMI.UnCheckSelected
                    mCheckingUnCheckingViaRightClickMenu = True
                    Dim ItemsChanged As Boolean
                    Select Case mMutiSelectMode
                        Case draderexGrid.MutiSelectModes.MutliSelectVisableCheck
                            ' Mirrors CheckSelected: only rows that are currently True are cleared
                            ' and counted as changed.
                            Dim ColIntId = Cols.Fixed
                            For Each selRow As C1.Win.C1FlexGrid.Row In Rows.Selected
                                If Me(selRow.Index, ColIntId) = True Then
                                    Me(selRow.Index, ColIntId) = False
                                    ItemsChanged = True
                                End If
                            Next
                        Case draderexGrid.MutiSelectModes.MultiSelectHidenCheck
                            'Handled in AmsMultiselectGrid:ctxGridMenu_OnClick
                    End Select
                    mCheckingUnCheckingViaRightClickMenu = False
                    If ItemsChanged Then
                        mUserAction = iDraderexBufferControl.UserAction.SnglClick
                        mRowNumberOfUserFocus = Me.Row
                        RaiseEvent ProcessControl(Me, mUserAction)
                    End If

                Case draderexGrid.ctxMI.InvertSelection
                    ' Unlike check and uncheck, invert raises ProcessControl unconditionally, even
                    ' in hidden-check mode or when no rows are selected.
                    mCheckingUnCheckingViaRightClickMenu = True
                    Select Case mMutiSelectMode
                        Case draderexGrid.MutiSelectModes.MutliSelectVisableCheck
                            Dim ColIntId = Cols.Fixed
                            For Each selRow As C1.Win.C1FlexGrid.Row In Rows.Selected
                                Me(selRow.Index, ColIntId) = (Not Me(selRow.Index, ColIntId))
                            Next
                        Case draderexGrid.MutiSelectModes.MultiSelectHidenCheck
                            'Handled in AmsMultiselectGrid:ctxGridMenu_OnClick
                    End Select
                    mCheckingUnCheckingViaRightClickMenu = False
                    mUserAction = iDraderexBufferControl.UserAction.SnglClick
                    mRowNumberOfUserFocus = Me.Row
                    RaiseEvent ProcessControl(Me, mUserAction)

                Case draderexGrid.ctxMI.SelectAll
                    ' Selecting all rows is deferred until every missing row has been loaded.
                    StartLoadOfAllMissingGridRows(DeferedGridActionType.SelectAllRows, False)

                Case draderexGrid.ctxMI.SaveGridLayout
                    ' The list is filled with the saved layout descriptions, with the current one
                    ' preselected when it is present. On OK, the typed description becomes current
                    ' and the layout is saved under it.
                    Dim SaveFrm As New GridSettingsMaint
                    SaveFrm.DeleteGridSetting = AddressOf DeleteGridSetting
                    SaveFrm.CurrentSettingDesc = mCurrentGridSettingsDesc
                    Dim existingGridLayouts As List(Of String) = GetAllGridLayoutDescriptions()
                    SaveFrm.mSavingGridSettings = True
                    If existingGridLayouts.Count > 0 Then
                        SaveFrm.lbSettings.Items.AddRange(existingGridLayouts.ToArray)
                        If mCurrentGridSettingsDesc.Length > 0 Then
                            Dim intIndex As Integer = SaveFrm.lbSettings.Items.IndexOf(mCurrentGridSettingsDesc)
                            If intIndex >= 0 Then
                                SaveFrm.lbSettings.SelectedItem = SaveFrm.lbSettings.Items(intIndex)
                            End If
                        End If
                    End If


                    If SaveFrm.ShowDialog(cUtils.MdiMainForm) = DialogResult.OK Then
                        mCurrentGridSettingsDesc = SaveFrm.txtDesc.Text
                        SaveGridLayout(mCurrentGridSettingsDesc, True)
                    End If

                Case draderexGrid.ctxMI.LoadGridLayout
                    ' Uses the same dialog with mSavingGridSettings False. On OK, the named layout
                    ' is loaded and then, if auto-adjust is on after the load, column widths are
                    ' recomputed.
                    Dim LoadFrm As New GridSettingsMaint

                    LoadFrm.DeleteGridSetting = AddressOf DeleteGridSetting
                    LoadFrm.CurrentSettingDesc = mCurrentGridSettingsDesc
                    Dim existingGridLayouts As List(Of String) = GetAllGridLayoutDescriptions()
                    LoadFrm.mSavingGridSettings = False
                    If existingGridLayouts.Count > 0 Then
                        LoadFrm.lbSettings.Items.AddRange(existingGridLayouts.ToArray)
                        If mCurrentGridSettingsDesc.Length > 0 Then
                            Dim intIndex As Integer = LoadFrm.lbSettings.Items.IndexOf(mCurrentGridSettingsDesc)
                            If intIndex >= 0 Then
                                LoadFrm.lbSettings.SelectedItem = LoadFrm.lbSettings.Items(intIndex)
                            End If
                        End If
                    End If

                    If LoadFrm.ShowDialog(cUtils.MdiMainForm) = DialogResult.OK Then
                        mCurrentGridSettingsDesc = LoadFrm.txtDesc.Text
                        LoadGridLayoutSettings(LoadFrm.txtDesc.Text)
                        If mAutoAdjustGrid Then AutoSizeGridColumns(True)
                    End If

                Case draderexGrid.ctxMI.ResetToDefaultLayout

                    ' The user's position is captured before the reset and restored only if the
                    ' reset changed the font size.
                    Dim SaveUsersPosition As draderexGrid.UsersPositionInGrid = SaveUsersPositionInGrid()
                    Dim GridFontSize As Single = Me.Font.Size
                    ResetGridLayoutToDefault()
                    If Me.Font.Size <> GridFontSize Then
                        'if I don't do this the stuff gets messed up on the grid
                        RestoreUsersPositionInGrid(SaveUsersPosition)
                    End If
                    ' Clearing the description means later save or load dialogs preselect no
                    ' layout.
                    mCurrentGridSettingsDesc = ""

                Case draderexGrid.ctxMI.FreezeColumnsRows
                    'to Freeze the columns and rows the cell must be
                    'L A R G E R   than what we want Frozen
                    If Cols.Fixed = 0 Then
                        ' The frozen count includes fixed columns. With no fixed columns, a click
                        ' on column 2 freezes 3 columns (0 to 2). With one fixed column, a click
                        ' on column 3 freezes 3 columns, the fixed one plus columns 1 and 2. Rows
                        ' follow the same rule.
                        Cols.Frozen = mMouseDownHitTest.Column + 1
                    Else
                        Cols.Frozen = mMouseDownHitTest.Column
                    End If
                    If Rows.Fixed = 0 Then
                        Rows.Frozen = mMouseDownHitTest.Row + 1
                    Else
                        Rows.Frozen = mMouseDownHitTest.Row
                    End If
                    ' RowsFrozenSave records the new frozen row count alongside the saved layout.
                    RowsFrozenSave = Rows.Frozen
                    SaveGridLayout("", True)
                    mGridLayoutChanged = True

                Case draderexGrid.ctxMI.ResetFrozenColsRows
                    ' draderexFreezeCols and draderexFreezeRows are the frozen counts the reset returns
                    ' to.
                    Cols.Frozen = draderexFreezeCols
                    Rows.Frozen = draderexFreezeRows
                    RowsFrozenSave = Rows.Frozen
                    SaveGridLayout("", True)
            End Select
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so a failed command leaves the grid
            ' as it was at the point of failure.
            GarreFenDlg.ShowError("An error occurred in AmsGrid.ctxGridMenu_OnClick", ex)
        Finally
        End Try
    End Sub

    Private Sub ctxFontSize_Click(sender As Object, e As EventArgs)
        Try
            Dim mnuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            ' The item's Tag must hold an integer size; it is passed to the ChangeGridFontSize
            ' overload together with False.
            ChangeGridFontSize(CInt(mnuItem.Tag), False)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ctxFontSize_Click.", ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' The body is empty, so the function returns False, the default for Boolean.
    ''' </summary>
    Public Function amsValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
    End Function

    ''' <summary>
    ''' In design mode, stores the original position and size of the control
    ''' </summary>
    Protected Overrides Sub OnLocationChanged(e As System.EventArgs)

        Try
            ' The base handler runs first. Geometry is captured only in the designer; at run time
            ' this override adds nothing.
            MyBase.OnLocationChanged(e)
            If Me.DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid.OnLocationChanged", ex)
        End Try
    End Sub


    Protected Overrides Sub OnResize(e As EventArgs)

        Try
            MyBase.OnResize(e)

            If Me.DesignMode Then
                ' In the designer, a resize records the new geometry unless OnCreateControl is
                ' making the change itself. At run time, auto-adjust mode recomputes column
                ' widths, but only when the grid has both rows and columns.
                If Not mblnProgrammaticChange Then
                    SetWidthByLength()
                End If
            Else
                If mAutoAdjustGrid AndAlso Rows.Count > 0 AndAlso Cols.Count > 0 Then
                    AutoSizeGridColumns(True)
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid.OnResize", ex)
        End Try
    End Sub
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        Try
            If Me.DesignMode Then
                ' Design time only: clears Text and records the geometry, with
                ' mblnProgrammaticChange set so that OnResize skips its own call.
                Me.Text = String.Empty
                mblnProgrammaticChange = True
                SetWidthByLength()
                mblnProgrammaticChange = False
            End If
            ' Applied on every creation: double buffering, full user painting and redraw on resize
            ' reduce flicker during repaints.
            Me.SetStyle(ControlStyles.EnableNotifyMessage Or ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid.OnCreateControl", ex)
        End Try
    End Sub
    Private Sub SetWidthByLength()
        Try
            If Me.DesignMode Then
                ' Same geometry capture as OnLocationChanged, and likewise done only in the
                ' designer.
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid.SetWidthByLength", ex)
        End Try
    End Sub


    Public Sub SetFocusToFirstOpenColumn()
        Try
            Dim ColNum As Integer
            Dim ColFound As Boolean
            Try
                ' Returns without moving focus when there are no data rows or no data columns.
                If Rows.Count <= Rows.Fixed Then
                    Exit Sub
                ElseIf Cols.Count <= Cols.Fixed Then
                    Exit Sub
                End If

                If AllowEditing Then
                    ' With editing allowed, scans left to right for the first column whose
                    ' UserData is a DraderexGridColumn with a field type other than ftDisplay. The
                    ' row moves to the first data row only if the current row is in the fixed
                    ' area.
                    For ColNum = Cols.Fixed To Cols.Count - 1
                        If TypeOf Cols(ColNum).UserData Is DraderexGridColumn AndAlso (CType(Cols(ColNum).UserData, DraderexGridColumn).draderexFieldType <> Main.draderexFieldTypes.ftDisplay) Then
                            ColFound = True
                            If Row < Rows.Fixed Then
                                Row = Rows.Fixed
                            End If
                            Col = ColNum
                            Exit For
                        End If
                    Next
                End If
                If Not ColFound Then
                    ' Fallback when no editable column is found. After a sort, focus goes to the
                    ' top-left data cell. Otherwise the row is taken from mRowNumberOfUserFocus,
                    ' then the top of the selection, then the first data row. The column is moved
                    ' only if it is in the fixed area.
                    If SortingGrid Then
                        Row = Rows.Fixed
                        Col = Cols.Fixed
                    Else
                        If mRowNumberOfUserFocus >= Rows.Fixed Then
                            Row = mRowNumberOfUserFocus
                        ElseIf Me.Selection.IsValid Then
                            Row = Me.Selection.r1
                        Else
                            Row = Rows.Fixed
                        End If
                        If Col < Cols.Fixed Then
                            Col = Cols.Fixed
                        End If
                    End If
                End If
                ' SortingGrid is cleared on each run that gets past the early exits, so the
                ' after-sort placement applies once.
                SortingGrid = False

            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in amsGrid:SetFocusToFirstOpenColumn. GridName: " & Me.Name & ", Row: " & CStr(Me.Row) & ", Col: " & CStr(Me.Col), ex)
            End Try
        Finally
        End Try
    End Sub


    Protected Overrides Sub OnAfterResizeColumn(ByVal e As RowColEventArgs)

        Try
            MyBase.OnAfterResizeColumn(e)
            ' The minimum width is enforced only on visible Draderex columns, and only once
            ' CrntFontInfo has been set.
            Dim gridCol As C1.Win.C1FlexGrid.Column = Cols(e.Col)
            If TypeOf gridCol.UserData Is DraderexGridColumn Then
                If Not CrntFontInfo Is Nothing Then
                    If gridCol.Visible AndAlso gridCol.Width < mMinColWidth Then
                        gridCol.Width = mMinColWidth
                    End If
                End If
            End If
            ' The fixed-row height is recomputed after every column resize whenever the grid has
            ' fixed rows.
            If Rows.Fixed > 0 Then
                SetFixedRowHeight()
            End If

            ' As with the auto-size menu command, a manual width change is saved only when
            ' auto-adjust is off.
            If Not mAutoAdjustGrid Then
                SaveGridLayout("", True)
                mGridLayoutChanged = True
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid:OnAfterResizeColumn", ex)

        End Try

    End Sub
    Protected Overrides Sub OnGridError(ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs)
        Try
            MyBase.OnGridError(e)
            ' The message reports the failing row and column. If showing it throws, the catch
            ' shows the grid's exception again under a generic message.
            GarreFenDlg.ShowError("There was a Grid Error on row " & CStr(e.Row) & " and col " & CStr(e.Col) & ".", e.Exception)
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in AmsGrid:OnGridError.", e.Exception)
        End Try
    End Sub

    Protected Overrides Sub OnAfterDragColumn(ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs)
        Try
            MyBase.OnAfterDragColumn(e)
            ' Keeps the primary sort column pointing at the column that moved. For example, sort
            ' column 4 dragged to position 2 becomes 2. Other columns shifted by the drag are not
            ' renumbered here.
            If draderexPrimarySortCol = e.Col Then draderexPrimarySortCol = e.Position
            SaveGridLayout("", True)

            mGridLayoutChanged = True

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid:OnAfterDragColumn", ex)
        Finally
            ' The cursor reset and repaint run even when saving the layout fails.
            Me.Cursor = Cursors.Default
            Me.Invalidate()
        End Try
    End Sub

End Class

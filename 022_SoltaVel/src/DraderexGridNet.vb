' Loads a partially filled grid on demand and runs grid-wide actions that need every row present.
' The mRowLoaded flags mark each local row as not yet requested (0) or requested (above 0).
' GetGridRows and RequestMissingSelectedGridRows group unrequested rows into contiguous runs and
' raise GetRows for each run, stopping at mNumberOfRowsToGetPerRequest rows.
' StartLoadOfAllMissingGridRows stores the pending action in mDeferedGridAction and sends the
' first batch. RequestNextBatchOfMissingGridRows sends the rest, and once no row is missing
' PerformDeferedGridAction runs the action and clears it. The same code also handles column
' navigation, scrolling to a requested row, hyperlink cell styling and blocking row deletion.
Option Explicit On
Option Strict Off
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports CFWBase = ChartFX.WinForms
Imports CFWData = ChartFX.WinForms.DataSources
Imports CFW = ChartFX.WinForms
Imports Draderex.Utils


Partial Public Class draderexGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid
    Implements SoltaVel.iDraderexBufferControl

    ''' <summary>
    ''' Value written into column Cols.Fixed of every selected row when the deferred SelectAllRows
    ''' action runs.
    ''' </summary>
    Private mDeferedRequestedCheckState As Boolean

    ''' <summary>
    ''' Only the row in mRowNumberOfUserFocus is restyled. Each of its cells gets the
    ''' negative-number style or the empty style, which replaces whatever style that cell had
    ''' before.
    ''' </summary>
    Public Sub ClearGridErrors()
        'Clears all visual hints that an error has occured, also clears mLocalEditsFailed flag
        Try
            Dim LocalColumn As DraderexGridColumn
            mLocalEditsFailed = False

            If Not (Me.Cols Is Nothing) Then
                For Each Col As Column In Me.Cols
                    If Not (Col.UserData Is Nothing) Then
                        ' With Option Strict Off this is an implicit conversion, so UserData of
                        ' another type throws here. The catch then reports the error, and the
                        ' remaining columns are left as they were.
                        LocalColumn = Col.UserData
                        LocalColumn.draderexHasError = False
                        LocalColumn.garreFenString = ""
                        If Not (LocalColumn.BufferControl Is Nothing) Then
                            LocalColumn.BufferControl.draderexHasError = False
                            LocalColumn.BufferControl.garreFenString = ""
                        End If

                        ' Skips restyling when the focus row is a fixed row or lies past the last
                        ' row, for example after rows were removed.
                        If mRowNumberOfUserFocus >= Me.Rows.Fixed AndAlso mRowNumberOfUserFocus <= (Me.Rows.Count - 1) Then
                            ' The cell value is converted to a string before the negativity test,
                            ' and empty cells fall through to the empty style.
                            If Not (Me(mRowNumberOfUserFocus, Col.Index) Is Nothing) AndAlso (IsNegativeNumber(CType(Me(mRowNumberOfUserFocus, Col.Index), String))) Then
                                Me.SetCellStyle(mRowNumberOfUserFocus, Col.Index, mNegativeNumberStyle)
                            Else
                                Me.SetCellStyle(mRowNumberOfUserFocus, Col.Index, mEmptyCellStyle)
                            End If
                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:ClearGridErrors", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rows.Count - 1 is the add-new row. Ending the active editor first commits its value before
    ''' the cursor moves up one row, so with 10 rows the focus moves from row 9 to row 8.
    ''' </summary>
    Public Sub MoveUserOffStarAddRow()
        'Should be call just before processing a click event so the grid row editor wiil end editing before leaving the star add row
        If mDraderexAllowAddNewRows AndAlso mRowNumberOfUserFocus = (Me.Rows.Count - 1) Then
            If (Me.Rows.Count - 1) >= Me.Rows.Fixed Then
                If Not mActiveCellEditor Is Nothing Then
                    mActiveCellEditor.EndEditing()
                End If
                Me.Row = Me.Rows.Count - 2
                mRowNumberOfUserFocus = Me.Row
            End If
        End If

    End Sub

    ''' <summary>
    ''' If rows are missing, the grid is disabled, a wait cursor is shown and the first batch is
    ''' requested. Later batches go through RequestNextBatchOfMissingGridRows. If nothing is
    ''' missing, the deferred action runs at once.
    ''' </summary>
    Public Sub StartLoadOfAllMissingGridRows(Optional ByVal DeferedGridAction As DeferedGridActionType = DeferedGridActionType.None, Optional ByVal SelectedRowsOnly As Boolean = False)
        'Pauses grid, sets up progress bar and initals the getting of missing rows

        Dim mTotalRowsToLoad As Integer
        Try
            mDeferedGridAction = DeferedGridAction
            ' Counts only rows whose flag is 0, so rows already requested but not yet filled are
            ' not counted again.
            mTotalRowsToLoad = GetEmptyRowsCount(SelectedRowsOnly)
            If mTotalRowsToLoad > 0 Then
                Dim frm As Form = cUtils.FindControlsParentForm(Me)
                If Not frm Is Nothing Then frm.Cursor = Cursors.WaitCursor
                Me.Enabled = False
                ' Bulk loads ask for 300 rows per GetRows event. ProgressCancelled and the
                ' no-missing-rows branch put back DefaultNumberOfRowsToGetPerRequest.
                mNumberOfRowsToGetPerRequest = 300
                If pf Is Nothing Then
                    ShowProgress(Me.Rows.Fixed, mTotalRowsToLoad, "")
                End If

                If SelectedRowsOnly Then
                    RequestMissingSelectedGridRows()
                Else
                    ' TotalRows + mServerRowToLocalRowAdj is the last local data row, the same
                    ' upper bound that GetGridRows clamps to.
                    GetGridRows(Me.Rows.Fixed, TotalRows + mServerRowToLocalRowAdj)
                End If
            Else
                mNumberOfRowsToGetPerRequest = DefaultNumberOfRowsToGetPerRequest
                PerformDeferedGridAction()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:StartTheLoadAllMissingGridRows", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes what StartLoadOfAllMissingGridRows set up: batch size, pending action, disabled grid
    ''' and wait cursor. Rows already flagged as requested in mRowLoaded keep their flags.
    ''' </summary>
    Private Sub ProgressCancelled()
        'called when a grid manipulation progress form is closed before complete

        Try
            mNumberOfRowsToGetPerRequest = DefaultNumberOfRowsToGetPerRequest
            ' With the action reset to None, a later PerformDeferedGridAction call falls to its
            ' Case Else and only re-enables the grid.
            mDeferedGridAction = DeferedGridActionType.None
            Me.Enabled = True
            mLoadingData = False
            Dim frm As Form = cUtils.FindControlsParentForm(Me)
            If Not frm Is Nothing Then frm.Cursor = Cursors.Default
            If Not pf Is Nothing Then
                pf.Close()
                pf = Nothing
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:ProgressCancelled", ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The multi-line check action works on selected rows only, and every other action works on the
    ''' whole grid. GetGridRows skips rows that were already requested, so StartWithRow only narrows
    ''' where the scan begins.
    ''' </summary>
    Public Sub RequestNextBatchOfMissingGridRows(ByVal StartWithRow As Integer)
        'Gets the next block of missing grid rows for the current deferedgridaction
        Dim mTotalRowsToLoad As Integer
        Try
            Select Case mDeferedGridAction
                Case DeferedGridActionType.MultiLineCheckStateChange
                    ' Requesting a row sets its flag to 1, so this count reaches zero once every
                    ' row has been requested, even if its data has not arrived yet.
                    mTotalRowsToLoad = GetEmptyRowsCount(True)
                    If mTotalRowsToLoad > 0 Then
                        RequestMissingSelectedGridRows()
                    Else
                        ' No selected row is left to request, so the chain of batches ends here
                        ' and the pending action runs.
                        PerformDeferedGridAction()
                    End If
                Case Else
                    mTotalRowsToLoad = GetEmptyRowsCount(False)
                    If mTotalRowsToLoad > 0 Then
                        GetGridRows(StartWithRow, TotalRows + mServerRowToLocalRowAdj)
                    Else
                        PerformDeferedGridAction()
                    End If
            End Select

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:RequestNextBatchOfMissingGridRows", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the action stored in mDeferedGridAction and then resets it to None, so each stored
    ''' action runs once.
    ''' </summary>
    Public Sub PerformDeferedGridAction()
        'Checks for a defered grid action to perform
        Dim mFocusCol As Integer
        Dim mtempRow As Row
        Dim mFrm As Form


        Try

            If Not pf Is Nothing Then
                pf.Close()
                pf = Nothing
            End If

            ' Returning here leaves mDeferedGridAction unchanged and the grid as it was.
            If Me.IsDisposed OrElse Me.Disposing Then Return

            Select Case mDeferedGridAction
                Case DeferedGridActionType.CopyGridToClipboard
                    ' The clip range starts at row 0, so fixed header rows are copied along with
                    ' every scrollable column.
                    System.Windows.Forms.Clipboard.SetDataObject(ClipGrid(0, Me.Cols.Fixed, Me.Rows.Count - 1, Me.Cols.Count - 1, False))
                    DevExpress.XtraEditors.XtraMessageBox.Show("Grid's data has been copied to the clipboard. You can now paste it into Excel, Word, etc.", "Grid Copied to Clipboard", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case DeferedGridActionType.PrintGrid
                    PrintTheGrid()
                Case DeferedGridActionType.ExportGrid
                    ExportGrid()
                Case DeferedGridActionType.MultiLineCheckStateChange
                    ' In hidden-check mode the selection is toggled row by row. In any other mode,
                    ' all data cells are selected.
                    If mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck Then
                        Dim NewState As Boolean
                        ' Toggle rule: if every data row is already selected, all rows are
                        ' deselected; otherwise all are selected. With 51 rows and 1 fixed row
                        ' there are 50 data rows, so mRowsSelected = 50 gives False and 49 gives
                        ' True.
                        NewState = Not (mRowsSelected = (Me.Rows.Count - Me.Rows.Fixed))
                        For i As Integer = Me.Rows.Fixed To Me.Rows.Count - 1
                            SetRowSelection(i, NewState)
                        Next
                        ' Moves the cursor onto a data row so RowNumOfPriorSelection never points
                        ' at a header row.
                        If Me.Row < Me.Rows.Fixed Then
                            Me.Row = Me.Rows.Fixed
                        End If
                        RowNumOfPriorSelection = Me.Row
                        mUserAction = iDraderexBufferControl.UserAction.SnglClick
                        RaiseEvent ProcessControl(Me, mUserAction)
                    Else
                        ' The cursor goes to the bottom-right cell and the selection is anchored
                        ' at the first scrollable cell, so every data cell ends up selected.
                        Me.Select(Me.Rows.Count - 1, Me.Cols.Count - 1, Me.Rows.Fixed, Me.Cols.Fixed)
                    End If
                Case DeferedGridActionType.SelectAllRows
                    mFocusCol = Me.Cols.Fixed
                    For Each mtempRow In Me.Rows.Selected
                        ' Every selected row gets the same stored check state in column
                        ' Cols.Fixed.
                        mtempRow(mFocusCol) = mDeferedRequestedCheckState
                    Next
                    mUserAction = iDraderexBufferControl.UserAction.SnglClick
                    mRowNumberOfUserFocus = Me.Row
                    ' The grid is re-enabled before ProcessControl is raised, so handlers of that
                    ' event see an enabled grid.
                    Me.Enabled = True
                    RaiseEvent ProcessControl(Me, mUserAction)
                Case Else
                    'do nothing
            End Select

            ' For MultiLineCheckStateChange, neither the grid's enabled state nor the form cursor
            ' is restored here.
            If Not (mDeferedGridAction = DeferedGridActionType.MultiLineCheckStateChange) Then
                Me.Enabled = True
                mFrm = cUtils.FindControlsParentForm(Me)
                If Not mFrm Is Nothing Then mFrm.Cursor = Cursors.Default
            End If
            mDeferedGridAction = DeferedGridActionType.None
        Catch ex As Exception
            ' Errors raised while the control is being disposed are not shown.
            If Not (Me.IsDisposed OrElse Me.Disposing) Then GarreFenDlg.ShowError("An error occurred in draderexGrid:PerformDeferedGridAction", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of rows whose mRowLoaded flag is 0. If an exception occurs, the error is
    ''' shown and the function returns 0, which callers treat as nothing missing.
    ''' </summary>
    Public Function GetEmptyRowsCount(ByVal SelectedRowsOnly As Boolean) As Integer

        Try
            Dim i As Integer
            Dim mTotalEmptyRows As Integer

            If SelectedRowsOnly Then
                For i = 0 To Me.Rows.Selected.Count - 1
                    If mRowLoaded(Me.Rows.Selected(i).Index) = 0 Then
                        mTotalEmptyRows = mTotalEmptyRows + 1
                    End If
                Next
            Else
                ' The whole-grid count stops at the end of the mRowLoaded array rather than at
                ' Rows.Count.
                For i = Me.Rows.Fixed To mRowLoaded.Length - 1
                    If mRowLoaded(i) = 0 Then
                        mTotalEmptyRows = mTotalEmptyRows + 1
                    End If
                Next
                Return mTotalEmptyRows
            End If

            Return mTotalEmptyRows

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetEmptyRowsCount.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Walks the range and collects runs of consecutive unrequested rows. Each run is flagged and
    ''' sent as one GetRows event with server row numbers. Example with 1 fixed row, rows 1 to 10,
    ''' rows 4 and 5 already requested and a cap of 300: the range 1 to 3 is sent when row 4 is
    ''' reached, and 6 to 10 is sent after the loop.
    ''' </summary>
    Public Sub GetGridRows(ByVal RequestedStartRowNumber As Integer, ByVal RequestedEndRowNumber As Integer)
        'Call event to load up grid with disconnected recordset records needed to display for the requested range of grid child rows
        '  expecting StartRow and EndRow to be contiguous rows numbers

        Dim j As Integer
        Dim mStartRow As Integer = -1
        Dim mEndRow As Integer
        Dim mNumberOfRowsToGet As Integer

        Try
            ' Nothing is requested when the grid has no data rows.
            If TotalRows < 1 Then Exit Sub
            If RequestedStartRowNumber < Me.Rows.Fixed Then RequestedStartRowNumber = Me.Rows.Fixed
            If RequestedEndRowNumber > (TotalRows + mServerRowToLocalRowAdj) Then RequestedEndRowNumber = TotalRows + mServerRowToLocalRowAdj
            If RequestedEndRowNumber < RequestedStartRowNumber Then Exit Sub


            For j = RequestedStartRowNumber To RequestedEndRowNumber
                ' A run ends at an already-requested row, or when the batch cap is reached. With a
                ' cap of 3 and no rows requested, rows 1 to 3 are collected, and reaching row 4
                ' sends them.
                If mRowLoaded(j) > 0 OrElse mNumberOfRowsToGet >= mNumberOfRowsToGetPerRequest Then
                    If mStartRow <> -1 Then
                        'requesting contiguous rows,  hopefully they come back in the same order
                        mLastRowRequested = mEndRow
                        RaiseEvent GetRows(Me, mStartRow + mLocalRowToServerRowAdj, mEndRow + mLocalRowToServerRowAdj)
                        ' Stops once the cap is reached. Unvisited rows keep flag 0 and are picked
                        ' up by the next batch.
                        If mNumberOfRowsToGet >= mNumberOfRowsToGetPerRequest Then Exit Sub
                        mStartRow = -1
                    End If
                Else
                    If mStartRow = -1 Then mStartRow = j
                    mEndRow = j
                    ' The flag is set when the row is requested, not when its data arrives, so a
                    ' repeated call never asks for the same row twice.
                    mRowLoaded(j) = 1
                    mNumberOfRowsToGet = mNumberOfRowsToGet + 1
                End If
            Next

            If mStartRow <> -1 Then
                mLastRowRequested = mEndRow
                RaiseEvent GetRows(Me, mStartRow + mLocalRowToServerRowAdj, mEndRow + mLocalRowToServerRowAdj)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:GetGridRows", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like GetGridRows over Rows.Selected in collection order, and a run also ends wherever
    ''' indexes stop being consecutive. Example with selected rows 2, 3 and 5, none requested: the
    ''' range 2 to 3 is sent when row 5 is reached, and 5 to 5 is sent after the loop.
    ''' </summary>
    Public Sub RequestMissingSelectedGridRows()
        'Call event to load up grid with disconnected recordset records needed to display for selected grid rows
        Dim mStartRow As Integer = -1
        Dim mEndRow As Integer
        Dim mNumberOfRowsToGet As Integer

        Dim mRow As Integer
        ' Starting at -99 makes the first selected row fail the consecutive test, so it always
        ' starts a new run through the break branch.
        Dim mPriorRow As Integer = -99
        Try
            If Me.Rows.Selected.Count < 1 Then Exit Sub
            For i As Integer = 0 To Me.Rows.Selected.Count - 1
                mRow = Me.Rows.Selected(i).Index
                If mRowLoaded(mRow) > 0 OrElse (mRow <> mPriorRow + 1 OrElse mNumberOfRowsToGet >= mNumberOfRowsToGetPerRequest) Then
                    If mStartRow <> -1 Then
                        'requesting contiguous rows,  hopefully they come back in the same order
                        mLastRowRequested = mEndRow
                        RaiseEvent GetRows(Me, mStartRow + mLocalRowToServerRowAdj, mEndRow + mLocalRowToServerRowAdj)
                        If mNumberOfRowsToGet >= mNumberOfRowsToGetPerRequest Then Exit Sub
                        mStartRow = -1
                    End If
                    ' After a run is closed, the row that broke it starts the next run if it still
                    ' needs requesting, so that row is not skipped.
                    If mRowLoaded(mRow) = 0 AndAlso mNumberOfRowsToGet < mNumberOfRowsToGetPerRequest Then
                        mStartRow = mRow
                        mEndRow = mRow
                        mRowLoaded(mRow) = 1
                        mNumberOfRowsToGet = mNumberOfRowsToGet + 1
                    End If
                Else
                    If mStartRow = -1 Then mStartRow = mRow
                    mEndRow = mRow
                    mRowLoaded(mRow) = 1
                    mNumberOfRowsToGet = mNumberOfRowsToGet + 1
                End If
                ' The index is remembered even for rows already requested, so the next row's
                ' consecutive test compares against it.
                mPriorRow = mRow
            Next

            If mStartRow <> -1 Then
                mLastRowRequested = mEndRow
                RaiseEvent GetRows(Me, mStartRow + mLocalRowToServerRowAdj, mEndRow + mLocalRowToServerRowAdj)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:RequestMissingSelectedGridRows", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The search looks right of CrntCol for a visible column whose UserData is an
    ''' DraderexGridColumn that is not ftDisplay. If none is found, it wraps to columns 0..CrntCol,
    ''' so it can land back on CrntCol. It returns False and leaves Col unchanged when there is no
    ''' such column.
    ''' </summary>
    Public Function GotoNextKeyableColumn(ByVal CrntCol As Integer) As Boolean
        Dim i As Integer
        Dim Found As Boolean

        Try
            ' When CrntCol is the last column this loop does not run, and the search goes straight
            ' to the wrap.
            For i = CrntCol + 1 To Me.Cols.Count - 1
                If TypeOf (Me.Cols(i).UserData) Is DraderexGridColumn Then
                    If Not CType(Me.Cols(i).UserData, DraderexGridColumn).draderexFieldType = Main.draderexFieldTypes.ftDisplay Then
                        If Me.Cols(i).Visible Then
                            Me.Col = i
                            Found = True
                            Exit For
                        End If
                    End If
                End If
            Next

            ' The wrap starts at column 0, so a fixed column whose UserData is a
            ' DraderexGridColumn can also be chosen. If an exception occurs, the function returns
            ' False.
            If Not Found Then
                'Start at first column and look for another visible keyable column
                For i = 0 To CrntCol
                    If TypeOf (Me.Cols(i).UserData) Is DraderexGridColumn Then
                        If Not CType(Me.Cols(i).UserData, DraderexGridColumn).draderexFieldType = Main.draderexFieldTypes.ftDisplay Then
                            If Me.Cols(i).Visible Then
                                Me.Col = i
                                Found = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

            Return Found

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GotoNextKeyableColumn.", ex)
        End Try

    End Function

    ''' <summary>
    ''' Mirror of GotoNextKeyableColumn. It scans left down to the first scrollable column, then
    ''' wraps from the last column down to 0, so it may land on CrntCol itself or on a fixed column.
    ''' Col is left unchanged when nothing matches, and an exception returns False.
    ''' </summary>
    Public Function GotoPreviousKeyableColumn(ByVal CrntCol As Integer) As Boolean
        Dim i As Integer
        Dim Found As Boolean

        Try
            For i = CrntCol - 1 To Me.Cols.Fixed Step -1
                If TypeOf (Me.Cols(i).UserData) Is DraderexGridColumn Then
                    If Not CType(Me.Cols(i).UserData, DraderexGridColumn).draderexFieldType = Main.draderexFieldTypes.ftDisplay Then
                        If Me.Cols(i).Visible Then
                            Me.Col = i
                            Found = True
                            Exit For
                        End If
                    End If
                End If
            Next

            If Not Found Then
                'Start at last column and look for another visible keyable column
                For i = Me.Cols.Count - 1 To 0 Step -1
                    If TypeOf (Me.Cols(i).UserData) Is DraderexGridColumn Then
                        If Not CType(Me.Cols(i).UserData, DraderexGridColumn).draderexFieldType = Main.draderexFieldTypes.ftDisplay Then
                            If Me.Cols(i).Visible Then
                                Me.Col = i
                                Found = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

            Return Found

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GotoPreviousKeyableColumn.", ex)
        End Try

    End Function

    ''' <summary>
    ''' Example: with 1 fixed and 2 frozen rows the cursor goes to row 3. If the starting column is
    ''' display-only or has no DraderexGridColumn, the next keyable column is chosen, wrapping if
    ''' needed. The starting column's visibility is not checked.
    ''' </summary>
    Public Sub FocusToFirstOpenRowCol()
        Try
            If Me.Rows.Count > Me.Rows.Fixed And Me.Cols.Count > Me.Cols.Fixed Then
                Me.Row = Me.Rows.Fixed + Me.Rows.Frozen
                Me.Col = Me.Cols.Fixed + Me.Cols.Frozen
                If TypeOf (Me.Cols(Me.Col).UserData) Is DraderexGridColumn Then
                    If CType(Me.Cols(Me.Col).UserData, DraderexGridColumn).draderexFieldType = Main.draderexFieldTypes.ftDisplay Then
                        GotoNextKeyableColumn(Me.Col)
                    End If
                Else
                    GotoNextKeyableColumn(Me.Col)
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:FocusToFirstOpenRowCol", ex)
        End Try
    End Sub

    Public Sub FocusToFirstKeyableFieldOnRow()
        'Goes through each column from left to right until it finds the first column containing an editable grid field
        Try
            ' Scanning from 0 examines columns 1 and up first, and column 0 only on the wrap.
            If Me.Rows.Count > Me.Rows.Fixed And Me.Cols.Count > Me.Cols.Fixed Then GotoNextKeyableColumn(0)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FocusToFirstKeyableFieldOnRow.", ex)
        End Try
    End Sub


    Protected Overrides Sub OnOwnerDrawCell(ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs)
        Dim TheHyperlink As Hyperlink
        Try
            ' The base runs first, and then cells holding a Hyperlink get the visited or unvisited
            ' style.
            MyBase.OnOwnerDrawCell(e)
            If TypeOf Me(e.Row, e.Col) Is Hyperlink Then
                TheHyperlink = Me(e.Row, e.Col)
                If TheHyperlink.Visited Then
                    e.Style = mHyperlinkCellstyleVisited
                Else
                    e.Style = mHyperlinkCellstyleUnvisited
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in DraderexGrid:OnOwnerDraw.", ex)
        End Try
    End Sub

    Protected Overrides Sub OnBeforeDeleteRow(ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        Try
            MyBase.OnBeforeDeleteRow(e)
            ' The base runs any handlers first, then Cancel is forced to True, so the grid never
            ' deletes a row this way whatever a handler set.
            e.Cancel = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in DraderexGrid:OnBeforeDeleteRow.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads gotoRow, gotoMakeActiveRow, gotoVisible and gotoPosition. For a data row it may move
    ''' the cursor, scrolls as gotoPosition asks, requests unrequested rows in the visible window
    ''' and resets gotoRow to -1. Out-of-range rows are ignored and gotoRow is kept.
    ''' </summary>
    Public Sub GotoGridRow()
        Dim diff As Integer
        Dim gotoStartRow As Integer
        Dim gotoEndRow As Integer

        Try
            If gotoRow >= Me.Rows.Fixed AndAlso gotoRow <= Me.Rows.Count - 1 Then
                If gotoMakeActiveRow OrElse gotoVisible Then
                    Me.Row = gotoRow
                    mRowNumberOfUserFocus = Me.Row
                    If Me.Col < Me.Cols.Fixed OrElse Me.Col > Me.Cols.Count - 1 Then
                        ' A current column outside the grid is replaced by FindNextColumn(0), or
                        ' by the first scrollable column when that result is out of range too.
                        Dim ThisCol As Integer = FindNextColumn(0)
                        If ThisCol < Me.Cols.Fixed OrElse ThisCol > Me.Cols.Count - 1 Then
                            Me.Col = Me.Cols.Fixed
                        Else
                            Me.Col = ThisCol
                        End If
                    End If
                End If
                Select Case gotoPosition
                    Case "T"
                        Me.TopRow = gotoRow
                    Case "M"
                        diff = Me.BottomRow - Me.TopRow
                        ' Centers the row. With TopRow 10 and BottomRow 30, diff is 20, so gotoRow
                        ' 100 gives TopRow 100 - 10 + 1 = 91. The division is floating point, and
                        ' Option Strict Off rounds the result into TopRow.
                        Me.TopRow = gotoRow - (diff / 2) + 1
                    Case "B"
                        Dim diff2 As Integer
                        diff2 = Me.BottomRow - Me.TopRow
                        ' Puts the row at the bottom. With a visible span of 20, gotoRow 100 gives
                        ' TopRow 81.
                        Me.TopRow = gotoRow - diff2 + 1
                    Case Else
                        'Keep it in frame, if it's not in view
                        If gotoRow < Me.TopRow Then
                            Me.TopRow = gotoRow
                        ElseIf gotoRow >= Me.BottomRow Then
                            ' With TopRow 10, BottomRow 30 and gotoRow 35, TopRow becomes 35 - 20
                            ' + 2 = 17.
                            Me.TopRow = gotoRow - (Me.BottomRow - Me.TopRow) + 2
                        End If
                End Select
                'Need then to get enough rows of data to show the screen
                If Me.BottomRow > TotalRows + mServerRowToLocalRowAdj Then
                    ' BottomRow lies past the last local data row, so the request end is clamped
                    ' to it, and a TopRow below 1 is replaced by the first data row.
                    If (Me.TopRow < 1) Then
                        If GetRowsNeeded(Me.Rows.Fixed, TotalRows + mServerRowToLocalRowAdj, gotoStartRow, gotoEndRow) Then
                            ' These row numbers are local; mLocalRowToServerRowAdj is applied
                            ' before they are sent.
                            RaiseEvent GetRows(Me, gotoStartRow + mLocalRowToServerRowAdj, gotoEndRow + mLocalRowToServerRowAdj)
                        End If
                    Else
                        If GetRowsNeeded(Me.TopRow, TotalRows + mServerRowToLocalRowAdj, gotoStartRow, gotoEndRow) Then
                            RaiseEvent GetRows(Me, gotoStartRow + mLocalRowToServerRowAdj, gotoEndRow + mLocalRowToServerRowAdj)
                        End If
                    End If
                Else
                    ' The window lies within loaded data, so it only needs both ends, with the
                    ' start clamped to the first data row.
                    If (Me.TopRow < 1) Then
                        If GetRowsNeeded(Me.Rows.Fixed, Me.BottomRow, gotoStartRow, gotoEndRow) Then
                            RaiseEvent GetRows(Me, gotoStartRow + mLocalRowToServerRowAdj, gotoEndRow + mLocalRowToServerRowAdj)
                        End If
                    Else
                        If GetRowsNeeded(Me.TopRow, Me.BottomRow, gotoStartRow, gotoEndRow) Then
                            RaiseEvent GetRows(Me, gotoStartRow + mLocalRowToServerRowAdj, gotoEndRow + mLocalRowToServerRowAdj)
                        End If
                    End If
                End If
                ' Setting gotoRow to -1 marks the request as handled.
                gotoRow = -1
            End If

        Catch ex As IndexOutOfRangeException
            GarreFenDlg.ShowError("An IndexOutOfRangeException occurred in draderexGrid:GotoGridRow. GotoRow = " & gotoRow.ToString, ex)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:GotoGridRow", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first and last unrequested rows in the range through the ByRef outputs.
    ''' Requested rows between them are included. For example, rows 7 and 10 unrequested with 8 and
    ''' 9 requested gives 7 to 10. Unlike GetGridRows it sets no flags, and an exception returns
    ''' False.
    ''' </summary>
    Private Function GetRowsNeeded(ByVal StartRow As Integer, ByVal EndRow As Integer, ByRef StartRowToGet As Integer, ByRef EndRowToGet As Integer) As Boolean
        Dim i As Integer
        Dim mGetRows As Boolean = False

        StartRowToGet = -1
        EndRowToGet = -1

        Try
            For i = StartRow To EndRow
                If mRowLoaded(i) = 0 Then
                    If StartRowToGet = -1 Then StartRowToGet = i
                    EndRowToGet = i
                    mGetRows = True
                End If
            Next
            Return mGetRows

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetRowsNeeded.", ex)
        End Try
    End Function

End Class

' Extends the C1FlexGrid with keyboard navigation, edit tracking, row deletion, trailing add-row
' handling, freeze limits and tab-delimited copying. Edit tracking spans two handlers: OnStartEdit
' stores a cell's original value in the cell's UserData, and OnAfterEdit clears it when the value
' came back unchanged, so UserData stays set only on cells that were actually changed. Key presses
' go through OnKeyDown or OnKeyDownEdit, then NavigateToNewCell with FindNextColumn and
' FindPriorCol, then the base grid, then CheckForDeleteRow. Actions the owner must act on are
' raised through the ProcessControl event. Exceptions are shown with GarreFenDlg.ShowError instead
' of being passed to callers.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports SoltaVel.DraderexGridColumn
Imports SoltaVel.DraderexControls
Imports Draderex.Utils
Imports SoltaVel.draderexGdiUtils
Imports C1.C1Report
Imports Microsoft.Win32

#End Region

Partial Public Class draderexGrid
    Inherits C1FlexGrid

    ''' <summary>
    ''' Marker string kept in a row's UserData to flag the trailing add row; MakeNewAddRowIfNeeded
    ''' compares against it to decide whether the current row must become a real row.
    ''' </summary>
    Public Const AddFlagString As String = "*AddRow*"

    ''' <summary>
    ''' Do we map the pad '+' key to the tab key.
    ''' </summary>
    ''' <remarks>PAD '+' key is used in currency controls; otherwise not used on the keypad.</remarks>
    Public mMapPlusKeyToTabKey As Boolean

    ''' <summary>
    ''' Added to the local row index when MakeNewAddRowIfNeeded writes a row number into column 0;
    ''' for example, with row 12 and an adjustment of -1 the header shows 11.
    ''' </summary>
    Public mLocalRowToServerRowAdj As Integer

#Region " Event Handlers Section "

    ''' <summary>
    ''' Runs the base handler first, then does nothing else unless data changes are allowed and the
    ''' cell is outside the fixed rows and columns. A column whose UserData holds a
    ''' DraderexGridColumn with a CellEditor takes over editing itself, and the grid's own editor is
    ''' cancelled. Boolean columns without an editor turn the add row into a real row before
    ''' editing.
    ''' </summary>
    Protected Overrides Sub OnStartEdit(ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        Try
            MyBase.OnStartEdit(e)
            If mAllowsDataChanges = False Then Exit Sub
            If e.Row >= Me.Rows.Fixed AndAlso e.Col >= Me.Cols.Fixed Then
                'Save original underlying data and formatted data values for all cells to which we put buttons.
                '-(UserData will be null for cells not initialized and not touched. For touched cells, it will be String.Empty
                '-if the underlying data was blank.)
                If Me.GetUserData(e.Row, e.Col) Is Nothing Then
                    If Me(e.Row, e.Col) Is Nothing Then
                        Me.SetUserData(e.Row, e.Col, String.Empty)
                    Else
                        Me.SetUserData(e.Row, e.Col, Me(e.Row, e.Col))
                    End If
                End If
                If TypeOf CType(Me.Cols(e.Col), C1.Win.C1FlexGrid.RowCol).UserData Is DraderexGridColumn Then
                    Dim draderex As DraderexGridColumn = CType(Me.Cols(e.Col), C1.Win.C1FlexGrid.RowCol).UserData
                    If draderex.CellEditor Is Nothing Then
                        If CType(Me.Cols(e.Col), C1.Win.C1FlexGrid.RowCol).DataType.Name = "Boolean" Then
                            'The first start edit shows the combo box, but not its drop-down.  The second one shows
                            '-the drop-down.
                            If Me.Row = -1 Then Me.Select(e.Row, e.Col)
                            ' Editing a Boolean cell on the trailing add row commits it as a real
                            ' row and appends a new add row below it.
                            Call MakeNewAddRowIfNeeded()
                        End If
                    Else
                        'Else, we tell the editor row that editing is starting.
                        draderex.CellEditor.StartEditing(e.Row)
                        'And stop the grid from trying to edit the cell.  We aren't to use the grids editing techniques.
                        e.Cancel = True

                    End If
                End If
                ' Only grids with exactly one fixed column get an image in column 0, and only
                ' while the current row is below mTotalRows after subtracting the fixed rows.
                If Me.Cols.Fixed = 1 AndAlso Me.Row - Me.Rows.Fixed < mTotalRows Then
                    Me.SetCellImage(e.Row, 0, Me.il.Images(0))
                End If

            End If
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in draderexGrid:OnStartEdit", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs with OnStartEdit: it reads the value saved there and removes it when the edit produced
    ''' the same value, so the cell no longer counts as changed.
    ''' </summary>
    Protected Overrides Sub OnAfterEdit(ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)

        Try
            MyBase.OnAfterEdit(e)
            If mAllowsDataChanges = False Then Exit Sub
            Dim origValue As String = CStr(Me.GetUserData(e.Row, e.Col))
            ' An empty saved value means the cell was null when editing began (see OnStartEdit).
            If origValue.Length = 0 AndAlso CType(Me.Cols(e.Col), C1.Win.C1FlexGrid.RowCol).DataType Is Type.GetType("System.Boolean") Then
                'Then the edit was started on a NULL value with boolean column.  Set the original value to "false"
                '-because it is what the grid will show once the edit is done.  That way, if the user leaves the 
                '-cell as is with "false" in the grid, we aren't left with an edited cell bubble.
                origValue = False
            End If
            If Me(e.Row, e.Col) = origValue Then
                'If the value from the edit is identical to the original value, update the cell background to clear 
                '-the pink's dirty cell color.
                Me.SetUserData(e.Row, e.Col, Nothing)
            End If
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in draderexGrid:OnAfterEdit", ex)
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Ignores every key while the server has the grid disabled. In hidden-check multi-select mode,
    ''' the first Shift+Up or Shift+Down toggles the current row's check and records whether the
    ''' range is being selected or unselected. OnKeyUp resets that state when Shift is released.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try
            If mServerHasEnabledGrid = False Then Exit Sub
            If mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck Then
                Select Case e.KeyCode
                    Case Keys.Up
                        If e.Modifiers = Keys.Shift AndAlso e.Modifiers <> Keys.Control Then
                            If CurrentSelectingState = SelectingState.NotSelecting Then
                                'The following code is for grids where the row control is the cell object.
                                Call SetRowSelection(Me.Row, Not Me.Item(Me.Row, mRowSelCtlColNum))

                                ' On the first data row Shift+Up cannot extend a range, so the
                                ' selecting state stays NotSelecting.
                                If Me.Row <> Me.Rows.Fixed Then
                                    If CType(Me.Item(Me.Row, mRowSelCtlColNum), Boolean) Then
                                        CurrentSelectingState = SelectingState.Selecting
                                    Else
                                        CurrentSelectingState = SelectingState.UnSelecting
                                    End If
                                End If
                            End If
                        End If
                    Case Keys.Down
                        If e.Modifiers = Keys.Shift AndAlso e.Modifiers <> Keys.Control Then
                            If CurrentSelectingState = SelectingState.NotSelecting Then
                                Call SetRowSelection(Me.Row, Not Me.Item(Me.Row, mRowSelCtlColNum))
                                ' On the last row Shift+Down cannot extend a range, so the
                                ' selecting state stays NotSelecting.
                                If Me.Row <> Me.Rows.Count - 1 Then
                                    If CType(Me.Item(Me.Row, mRowSelCtlColNum), Boolean) Then
                                        CurrentSelectingState = SelectingState.Selecting
                                    Else
                                        CurrentSelectingState = SelectingState.UnSelecting
                                    End If
                                End If
                            End If
                        End If
                End Select
            End If
            ' Keys that NavigateToNewCell moves on are consumed here and never reach the base grid
            ' or the delete check.
            If NavigateToNewCell(e.KeyCode) Then
                e.Handled = True
                Exit Sub
            End If
            MyBase.OnKeyDown(e)
            If mAllowsDataChanges = False Then Exit Sub
            CheckForDeleteRow(e.KeyCode)
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An exception occurred in DraderexGrid:OnKeyDown.", ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same routing as OnKeyDown for keys pressed inside an active cell editor, without the
    ''' multi-select range handling.
    ''' </summary>
    Protected Overrides Sub OnKeyDownEdit(ByVal e As C1.Win.C1FlexGrid.KeyEditEventArgs)

        Try
            If mServerHasEnabledGrid = False Then Exit Sub
            If NavigateToNewCell(e.KeyCode) Then
                e.Handled = True
                Exit Sub
            End If
            MyBase.OnKeyDownEdit(e)
            If mAllowsDataChanges = False Then Exit Sub
            CheckForDeleteRow(e.KeyCode)
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An exception occurred in DraderexGrid:OnKeyDown.", ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+D or Shift+Delete delete only the row that holds the user's focus. It returns True when
    ''' a deletion was started.
    ''' </summary>
    Public Function CheckForDeleteRow(ByVal KeyCode As System.Windows.Forms.Keys) As Boolean
        Dim rowDeleted As Boolean = False

        If Me.AllowDelete Then
            If (KeyCode = Keys.D AndAlso My.Computer.Keyboard.CtrlKeyDown) OrElse _
                    (KeyCode = Keys.Delete AndAlso My.Computer.Keyboard.ShiftKeyDown) Then
                If Me.Row >= Me.Rows.Fixed AndAlso Me.Row = mRowNumberOfUserFocus Then
                    ' Rows up to TotalRows plus the server-to-local adjustment exist on the
                    ' server. For those, the edit mode is set and ProcessControl is raised so the
                    ' owner performs the deletion.
                    If Me.Row <= TotalRows + mServerRowToLocalRowAdj Then
                        rowDeleted = True
                        DraderexEditMode = draderexGridEditMode.D
                        RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.None)
                    ElseIf Me.Rows.Count > Me.Rows.Fixed + 1 Then
                        Call DeleteAddRow()
                        rowDeleted = True
                    End If
                End If
            End If
        End If
        Return rowDeleted
    End Function

    ''' <summary>
    ''' Setting Rows.Count to the current row index drops the current row and every row below it.
    ''' Then a fresh add row is appended and the focus, pending-approval marker (-1) and grid errors
    ''' are reset.
    ''' </summary>
    Private Sub DeleteAddRow()
        ' The active editor is closed first so it does not write into a row that is about to be
        ' removed.
        If mActiveCellEditor IsNot Nothing Then mActiveCellEditor.EndEditing()
        Me.Rows.Count = Me.Row
        Call AppendAddRow()
        mRowNumberOfUserFocus = Me.Row
        mRowNeedingServersApproval = -1
        Call ClearGridErrors()
    End Sub


    ''' <summary>
    ''' Releasing Shift ends a hidden-check range selection and raises ProcessControl once as a
    ''' single click, so the owner sees the whole range at once.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try
            MyBase.OnKeyUp(e)
            If mServerHasEnabledGrid = False Then Exit Sub

            If mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck Then
                If e.KeyCode = Keys.ShiftKey Then
                    If CurrentSelectingState <> SelectingState.NotSelecting Then
                        CurrentSelectingState = SelectingState.NotSelecting
                        mUserAction = iDraderexBufferControl.UserAction.SnglClick
                        RaiseEvent ProcessControl(Me, mUserAction)
                        Exit Sub
                    End If
                End If
            End If
            ' Ctrl+A in checkbox multi-select mode first loads every row not yet fetched, with
            ' select-all as the deferred action, so rows not loaded yet are selected too.
            If Control.ModifierKeys = Keys.Control And e.KeyCode = Keys.A Then
                If mGridRowSelectionOption = GridRowSelectionOptions.MultiRowSelectViaCheckBox Then
                    Call StartLoadOfAllMissingGridRows(DeferedGridActionType.SelectAllRows, False)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:OnKeyUp", ex)
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' In hidden-check multi-select mode, Space toggles the current row's check, and Shift+Space
    ''' sets every row from RowNumOfPriorSelection to the current row. Every other key, and Space
    ''' outside that mode, falls through to the Boolean-column filter below.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim CurRowSelectedState As Boolean
        Dim i As Integer

        If mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck Then

            Select Case e.KeyChar
                Case Chr(32)
                    If My.Computer.Keyboard.ShiftKeyDown Then

                        i = RowNumOfPriorSelection
                        ' The current row's state is read once before the loop, so every row in
                        ' the range gets the same value. For example, with prior row 3, current
                        ' row 7 and row 7 unchecked, rows 3 through 7 all become checked.
                        CurRowSelectedState = CType(Me.Item(Me.Row, mRowSelCtlColNum), Boolean)

                        ' The step is -1 when the prior selection lies below the current row, so
                        ' the loop also walks upward.
                        For i = i To Me.Row Step If(i > Me.Row, -1, 1)
                            Call SetRowSelection(i, Not CurRowSelectedState)
                        Next
                    Else
                        Call SetRowSelection(Me.Row, Not Me.Item(Me.Row, mRowSelCtlColNum))
                        mUserAction = iDraderexBufferControl.UserAction.SnglClick
                        RaiseEvent ProcessControl(Me, mUserAction)
                        ' A plain Space toggle returns here without calling the base handler, so
                        ' the keystroke never reaches the grid.
                        Exit Sub
                    End If
                Case Else

            End Select
        End If
        'For non-multi-select grids, if we are on the current working row, the user selects the EXISTING value, 
        '-or he/she selects the NO VALUE selection, the binding of the combo box spits back an exception first 
        '-time around because there is no value change selected.  In this block of code, if we can see that that
        '-is the case, absorb the keystroke and send it back around to run through the binding/editing system.
        If Me.Col >= Me.Cols.Fixed AndAlso e.KeyChar <> " " AndAlso
            Type.GetTypeCode(CType(Me.Cols(Me.Col), C1.Win.C1FlexGrid.RowCol).DataType) = TypeCode.Boolean Then
            ' On Boolean columns every key except Space is marked handled before the base handler
            ' runs.
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub


#End Region

#Region " General Form Method Section "


    ''' <summary>
    ''' Returns True only when it handled the key. Alt, Shift+Ctrl and unlisted keys return the
    ''' default False so the base grid processes them. Column moves skip hidden columns and, in
    ''' editable grids, columns that do not allow editing. Row moves are clamped to the data rows.
    ''' </summary>
    Public Function NavigateToNewCell(ByVal key As System.Windows.Forms.Keys) As Boolean
        Try
            Dim newCol As Integer
            Dim newRow As Integer

            If My.Computer.Keyboard.AltKeyDown = True Then Exit Function
            If My.Computer.Keyboard.ShiftKeyDown = True AndAlso _
                    My.Computer.Keyboard.CtrlKeyDown = True Then
                Exit Function
            End If
            newRow = Me.Row
            newCol = Me.Col
            ' Shift-modified keys are handled first. The Ctrl branch is reached only without
            ' Shift, since Shift+Ctrl already returned above.
            Select Case My.Computer.Keyboard.ShiftKeyDown = True
                Case True
                    Select Case key
                        Case Keys.Tab
                            newCol = FindPriorCol(newCol - 1)
                        Case Keys.Add
                            If mMapPlusKeyToTabKey Then
                                If Me.mAllowsDataChanges = True Then
                                    newCol = FindPriorCol(newCol - 1)
                                Else
                                    SendKeys.Send("{TAB}")
                                    NavigateToNewCell = True
                                    Exit Function
                                End If
                            Else
                                Exit Function
                            End If
                        Case Keys.Home
                            newCol = FindNextColumn(Me.Cols.Fixed)
                        Case Keys.End
                            newCol = FindPriorCol(Me.Cols.Count - 1)
                        Case Else
                            Exit Function
                    End Select
                Case False
                    Select Case My.Computer.Keyboard.CtrlKeyDown = True
                        Case True
                            Select Case key
                                Case Keys.Home
                                    newCol = FindNextColumn(Me.Cols.Fixed)
                                    newRow = Me.Rows.Fixed
                                Case Keys.End
                                    newCol = FindPriorCol(Me.Cols.Count - 1)
                                    ' With add-new-rows on, Ctrl+End stops at the row before the
                                    ' trailing add row and never moves upward.
                                    If mDraderexAllowAddNewRows Then
                                        If newRow < Me.Rows.Count - 2 Then
                                            newRow = Me.Rows.Count - 2
                                        End If
                                    Else
                                        newRow = Me.Rows.Count - 1
                                    End If
                                Case Keys.Left
                                    newCol = FindNextColumn(Me.Cols.Fixed)
                                Case Keys.Right
                                    newCol = FindPriorCol(Me.Cols.Count - 1)
                                Case Else
                                    Exit Function
                            End Select
                        Case False
                            Select Case key
                                Case Keys.Tab
                                    newCol = FindNextColumn(newCol + 1)
                                Case Keys.Add
                                    If mMapPlusKeyToTabKey Then
                                        If Me.mAllowsDataChanges = True Then
                                            newCol = FindNextColumn(newCol + 1)
                                        Else
                                            SendKeys.Send("{TAB}")
                                            NavigateToNewCell = True
                                            Exit Function
                                        End If
                                    Else
                                        Exit Function
                                    End If
                                Case Keys.Up
                                    newRow = newRow - 1
                                Case Keys.Down
                                    newRow = newRow + 1
                                Case Keys.PageUp
                                    ' PageUp first jumps to the top visible row. Only when already
                                    ' there does it move a full page. For example, with TopRow 5
                                    ' and BottomRow 14 on row 5, newRow becomes -5 and is then
                                    ' clamped to the first data row.
                                    If Me.Row = Me.TopRow Then
                                        newRow = newRow - (Me.BottomRow - Me.TopRow + 1)
                                    Else
                                        newRow = Me.TopRow
                                    End If
                                Case Keys.PageDown
                                    ' With add-new-rows on, PageDown never lands on the trailing
                                    ' add row and leaves the row unchanged when already at or past
                                    ' the row before it. For example, with 50 rows a jump to 55 is
                                    ' cut back to 48.
                                    If mDraderexAllowAddNewRows Then
                                        If newRow < Me.Rows.Count - 2 Then
                                            If Me.Row = Me.BottomRow Then
                                                newRow = newRow + (Me.BottomRow - Me.TopRow + 1)
                                            Else
                                                newRow = Me.BottomRow
                                            End If
                                            If newRow >= Me.Rows.Count - 2 Then
                                                newRow = Me.Rows.Count - 2
                                            End If
                                        End If
                                    Else
                                        If Me.Row = Me.BottomRow Then
                                            newRow = newRow + (Me.BottomRow - Me.TopRow + 1)
                                        Else
                                            newRow = Me.BottomRow
                                        End If
                                    End If
                                Case Else
                                    Exit Function
                            End Select
                    End Select
            End Select
            ' FindPriorCol returns -2 when no suitable column is left, so stepping left past the
            ' first column wraps to the last column of the previous row. On the first data row it
            ' goes to that row's first column instead.
            If newCol < Me.Cols.Fixed Then
                If newRow > Me.Rows.Fixed Then
                    newCol = FindPriorCol(Me.Cols.Count - 1)
                    newRow = newRow - 1
                Else
                    newCol = FindNextColumn(Me.Cols.Fixed)
                End If
            End If
            If newRow < Me.Rows.Fixed Then
                newRow = Me.Rows.Fixed
            End If
            ' FindNextColumn returns Cols.Count + 1 when no suitable column is left, so Tab past
            ' the last column wraps to the next row's first column. On the last row it stays on
            ' that row's last column.
            If newCol > Me.Cols.Count - 1 Then
                If newRow < Me.Rows.Count - 1 Then
                    newCol = FindNextColumn(Me.Cols.Fixed)
                    newRow = newRow + 1
                Else
                    newCol = FindPriorCol(Me.Cols.Count - 1)
                End If
            End If
            If newRow > Me.Rows.Count - 1 Then
                newRow = Me.Rows.Count - 1
            End If
            ' The move is made only when the result lies inside the data area. A grid with no
            ' usable column leaves the selection where it was, but the key still counts as
            ' handled.
            If newRow >= Me.Rows.Fixed AndAlso newRow < Me.Rows.Count AndAlso _
                newCol >= Me.Cols.Fixed AndAlso newCol < Me.Cols.Count _
            Then
                Me.Select(newRow, newCol)
                Me.Focus()
            End If
            If mDraderexAllowAddNewRows Then
                ' When the row just below the visible area is the trailing add row, the view
                ' scrolls down two rows so that row comes into view.
                If (Me.BottomRow + 1) = (Me.Rows.Count - 1) Then
                    Me.TopRow = Me.TopRow + 2
                End If
            End If
            NavigateToNewCell = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:NavigateToNewCell", ex)
        End Try
    End Function


    ''' <summary>
    ''' Scans upward from icol. In an editable grid it returns the first visible column that allows
    ''' editing. In a read-only grid it returns the first visible column regardless of editing. If
    ''' none is found, the loop runs out and Cols.Count + 1 is returned.
    ''' </summary>
    Private Function FindNextColumn(ByVal icol As Integer) As Integer
        Dim i As Integer
        With Me
            For i = icol To .Cols.Count
                If i >= .Cols.Fixed AndAlso i <= .Cols.Count - 1 AndAlso .Cols(i).Visible = True Then
                    If mAllowsDataChanges Then
                        If CType(Me.Cols(i), C1.Win.C1FlexGrid.RowCol).AllowEditing = True Then
                            Return i
                        End If
                    Else
                        Exit For
                    End If
                End If
            Next i
            Return i
        End With
    End Function

    ''' <summary>
    ''' Mirror of FindNextColumn scanning downward from icol. If no column qualifies, the loop ends
    ''' at -2, which callers treat as being before the first column.
    ''' </summary>
    Private Function FindPriorCol(ByVal icol As Integer) As Integer
        Dim i As Integer
        With Me
            For i = icol To -1 Step -1
                If i >= .Cols.Fixed AndAlso i <= .Cols.Count - 1 AndAlso .Cols(i).Visible = True Then
                    If mAllowsDataChanges Then
                        If CType(Me.Cols(i), C1.Win.C1FlexGrid.RowCol).AllowEditing = True Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                End If
            Next i
            Return i
        End With
    End Function

#End Region

#Region " Method Section "

    Public Sub MakeNewAddRowIfNeeded()
        If mDraderexAllowAddNewRows Then
            ' The current row counts as the add row only when its UserData is exactly the
            ' AddFlagString marker string.
            If CType(Rows(Row), C1.Win.C1FlexGrid.Row).UserData IsNot Nothing AndAlso _
                    TypeOf CType(Rows(Row), C1.Win.C1FlexGrid.Row).UserData Is String AndAlso _
                    CType(Rows(Row), C1.Win.C1FlexGrid.Row).UserData = AddFlagString Then
                ' Clearing the marker turns the row into an ordinary row before a new add row is
                ' appended after it.
                CType(Rows(Row), C1.Win.C1FlexGrid.Row).UserData = Nothing
                If draderexRowNumbers Then
                    Me(Me.Row, 0) = Row + mLocalRowToServerRowAdj
                Else
                    Me(Row, 0) = Nothing
                End If
                AppendAddRow()
            End If
        End If
    End Sub

    ''' <summary>
    ''' mFreezingColumns stays True from this call until OnAfterFreezeColumn finishes without an
    ''' exception.
    ''' </summary>
    Protected Overrides Sub OnBeforeFreezeColumn(ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        MyBase.OnBeforeFreezeColumn(e)
        mFreezingColumns = True
    End Sub

    Protected Overrides Sub OnAfterFreezeColumn(ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        Try
            MyBase.OnAfterFreezeColumn(e)

            ' Columns cannot be frozen below draderexSystemFreezeCols. During data loading the
            ' layout is not saved.
            If e.Col < draderexSystemFreezeCols Then
                e.Cancel = True
                Me.Cols.Frozen = draderexSystemFreezeCols
            Else
                If Me.LoadingData = False Then
                    Call SaveGridLayout("", True)
                    mGridLayoutChanged = True
                End If
            End If
            ' Reset on both branches, so a cancelled freeze also ends the freezing state.
            mFreezingColumns = False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnAfterFreezeColumn.", ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Rows can't be frozen below draderexSystemFreezeRows. A user change above that minimum marks
    ''' the layout as changed, and RowsFrozenSave always records the resulting frozen count.
    ''' </summary>
    Protected Overrides Sub OnAfterFreezeRow(ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        Try
            MyBase.OnAfterFreezeRow(e)

            If e.Row < draderexSystemFreezeRows Then
                e.Cancel = True
                Me.Rows.Frozen = draderexSystemFreezeRows
            Else
                mGridLayoutChanged = True
            End If
            RowsFrozenSave = Rows.Frozen

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnAfterFreezeRow.", ex)
        Finally

        End Try
    End Sub


#End Region

#Region " Clipboard Code Section "


    '-*********************************************************************
    '- Function:        ClipGrid
    '- Description:     Copy the data to the clipboard
    '-*********************************************************************
    Public Function ClipGrid(ByVal topRow As Integer, ByVal leftCol As Integer, _
            ByVal bottomRow As Integer, ByVal rightCol As Integer, _
            ByVal CopySelectedRowsOnly As Boolean) As String

        ' Each copied row ends with CrLf. Every copied cell, the last one included, is followed by
        ' a tab. The builder starts with room for 1,024,000 characters. If an exception occurs,
        ' the error is shown and the function returns Nothing.
        Dim strBuff As New System.Text.StringBuilder(1024000)
        Dim i, j As Integer
        Dim cellstr As String = ""
        Dim cellHyperlink As Hyperlink

        Try

            For i = topRow To bottomRow
                ' With CopySelectedRowsOnly set, unselected rows are left out completely, so no
                ' blank lines appear for them.
                If CopySelectedRowsOnly = False OrElse Rows(i).Selected Then
                    For j = leftCol To rightCol
                        'Don't bother with null columns.
                        If Me.Cols(j).WidthDisplay <= 0 Then Continue For
                        If Me(i, j) Is Nothing Then
                            cellstr = ""
                        ElseIf TypeOf Me(i, j) Is Hyperlink Then
                            cellHyperlink = CType(Me(i, j), Hyperlink)
                            ' A Hyperlink cell contributes its Link value, not its display text.
                            cellstr = cellHyperlink.Link
                        Else
                            ' For example, a cell holding "b", CR, LF, "c" is written as "b  c",
                            ' so it can't break the row and column layout.
                            cellstr = CleanCellData(Me(i, j).ToString, CType(vbTab, Char))

                        End If
                        strBuff.Append(cellstr + vbTab)

                    Next j
                    strBuff.Append(ControlChars.CrLf)
                End If
            Next i
            Return strBuff.ToString

        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in ClipGrid.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Replaces CR, LF and the given delimiter with spaces one by one, so each of them becomes
    ''' exactly one space and the string length stays the same.
    ''' </summary>
    Private Function CleanCellData(ByVal cellStr As String, ByVal delimiter As Char) As String

        Try
            Dim cString As String = cellStr.Replace(ControlChars.Cr, " ")
            cString = cString.Replace(ControlChars.Lf, " ")
            cString = cString.Replace(delimiter, " "c)

            Return cString

        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in CleanCellData.", ex)
        End Try
    End Function

#End Region


End Class

Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils

Partial Public Class draderexGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid
    Implements iDraderexBufferControl

    '  mEditMode records the current editing state.
    ' It does NOT record all user edits, but edits since the last server snap-shot.
    ' This is set by the method "UserChangedRowData()".


    '  and OnAfterRowChange get called when the clicks are done while a forced save or messagebox is active. Causing jumping rows
    '  when saving after a mouse click in the grid.
#Region "Multi Select code block"

    Private Sub clickTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles clickTimer.Tick
        Try
            ' The timer is stopped first, so each start produces at most one single-click report.
            clickTimer.Stop()

            If mTraceEnabled Then
                GarreFenDlg.LogMessage("In amsGrid:clickTimer_Tick. RowsSelected=" & Rows.Selected.Count)
            End If
            ' All user actions are ignored until the server enables the grid.
            If Not mServerHasEnabledGrid Then
                Exit Sub
            End If
            If mSendOnSingleClick Then
                mUserAction = iDraderexBufferControl.UserAction.SnglClick
                RaiseEvent ProcessControl(Me, mUserAction)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid:clickTimer_Tick.", ex)
        Finally
        End Try


    End Sub
    ' Click timer (declared in draderexGrid.2.vb) ensures that the clicks do not prevent OnAfterRowColChange from getting a turn.

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If mTraceEnabled Then
                GarreFenDlg.LogMessage("In amsGrid:OnMouseUp. RowsSelected=" & Me.Rows.Selected.Count)
            End If
            mMouseDown = False
            CurrentSelectingState = SelectingState.NotSelecting
            MyBase.OnMouseUp(e)
            ' The base handler still runs first, so the grid's own mouse-up handling is kept even
            ' while the grid is disabled.
            If Not mServerHasEnabledGrid Then
                Exit Sub
            End If

            ' Clicks that began on a header, a resize handle, a freeze bar or empty space are not
            ' reported.
            Select Case mMouseDownHitTest.Type
                Case HitTestTypeEnum.None, HitTestTypeEnum.ColumnHeader, HitTestTypeEnum.RowHeader, HitTestTypeEnum.ColumnResize, HitTestTypeEnum.RowFreeze
                    Exit Sub
            End Select

            Select Case e.Button
                ' Right click activates the popup menu which is server driven,
                ' which is done in OnAfterRowColChange.
                Case MouseButtons.Left
                    If mMouseDownHitTest.Column = -1 OrElse mMouseDownHitTest.Row = -1 Then Exit Sub
                    If mMouseDownHitTest.Type = HitTestTypeEnum.Cell AndAlso Not mMouseDownEndedInMouseClick AndAlso _
                            mMouseDownHitTest.Row >= Me.Rows.Fixed AndAlso mNotifyOfRowChange Then
                        ' When the grid's current row is not the row that was pressed, the press
                        ' is reported as a single click.
                        If Me.RowSel >= Me.Rows.Fixed AndAlso Me.Row <> mMouseDownHitTest.Row Then
                            mUserAction = iDraderexBufferControl.UserAction.SnglClick
                            RaiseEvent ProcessControl(Me, mUserAction)
                            Exit Sub
                        End If
                    End If
                    ' In hidden-check mode every left click on a cell is reported.
                    If mMouseDownHitTest.Type = HitTestTypeEnum.Cell AndAlso mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck Then
                        mUserAction = iDraderexBufferControl.UserAction.SnglClick
                        RaiseEvent ProcessControl(Me, mUserAction)
                        Exit Sub
                    End If
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid:OnMouseUp", ex)
        End Try
    End Sub
    Protected Overrides Sub OnBeforeRowColChange(ByVal e As RangeEventArgs)
        If mTraceEnabled Then
            GarreFenDlg.LogMessage("In amsGrid:OnBeforeRowColChange. RowsSelected=" & Me.Rows.Selected.Count)
        End If
        mCurrentRangeEventArgs = e ' Used to avoid re-running OnAfterRowColChange logic in OnAfterRowColChange.
        Try
            MyBase.OnBeforeRowColChange(e)
            ' Moves within the same row return here, so a column change never submits the row.
            If mDisposing OrElse e.NewRange.c1 < 0 OrElse e.NewRange.r1 < 0 OrElse e.NewRange.r1 = e.OldRange.r1 Then
                Exit Sub
            End If

            ' Clear the indicator on the prior row.
            If mAllowsDataChanges Then
                ' Only data rows have an indicator image to clear.
                If e.OldRange.r1 <= Me.Rows.Count - 1 AndAlso e.OldRange.r1 >= Me.Rows.Fixed Then
                    If Me.Cols.Fixed = 1 Then
                        ' Clear the image on the now past row.
                        Me.SetCellImage(e.OldRange.r1, 0, Nothing)
                    End If
                End If
            End If

            If mDoingRoundTrip Then
                Exit Sub
            End If
            ' No submission is made while loading, or while TotalRows is -1.
            If mLoadingData OrElse (TotalRows = -1) Then Exit Sub
            If mRemovingAbandonAddRow Then Exit Sub
            If Not mAllowsDataChanges Then Exit Sub
            If e.OldRange.r1 < Me.Rows.Fixed OrElse e.OldRange.r1 >= Me.Rows.Count Then Exit Sub
            ' A row is submitted when its cells differ from their snapshots or when the server
            ' still has to approve it. mRowNumberOfUserFocus is set to the row being left before
            ' the event is raised, and the event carries whatever mUserAction was last set.
            If UserChangedRowData(e.OldRange.r1) OrElse mRowNeedingServersApproval <> -1 Then
                mRowNumberOfUserFocus = e.OldRange.r1
                RaiseEvent ProcessControl(Me, mUserAction)
                ' The handler reports a failed save through mLocalEditsFailed. The move is then
                ' cancelled and the pencil image goes back on the row.
                If mLocalEditsFailed Then
                    e.Cancel = True
                    If Me.Cols.Fixed = 1 Then
                        Me.SetCellImage(e.OldRange.r1, 0, il.Images(0))
                    End If
                End If
            ElseIf mDraderexAllowAddNewRows Then
                ' On the add row, a move to the very next row is cancelled. Example: with
                ' TotalRows 10 and mServerRowToLocalRowAdj 1, any row above 11 is a local add row.
                If (Me.Row > TotalRows + mServerRowToLocalRowAdj) AndAlso e.OldRange.r1 + 1 = e.NewRange.r1 Then
                    e.Cancel = True
                    ' Dont call the server code to verify data change because
                    ' The FlexGrid control will throw and exception if the server code changes
                    ' the row if there was a row selection change from a cancelled row
                    ' change by user.
                    If Me.Cols.Fixed = 1 Then
                        Me.SetCellImage(e.OldRange.r1, 0, il.Images(0))
                    End If
                    Exit Sub
                Else
                    ' Removing a row shifts the rows below it up by one, so the target row is
                    ' selected again if it still exists.
                    Dim RemovedRow As Integer = mRowNumberOfUserFocus
                    If RemoveAnyAbandonAddRow() Then
                        ' There could be a abandoned add row, now gone, to adjust the selection row in the grid.
                        Dim TargetRow As Integer = e.NewRange.r1
                        If RemovedRow < TargetRow Then TargetRow -= 1
                        If TargetRow <= Me.Rows.Count - 1 Then
                            Me.Select(TargetRow, e.NewRange.c1)
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid:OnBeforeRowColChange", ex)
        Finally
        End Try

    End Sub
    Protected Overrides Sub OnAfterRowColChange(ByVal e As RangeEventArgs)
        Try
            If mTraceEnabled Then
                GarreFenDlg.LogMessage("In amsGrid:OnAfterRowColChange. RowsSelected=" & Me.Rows.Selected.Count)
            End If
            MyBase.OnAfterRowColChange(e)
            If mDisposing Then
                Exit Sub
            End If

            If mLoadingData Then
                ' If we load a grid with no rows on the screen, the active cell editor will 
                '   call OnAfterRowColChange and fail because there are no rows yet, possibly.
                Exit Sub
            End If

            If e.NewRange.c1 = -1 OrElse e.NewRange.r1 < Me.Rows.Fixed Then
                Exit Sub
            End If
            If Not mDoingRoundTrip Then
                If mAllowsDataChanges Then
                    ' Example: with Rows.Fixed 1 and mTotalRows 5, rows 1 to 5 get the pencil
                    ' image and row 6, the add row, does not.
                    If Me.Cols.Fixed = 1 AndAlso Me.Row - Me.Rows.Fixed < mTotalRows Then ' Don't set the pencil image on a add row
                        Me.SetCellImage(e.NewRange.r1, 0, il.Images(0)) ' Modification image.
                    End If
                    ' While a row awaits server approval, focus stays pinned to that row.
                    If Me.mRowNeedingServersApproval = -1 Then ' <> -1 then we have to leave it alone.
                        Me.mRowNumberOfUserFocus = e.NewRange.r1
                    End If
                    ' Editable grids return here. Their row changes are reported from
                    ' OnBeforeRowColChange, not as navigation.
                    Exit Sub
                ElseIf mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck Then
                    If e.NewRange.r1 <> e.OldRange.r1 AndAlso e.NewRange.r1 <> -1 AndAlso e.OldRange.r1 <> -1 Then
                        Dim BeginningRowToSelect As Integer
                        Dim CurrentRowOfLoop As Integer

                        Dim BeginningRowToSelectA As Integer
                        Dim CurrentRowOfLoopA As Integer

                        Select Case CurrentSelectingState
                            Case SelectingState.Selecting
                                BeginningRowToSelect = e.OldRange.r1
                                ' The step follows the direction of the drag. With Step 1 and a
                                ' start above the end, the loop would not run at all. Both end
                                ' rows are included.
                                For CurrentRowOfLoop = BeginningRowToSelect To e.NewRange.r1 Step If(BeginningRowToSelect > e.NewRange.r1, -1, 1)
                                    Me.SetRowSelection(CurrentRowOfLoop, True)
                                Next
                            Case SelectingState.UnSelecting

                                BeginningRowToSelectA = e.OldRange.r1
                                For CurrentRowOfLoopA = BeginningRowToSelectA To e.NewRange.r1 Step If(BeginningRowToSelectA > e.NewRange.r1, -1, 1)
                                    Me.SetRowSelection(CurrentRowOfLoopA, False)
                                Next
                        End Select

                    End If


                End If
                Me.mRowNumberOfUserFocus = e.NewRange.r1
                mCurrentRangeEventArgs = e
                ' During a mouse press, navigation is not reported here. OnMouseUp and clickTimer
                ' report it instead.
                If Not mMouseDown Then
                    If mNotifyOfRowChange Then
                        If e.NewRange.r1 > e.OldRange.r1 Then
                            mUserAction = iDraderexBufferControl.UserAction.RowNavDown
                        ElseIf (e.NewRange.r1 < e.OldRange.r1) Then
                            mUserAction = iDraderexBufferControl.UserAction.RowNavUp
                        Else
                            mUserAction = iDraderexBufferControl.UserAction.RowNav
                        End If
                        RequestRowsIfNeeded(e)

                        RaiseEvent ProcessControl(Me, mUserAction)
                    End If
                End If

            End If
        Catch ex As System.Exception
            GarreFenDlg.ShowError("AmsGrid.OnAfterRowColChange - Leave row or column error.", ex)
        Finally
        End Try
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        MyBase.OnLeave(e)
        If mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck Then
            If Me.Row > -1 AndAlso Me.Col > -1 Then
                ' A checked row keeps the highlight colours after focus leaves. An unchecked row
                ' shows its own cell colours, so it does not look selected.
                If Me(Me.Row, mRowSelCtlColNum) Then
                    Me.Styles.Highlight.ForeColor = mRowHighlightStyle.ForeColor
                    Me.Styles.Highlight.BackColor = mRowHighlightStyle.BackColor
                Else
                    Me.Styles.Highlight.ForeColor = Me.GetCellStyleDisplay(Me.Row, Me.Col).ForeColor
                    Me.Styles.Highlight.BackColor = Me.GetCellStyleDisplay(Me.Row, Me.Col).BackColor
                End If
            End If
        End If
    End Sub

#End Region
    Protected Overrides Sub OnAfterSelChange(ByVal e As RangeEventArgs)
        If mTraceEnabled Then
            GarreFenDlg.LogMessage("In amsGrid:OnAfterSelChange. RowsSelected=" & Me.Rows.Selected.Count)
        End If
        MyBase.OnAfterSelChange(e)

    End Sub
    Public Function UserChangedRowData(ByVal RowNumber As Integer) As Boolean
        Dim col As Integer
        Dim RetValue As Boolean
        Dim ThisColumn As DraderexGridColumn
        Try
            ' A row outside the data rows resets the edit mode to N and reports no change.
            If (RowNumber < Me.Rows.Fixed OrElse RowNumber >= Me.Rows.Count) Then
                mEditMode = draderexGridEditMode.N
                Return False
            End If
            ' The editor's pending value is copied into the cell first. Otherwise the comparison
            ' below would miss the last typed input.
            If Not mActiveCellEditor Is Nothing Then
                mActiveCellEditor.CopyGridDataToGridCell()
            End If
            RetValue = False
            If Me.Row > mTotalRows + mServerRowToLocalRowAdj Then
                ' We are adding a line.
                For col = Me.Cols.Fixed To Me.Cols.Count - 1
                    ThisColumn = CType(Me.Cols(col).UserData, DraderexGridColumn)
                    ' On an add row, any non-blank cell counts as a change. A Boolean False counts
                    ' as blank.
                    If (Me(RowNumber, col) Is Nothing OrElse Me(RowNumber, col).ToString().Trim.Length = 0) OrElse (Me.Cols(col).DataType.Name = "Boolean" AndAlso Me(RowNumber, col).ToString = "False") Then
                        ' If the type is BOOLean, and false, ignore the false(Null marked as false) since the grid can not represent it as null.
                        ThisColumn.draderexFieldChanged = False
                    Else
                        RetValue = True
                        ThisColumn.draderexFieldChanged = True
                    End If
                Next
            Else
                For col = Me.Cols.Fixed To Me.Cols.Count - 1
                    Dim NewData As String
                    ThisColumn = CType(Me.Cols(col).UserData, DraderexGridColumn)
                    ThisColumn.draderexFieldChanged = False
                    ' Cell user data holds the server's value for that cell. A cell with no user
                    ' data is treated as unchanged, which is why CancelAnyChangesOnRow clears it.
                    If Not Me.GetUserData(RowNumber, col) Is Nothing Then
                        NewData = CStr(Me.GetUserData(RowNumber, col))
                        If ThisColumn.ColType = DraderexGridColumn.ColumnType.NumericControl Then
                            Dim NewDataValue As Double
                            Dim cleanedData As Double
                            ' Non-numeric text compares as 0. Example: a snapshot of "" and a cell
                            ' of "0" count as unchanged.
                            NewData = NewData.Replace("$", "").Replace("%", "")
                            If Not IsNumeric(NewData) Then
                                NewDataValue = 0.0
                            Else
                                NewDataValue = Double.Parse(NewData)
                            End If
                            Dim CellText As String = ""
                            If Not Me(RowNumber, col) Is Nothing Then CellText = Me(RowNumber, col).ToString.Replace("$", "").Replace("%", "")
                            If Not IsNumeric(CellText) Then
                                cleanedData = 0
                            Else
                                cleanedData = Double.Parse(CellText)
                            End If
                            If cleanedData <> NewDataValue Then
                                RetValue = True
                                ThisColumn.draderexFieldChanged = True
                            End If

                        Else
                            If Me(RowNumber, col) <> NewData Then
                                RetValue = True
                                ThisColumn.draderexFieldChanged = True
                            End If
                        End If

                    End If
                Next

            End If

            ' Precedence is: an add row gives A or N, a row awaiting server approval gives C even
            ' with no edits, and any other row gives C or N.
            If Me.Row > mTotalRows + mServerRowToLocalRowAdj Then
                ' Only row additions can be new rows.
                If RetValue Then
                    mEditMode = draderexGridEditMode.A
                Else
                    mEditMode = draderexGridEditMode.N
                End If

            ElseIf mRowNeedingServersApproval <> -1 Then
                ' The server has to approve this row, so it is submitted as a change.
                mEditMode = draderexGridEditMode.C
            ElseIf RetValue Then
                '  The client code is pushing the state of data to effect a change with this
                ' change command.
                mEditMode = draderexGridEditMode.C
            Else
                '  No data has changed. We are just moving on to the next row of data
                ' without modifying anything.
                mEditMode = draderexGridEditMode.N
            End If

        Catch ex As System.Exception
            GarreFenDlg.ShowError("Error in AmsGrid.UserChangedRowData. Row=" & RowNumber & " col=" & col & ".", ex)
        End Try

        ' The return value reflects cell edits only. A row awaiting server approval can return
        ' False while the edit mode is C.
        Return RetValue       ' True, when the user has changed the data in some manner on a addrow, Add a line, or change submission.
    End Function
    Public Sub CancelAnyChangesOnRow(ByVal RowToCancel As Integer)
        Dim col As Integer
        mRestoringRow = True
        For col = Me.Cols.Fixed To Me.Cols.Count - 1
            If Not Me.GetUserData(RowToCancel, col) Is Nothing Then
                Me(RowToCancel, col) = Me.GetUserData(RowToCancel, col)
                ' Remove the user data to represent the idea that the user has canceled
                ' the data change. Then a UserChangedRowData call should return false saying that the
                ' data has not changed.
                Me.SetUserData(RowToCancel, col, Nothing)
            End If
        Next
        mRestoringRow = False
    End Sub
    Protected Overrides Sub OnCellChecked(ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        If mTraceEnabled Then
            GarreFenDlg.LogMessage("In amsGrid:OnCellChecked. RowsSelected=" & Me.Rows.Selected.Count)
        End If
        MyBase.OnCellChecked(e)
        Try
            ' Checks set in bulk from the right-click menu are not reported cell by cell.
            If mCheckingUnCheckingViaRightClickMenu Then
                ' Checking all rows via the right click menu event.
                Exit Sub
            ElseIf mMutiSelectMode <> MutiSelectModes.MutliSelectVisableCheck Then
                Exit Sub ' Mode not supported.

            ElseIf Me.Rows.Selected.Count < 2 Then


                ' Only one line was changed so we have the function of single click.
                If Me.Row = -1 OrElse Me.Col = -1 Then
                    Me.Select(e.Row, e.Col)
                End If
                mUserAction = iDraderexBufferControl.UserAction.SnglClick
                mRowNumberOfUserFocus = e.Row
                ' This records that the click was already reported here while the mouse was still
                ' down.
                If mMouseDown Then
                    mSingleClickWasHandledInOnCellChecked = True
                End If
                RaiseEvent ProcessControl(Me, mUserAction)
            Else
                Dim LastRowUpInTimeButFirstInListSelected As Row
                ' With several rows selected, the mass check is examined only once, when e.Row is
                ' the last entry in Rows.Selected.
                LastRowUpInTimeButFirstInListSelected = Me.Rows.Selected(Me.Rows.Selected.Count - 1)
                If e.Row = LastRowUpInTimeButFirstInListSelected.Index Then
                    mNoOpMassCheckStateChange = False
                    For Each LastRowDownInTimeInListSelected As Row In Me.Rows.Selected

                        ' If any selected row is not fully loaded (2), the requested state is
                        ' saved, a load of the missing rows is started, and the user's click is
                        ' undone below.
                        If mRowLoaded(LastRowDownInTimeInListSelected.Index) <> 2 Then
                            ' A row is missing.
                            mNoOpMassCheckStateChange = True
                            mDeferedRequestedCheckState = Me(e.Row, e.Col) ' The value that was set by the user.


                            StartLoadOfAllMissingGridRows(DeferedGridActionType.MultiLineCheckStateChange, True)
                            Exit For
                        End If
                    Next
                End If

                If mNoOpMassCheckStateChange Then
                    ' The Byte is tested as a Boolean, so any nonzero load state counts here. The
                    ' cell is reset to the server's check state, or to unchecked.
                    If mRowLoaded(e.Row) Then
                        Me(e.Row, e.Col) = ServersCheckState(e.Row)
                    Else
                        Me(e.Row, e.Col) = False
                    End If
                    Exit Sub
                End If

                ' The owning screen is notified only once, when e.Row is the first entry in
                ' Rows.Selected.
                LastRowUpInTimeButFirstInListSelected = Me.Rows.Selected(0)
                If e.Row = LastRowUpInTimeButFirstInListSelected.Index Then
                    mUserAction = iDraderexBufferControl.UserAction.SnglClick
                    mRowNumberOfUserFocus = Me.Row
                    RaiseEvent ProcessControl(Me, mUserAction)
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid:OnCellChecked. e.row, e.col=" & e.Row & ", " & e.Col, ex)
        End Try
    End Sub
    Public Sub AppendAddRow()
        Dim LastRowIndex As Integer
        If Not mDraderexAllowAddNewRows Then Exit Sub

        LastRowIndex = Me.Rows.Count - 1
        ' There is at most one add row, always last, and it is recognised by its UserData being
        ' AddFlagString.
        If (Me.Rows.Count > Me.Rows.Fixed) Then
            If Not Me.Rows(LastRowIndex).UserData Is Nothing AndAlso TypeOf (Me.Rows(LastRowIndex).UserData) Is String AndAlso Me.Rows(LastRowIndex).UserData = AddFlagString Then
                'The last row is already defined as a add row so no more can be added until it is 
                ' renabled.
                Exit Sub
            End If
        End If
        Me.Rows.Count += 1
        LastRowIndex += 1
        If Me.Cols.Fixed = 1 Then
            Me(LastRowIndex, 0) = "Add"  ' Causes the grid to be like the row header on the left if Fixed = 1.
        End If
        Me.Rows(LastRowIndex).UserData = AddFlagString

        ' When the new row lands just below the visible area, the grid scrolls so that it becomes
        ' visible.
        If LastRowIndex = Me.BottomRow + 1 Then
            Me.TopRow += 2
        End If

    End Sub

    Public Function RemoveAnyAbandonAddRow() As Boolean

        ' There could be a abandoned add row, now gone, to adjust the selection row in the grid.
        Try
            ' The function returns False unless a row was actually removed.
            If mDraderexAllowAddNewRows Then
                If mRowNumberOfUserFocus > TotalRows + mServerRowToLocalRowAdj Then ' If we were editing a add row....
                    ' This flag makes OnBeforeRowColChange exit early while RemoveItem moves the
                    ' cursor, so the removal does not trigger a save of its own.
                    mRemovingAbandonAddRow = True
                    ' The last row is never removed because it is the add row itself. A row that
                    ' holds any user-entered value is also kept.
                    If TotalRows > 0 AndAlso mRowNumberOfUserFocus <> Me.Rows.Count - 1 AndAlso Not UserChangedRowData(mRowNumberOfUserFocus) Then
                        ClearGridErrors()
                        Me.RemoveItem(mRowNumberOfUserFocus)
                        AppendAddRow() ' One must be in the grid or no more adds can occur.

                        RemoveAnyAbandonAddRow = True
                    End If
                    mRemovingAbandonAddRow = False
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid:RemoveAnyAbandonAddRow", ex)
        End Try

    End Function

#Region "Multi Select code block"
    ' SetRowSelection modifies the mRowSelCtlColNum check box state to follow the selected state of the row,
    ' and sets the row style to mRowHighlightStyle when the row is selected.

    Private Sub SetRowSelection(ByVal RowToChange As Integer, ByVal NewSelectedState As Boolean)
        Dim CurrentSelectState As Boolean
        Try
            ' The check column is the record of selection. When it already holds the requested
            ' state nothing is done, which keeps mRowsSelected matched to the checked rows.
            CurrentSelectState = Me(RowToChange, mRowSelCtlColNum) ' Get current state so decision can be made
            If CurrentSelectState <> NewSelectedState Then
                Dim ThisRow As Row
                ThisRow = Me.Rows(RowToChange)
                Dim CurrentStyle As CellStyle
                CurrentStyle = ThisRow.Style
                If NewSelectedState Then
                    If Not CurrentStyle Is Nothing Then
                        ' The row's bold, underline, italic and fore colour are kept. Only the
                        ' back colour changes to the highlight colour.
                        ThisRow.Style = GetDraderexStyle(CurrentStyle.Font.Bold, CurrentStyle.Font.Underline, CurrentStyle.Font.Italic, CurrentStyle.ForeColor.Name, mRowHighlightStyle.BackColor.Name)
                    Else
                        ThisRow.Style = mRowHighlightStyle
                    End If
                    mRowsSelected += 1
                Else
                    If Not CurrentStyle Is Nothing Then
                        ' This is a reference test, so only rows that were given
                        ' mRowHighlightStyle itself lose their style entirely.
                        If CurrentStyle Is mRowHighlightStyle Then
                            ThisRow.Style = Nothing
                        Else
                            ThisRow.Style = GetDraderexStyle(CurrentStyle.Font.Bold, CurrentStyle.Font.Underline, CurrentStyle.Font.Italic, CurrentStyle.ForeColor.Name, "")
                        End If
                    End If
                    mRowsSelected -= 1
                End If
                Me(RowToChange, mRowSelCtlColNum) = NewSelectedState
                ' RowNumOfPriorSelection is updated only when a row's state actually changed.
                RowNumOfPriorSelection = RowToChange
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsGrid:SetRowSelection", ex)
        End Try
    End Sub


#End Region
End Class

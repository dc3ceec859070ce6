Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports SoltaVel.DraderexGridColumn
Imports Draderex.Utils
Imports C1.C1Report
Imports System.IO


Partial Public Class draderexGrid
    Inherits C1FlexGrid
    ' Quick search of draderexGrid shows the members that are defined in each partial of draderexGrid
    '----------------------------------------------------------------
    'draderexGrid definition in draderexGrid.vb
    '----------------------------------------------------------------

#Region "draderexGrid Private Member Variables Not Exposed at Runtime or Run-time or Design time "

    ' Declaration of Private member variables accessible only within this class file


#End Region

#Region "draderexGrid Publically exposed Properties, Methods & their supporting private member variables"

    Public mTraceEnabled As Boolean

    Private mFreezingColumns As Boolean
    Private mGridLayoutChanged As Boolean
    Private HyperlinkCursorIsOver As Hyperlink
    ''' <summary>
    ''' Set when a checkbox click has already raised the single click, so OnClick skips it once and
    ''' clears the flag.
    ''' </summary>
    Private mSingleClickWasHandledInOnCellChecked As Boolean
    Private mMouseDown As Boolean
    Private mMouseDownEndedInMouseClick As Boolean
    ''' <summary>
    ''' Saved on mouse down and read by OnClick and OnDoubleClick. Those handlers go by where the
    ''' button went down, not where it came up.
    ''' </summary>
    Private mMouseDownHitTest As HitTestInfo
    Public pf As Progress

    Public mGridRowSelectionOption As GridRowSelectionOptions


    ' this is used for remembering when the user is dragging
    ' the mouse through records and selecting or deselecting them

    ' this is used for remembering when the prior row selected
    ' so that when shift-clicking multiple rows can be selected
    Private RowNumOfPriorSelection As Integer

    Public mServerHasEnabledGrid As Boolean

    ''' <summary>
    ''' Added to a server row count to get the last grid row, e.g. TotalRows 200 with an adjustment
    ''' of 1 gives a last grid row of 201.
    ''' </summary>
    Public mServerRowToLocalRowAdj As Integer

#End Region

#Region "Publically Exposed Methods"

    Public Sub ShowProgress(ByVal minimumVal As Integer, _
                            ByVal maximumVal As Integer, _
                           Optional ByVal Message As String = "")

        Try
            pf = New Progress()

            pf.cmdCancel.Enabled = True
            ' Need to allow a progress dialog 
            ' that the user can cancel to perform
            ' a different terminating action
            ' when a user asks to cancel.
            ' Trap for a cancel request...
            AddHandler pf.ProgressCancelled, AddressOf ProgressCancelled

            ' 
            ' Set the progress bar
            ' minimum and maximum and what is shown
            ' in the Dialog 
            Dim ParentForm As Form

            ' Find the Form that contains the control with the current focus.
            ParentForm = cUtils.FindControlsParentForm(Me)

            ' With no parent form the dialog is created but never shown. UpdateProgressBar still
            ' writes to it.
            If Not ParentForm Is Nothing Then
                ' Owned by the parent form, so it stays above that form.
                ParentForm.AddOwnedForm(pf)
                ' Set the Minimum and Maximum values and show it.
                pf.pb1.Minimum = minimumVal
                pf.pb1.Maximum = maximumVal
                pf.Show()

                ' Center form on middle of grid 
                ' to avoid covering data needed
                ' while loading. 
                Dim u As New cUtils
                u.CenterFormOnControl(pf, Me)
                '      
                If Message.Length > 0 Then
                    pf.lblStatus.Text = Message
                End If
                ' Paints the dialog now rather than waiting for the message loop.
                pf.Refresh()
            End If
        Catch exgn As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:ShowProgress", exgn)

        Finally


        End Try

    End Sub

    Public Sub UpdateProgressBar(ByVal percentDone As Integer)
        Dim ex As ArgumentOutOfRangeException
        Try
            ' Validate the passed argument
            If percentDone < pf.pb1.Minimum Or percentDone > pf.pb1.Maximum Then
                ex = New ArgumentOutOfRangeException("Minimum or Maximum", "Value must be > " & pf.pb1.Minimum & " or < " & pf.pb1.Maximum)
                Throw ex
            End If
            ' Update the display, passed value must be within range.
            pf.pb1.Value = percentDone
        Catch exgn As System.Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:UpdateProgressBar", exgn)
        Finally

        End Try

    End Sub
#End Region

#Region "C1Flex Overridden Functions"

    Protected Overrides Sub OnBeforeResizeColumn(e As C1.Win.C1FlexGrid.RowColEventArgs)
        MyBase.OnBeforeResizeColumn(e)
    End Sub

    Protected Overrides Sub OnBeforeScroll(ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        Try
            If mFreezingColumns = True Then
                ' Scrolling is cancelled while columns are being frozen.
                e.Cancel = True
            End If
            MyBase.OnBeforeScroll(e)
            ' Rows arriving from the server can scroll the grid. Requesting more during that
            ' update would start a second round trip.
            If mDoingRoundTrip Then
                ' Data is being updated from the server, so 
                ' don't ask for more data. 
                Exit Sub
            End If

            RequestRowsIfNeeded(e)

        Catch exgn As System.Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:OnBeforeScroll", exgn)
        End Try
    End Sub

    Private Sub RequestRowsIfNeeded(ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        Try
            cUtils.UpdateLastUserActiveDateAndTime()

            Dim TopRow As Integer
            Dim BottomRow As Integer
            Dim FirstNeededToLoad As Integer, LastNeededToLoad As Integer
            Dim RowsToLoad As Object

            ' Nothing to fetch when the new top is inside the fixed rows, the top row did not
            ' change (a horizontal scroll), or there are no rows.
            If e.NewRange.r1 < Me.Rows.Fixed OrElse e.NewRange.r1 = e.OldRange.r1 OrElse TotalRows < 1 Then
                Exit Sub
            End If


            ' Only one server request may be in flight. While data is loading or the server has
            ' disabled the grid, scrolling asks for nothing.
            If Me.mDoingRoundTrip OrElse mServerHasEnabledGrid = False OrElse Me.LoadingData = True Then
                ' Waiting for data to load or already loaded data
                Exit Sub

            End If

            ' Determine the rows to load based on the top row and the    NumberOfRowsToGetPerRequest Number 
            ' opject property that only the programmer can set. Force loading of a minimum of 50 rows.         
            Dim NumberOfDescreteRows As Integer = Me.BottomRow - Me.TopRow + 1
            Dim ScrollingDown As Boolean
            ' Worked example, scrolling down with 20 visible rows and a new bottom of 120:
            ' BottomRow 120, TopRow 120 - 20 + 1 = 101, so the window spans 20 rows.
            If e.NewRange.r1 < e.OldRange.r1 Then
                ' scrolling up
                ScrollingDown = False
                TopRow = e.NewRange.r1
                BottomRow = TopRow + NumberOfDescreteRows - 1
            Else
                ' scrolling down
                ScrollingDown = True
                BottomRow = e.NewRange.r2

                TopRow = BottomRow - NumberOfDescreteRows + 1
            End If

            If TopRow < Me.Rows.Fixed Then
                TopRow = Me.Rows.Fixed
            End If
            If BottomRow > TotalRows + Me.mServerRowToLocalRowAdj Then
                BottomRow = Me.TotalRows + Me.mServerRowToLocalRowAdj
            End If

            ' Three times the window is looked at ahead of it, e.g. (120 - 101) * 3 = 57, so rows
            ' up to 177 (capped at the last row) are checked for gaps.
            RowsToLoad = (BottomRow - TopRow) * 3
            ' The True branch handles downward scrolling. It searches forward from TopRow for the
            ' first unloaded row.
            If ScrollingDown = True Then
                LastNeededToLoad = CInt(BottomRow + RowsToLoad)
                If LastNeededToLoad > Me.TotalRows + mServerRowToLocalRowAdj Then
                    LastNeededToLoad = Me.TotalRows + mServerRowToLocalRowAdj
                End If
                Dim i As Integer
                For i = TopRow To LastNeededToLoad

                    ' The first unloaded row becomes the start of the request. Rows after it are
                    ' fetched whether or not they are loaded.
                    If Me.mRowLoaded(i) = 0 Then
                        ' Found the first row that needs loading,
                        ' start loading from here
                        Exit For
                    End If
                Next i

                ' Downward scrolling; there is data need above     
                If i > LastNeededToLoad Then
                    ' All of the rows that we need to load have already
                    Exit Sub
                End If
                FirstNeededToLoad = i

                ' The request runs one batch from the first gap, e.g. gap at 130 with a batch of
                ' 50 gives rows 130 to 179, capped at the last row.
                LastNeededToLoad = i + mNumberOfRowsToGetPerRequest - 1
                If LastNeededToLoad > Me.TotalRows + Me.mServerRowToLocalRowAdj Then
                    LastNeededToLoad = Me.TotalRows + mServerRowToLocalRowAdj
                End If
            Else
                ' Upward scrolling;
                FirstNeededToLoad = TopRow - (Me.mNumberOfRowsToGetPerRequest * 2) - 3
                ' The search reaches back twice the batch size plus 3 rows above TopRow, e.g.
                ' TopRow 140 with a batch of 50 gives 37. It is clamped to the first data row.
                If FirstNeededToLoad < Me.Rows.Fixed Then
                    FirstNeededToLoad = Me.Rows.Fixed
                End If
                Dim i As Integer

                ' Walks upward from the bottom of the window so the gap nearest the visible rows
                ' ends the request.
                For i = BottomRow To FirstNeededToLoad Step -1

                    If Me.mRowLoaded(i) = 0 Then
                        ' Found the first row that needs loading,
                        ' start loading from here
                        Exit For
                    End If

                Next i
                ' Downward scrolling; there is no data need above     
                If i < FirstNeededToLoad Then
                    ' All of the rows that we need to load have already
                    Exit Sub
                End If

                LastNeededToLoad = i

                ' The request ends at the gap and reaches back batch + 1 rows, e.g. gap 120 with
                ' batch 50 gives 69 to 120. The start is clamped to the first data row.
                FirstNeededToLoad = i - Me.mNumberOfRowsToGetPerRequest - 1
                If FirstNeededToLoad < Me.Rows.Fixed Then
                    FirstNeededToLoad = Me.Rows.Fixed
                End If


            End If

            ' The size of this request becomes the batch size for the next call. It is floored at
            ' the default so small scrolls do not hit the server each time.
            mNumberOfRowsToGetPerRequest = (LastNeededToLoad - FirstNeededToLoad) + 1
            If mNumberOfRowsToGetPerRequest < draderexGrid.DefaultNumberOfRowsToGetPerRequest Then

                ' Give a little positive buffer so don't go to the server every time the user
                ' scrolls up or down one line
                mNumberOfRowsToGetPerRequest = draderexGrid.DefaultNumberOfRowsToGetPerRequest

            End If
            ' Load the rows
            GetGridRows(FirstNeededToLoad, LastNeededToLoad)


        Catch exgn As System.Exception
            GarreFenDlg.ShowError("An exception occurred in CallRequestRowsBecauseOfScrolling.", exgn)
        End Try

    End Sub

    Protected Overrides Sub OnAfterScroll(ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        Try
            MyBase.OnAfterScroll(e)
            ' The open cell editor is repositioned on every scroll, horizontal ones included,
            ' before the check for a changed top row.
            If Not mActiveCellEditor Is Nothing Then
                mActiveCellEditor.UpdatePosition()
            End If
            ' Sort arrows are only redrawn when the top row changed.
            If e.NewRange.r1 = e.OldRange.r1 Then
                Exit Sub
            End If
            If draderexSortOrder <> C1.Win.C1FlexGrid.SortFlags.None AndAlso Me.AllowSorting <> C1.Win.C1FlexGrid.AllowSortingEnum.None Then
                ' This keeps the sort arrows visible when you scroll
                ' around in the grid
                Me.ShowSortPosition = CType(3, C1.Win.C1FlexGrid.ShowSortPositionEnum)
                Me.ShowSortAt(draderexSortOrder, Me.GetColumnNumberByColServerSequence(draderexPrimarySortCol))

            Else
                Me.ShowSortPosition = C1.Win.C1FlexGrid.ShowSortPositionEnum.None
            End If

        Catch exgn As System.Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:OnAfterScroll", exgn)

        Finally
        End Try
    End Sub

    Protected Overrides Sub OnMouseWheel(e As System.Windows.Forms.MouseEventArgs)
        Try
            ' MyBase.OnMouseWheel is never called. The base wheel scrolling is replaced by one row
            ' per notch whatever the size of Delta.
            If My.Computer.Keyboard.CtrlKeyDown Then
                ' With Ctrl held down the wheel changes the size of the font
                If e.Delta < 0 Then
                    ' Make the grid font bigger
                    If mAutoAdjustGrid Then
                        If Common.StdGridFontIndex < Common.GridFontList.Count - 1 Then
                            Common.StdGridFontIndex += 1
                            UserSettingsSavedInDatabaseOnServer.UserSettings.SizeOfStandardAutoSizeGridFont = Common.GetPercentScreenHeightBasedOnGridFontIndex(Common.StdGridFontIndex)
                        End If
                    Else
                        ' Without auto adjust, the font change goes to this grid directly. With
                        ' auto adjust, the shared font index and saved user setting change
                        ' instead.
                        Me.ChangeGridFontSize(False)
                    End If
                Else
                    If mAutoAdjustGrid Then
                        If Common.StdGridFontIndex > 0 Then
                            Common.StdGridFontIndex -= 1
                            UserSettingsSavedInDatabaseOnServer.UserSettings.SizeOfStandardAutoSizeGridFont = Common.GetPercentScreenHeightBasedOnGridFontIndex(Common.StdGridFontIndex)
                        End If
                    Else
                        Me.ChangeGridFontSize(True)
                    End If
                End If
            Else
                If e.Delta < 0 Then
                    Me.TopRow += 1
                Else
                    Me.TopRow -= 1
                End If
            End If

        Catch exgn As Exception
            GarreFenDlg.ShowError("Error in draderexGrid:OnMouseWheel", exgn)
        End Try
    End Sub

    Protected Overrides Sub OnMouseMove(e As System.Windows.Forms.MouseEventArgs)
        Dim g As System.Drawing.SizeF
        Try
            MyBase.OnMouseMove(e)
            Dim HitTestInfo As HitTestInfo = Me.HitTest(e.X, e.Y)

            ' With Spill merging, long text already shows in neighbouring cells, so no tooltip is
            ' set.
            If Not mToolTip Is Nothing AndAlso Me.AllowMerging <> C1.Win.C1FlexGrid.AllowMergingEnum.Spill Then
                Dim CellText As String = ""
                If HitTestInfo.Type = HitTestTypeEnum.Cell Then
                    If Not Me(HitTestInfo.Row, HitTestInfo.Column) Is Nothing Then
                        CellText = Me(HitTestInfo.Row, HitTestInfo.Column).ToString
                        If CellText Is Nothing Then CellText = ""
                        If CellText.Length > 0 Then
                            Using eGraphics As Object = Me.CreateGraphics
                                g = eGraphics.measurestring(CellText, Me.Font)
                                ' Text that fits in its column and ends inside the client area
                                ' gets no tooltip, so tooltips only appear for truncated cells.
                                If g.Width < Me.Cols(HitTestInfo.Column).Width AndAlso _
                                    Me.GetCellRect(0, HitTestInfo.Column).Left + g.Width < Me.ClientRectangle.Width Then
                                    CellText = ""
                                End If
                            End Using
                        End If
                    End If
                End If
                ' Get the Tooltip text for the control
                Dim oldToolTip As String = mToolTip.GetToolTip(Me)
                ' If the ToolTip has already been set to the correct text, there's
                ' no need to set it to the same string again.
                If oldToolTip Is Nothing Then oldToolTip = ""
                ' The tooltip is only set when the text changes. This avoids resetting it on every
                ' mouse move.
                If oldToolTip <> CellText Then
                    Try
                        mToolTip.SetToolTip(Me, CellText)
                    Catch

                    End Try
                End If
            End If

            'region Hyperlink
            If Me.mHasHyperlink = True Then

                If HitTestInfo.Type = HitTestTypeEnum.Cell AndAlso HitTestInfo.Row >= Me.Rows.Fixed AndAlso HitTestInfo.Column >= Me.Cols.Fixed Then
                    ' if mouse is over a cell, look in it and the next cell to the right for a ahyperlink
                    Dim Crsr As Cursor
                    Dim TxtWidth As Integer
                    Crsr = Cursors.Default
                    HyperlinkCursorIsOver = Nothing
                    If HitTestInfo.Type = HitTestTypeEnum.Cell Then

                        ' this is looping from the left to the right side of the grid search for a Hyperlink
                        For i As Integer = Me.Cols.Fixed To HitTestInfo.Column
                            If TypeOf Me(HitTestInfo.Row, i) Is Hyperlink Then
                                Dim curHyperlink As Hyperlink = CType(Me(HitTestInfo.Row, i), Hyperlink)
                                If curHyperlink.Link.Length > 0 Then
                                    Dim r As Rectangle = Me.GetCellRect(HitTestInfo.Row, i, False)
                                    Using eGraphics As Object = Me.CreateGraphics
                                        g = eGraphics.MeasureString(curHyperlink.ToString, Me.Font)
                                    End Using
                                    TxtWidth = CInt(g.Width)

                                    ' The hand cursor only shows over the link text itself,
                                    ' measured from the cell's left edge, not over the empty part
                                    ' of the cell.
                                    If e.X >= r.Left AndAlso e.X <= r.Left + TxtWidth Then
                                        Crsr = Cursors.Hand
                                        HyperlinkCursorIsOver = curHyperlink
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                    If Me.Cursor <> Crsr Then
                        Me.Cursor = Crsr
                    End If
                Else
                    ' Only a hand cursor set here is reset, so other cursors shown outside data
                    ' cells are left alone.
                    If Me.Cursor = Cursors.Hand Then
                        Me.Cursor = Cursors.Default
                    End If
                End If
            End If

        Catch exgn As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:OnMouseMove", exgn)
        End Try
    End Sub

    Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
        If mTraceEnabled Then
            GarreFenDlg.LogMessage("In draderexGrid:OnMouseDown. RowsSelected=" & Me.Rows.Selected.Count & " HitTest.Type=" & Me.HitTest.Type.ToString)
        End If
        ' These flags are set before the enabled check so they always reflect the latest press.
        mMouseDown = True
        mMouseDownEndedInMouseClick = False
        ' With the grid disabled by the server, the base handler is skipped, so the press does not
        ' change selection. mMouseDownHitTest keeps its prior value.
        If mServerHasEnabledGrid = False Then
            Exit Sub
        End If
        MyBase.OnMouseDown(e)
        Try
            cUtils.UpdateLastUserActiveDateAndTime()
            mMouseDownHitTest = HitTest(e.X, e.Y)

            Select Case mMouseDownHitTest.Type
                Case HitTestTypeEnum.None, CType(2, HitTestTypeEnum), CType(3, HitTestTypeEnum), CType(4, HitTestTypeEnum), CType(7, HitTestTypeEnum)

                Case Else
                    If mMouseDownHitTest.Column = -1 OrElse mMouseDownHitTest.Row < Me.Rows.Fixed Then
                        ' in row or column header
                    Else
                        If e.Button = Windows.Forms.MouseButtons.Left Then
                            Dim NewSel As Integer
                            ' A left click in the single fixed column moves to the next column and
                            ' starts editing when changes are allowed. If there is no next column,
                            ' it only selects the first scrollable column. The Return skips
                            ' multi-select and hyperlink handling.
                            If (mMouseDownHitTest.Column = 0 AndAlso Me.Cols.Fixed = 1) Then
                                NewSel = Me.FindNextColumn(0)
                                If NewSel > Me.Cols.Count - 1 Then
                                    NewSel = Me.Cols.Fixed
                                    Me.Select(mMouseDownHitTest.Row, NewSel)
                                Else
                                    Me.Select(mMouseDownHitTest.Row, NewSel)
                                    If mAllowsDataChanges Then
                                        Me.StartEditing()
                                    End If

                                End If
                                Return
                            End If
                            If mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck Then
                                If mMouseDownHitTest.Type = HitTestTypeEnum.Cell Then
                                    ' Shift-click acts like dragging with the mouse button down,
                                    ' so we select or unselect the record as for the first row
                                    ' up to the last row
                                    If My.Computer.Keyboard.ShiftKeyDown Then
                                        Dim NewValue As Boolean
                                        Dim SelectedRow As Integer
                                        SelectedRow = RowNumOfPriorSelection
                                        NewValue = CBool(Me(mMouseDownHitTest.Row, mRowSelCtlColNum))
                                        ' Shift-click sets every row from the prior selection to
                                        ' the clicked one, in either direction, to the opposite of
                                        ' the clicked row's current check value.
                                        For i As Integer = SelectedRow To mMouseDownHitTest.Row Step If(SelectedRow > mMouseDownHitTest.Row, -1, 1)
                                            Me.SetRowSelection(i, Not NewValue)
                                        Next
                                    Else
                                        ' A plain click toggles the row. The resulting state
                                        ' decides whether a later drag selects or unselects rows.
                                        Me.SetRowSelection(mMouseDownHitTest.Row, CBool(Not Me(mMouseDownHitTest.Row, mRowSelCtlColNum)))

                                        ' set currentselectingstate which is
                                        ' to be used whe the user starts draggingt the mouse through the rows
                                        If CBool(Me(mMouseDownHitTest.Row, mRowSelCtlColNum)) Then
                                            Me.CurrentSelectingState = SelectingState.Selecting
                                        Else
                                            Me.CurrentSelectingState = SelectingState.UnSelecting
                                        End If
                                    End If

                                End If
                            End If


                            Try
                                ' Opens the link found by OnMouseMove only while the hand cursor
                                ' shows. Exit Sub stops any further handling of that press.
                                If mHasHyperlink AndAlso Me.Cursor Is Cursors.Hand AndAlso Not HyperlinkCursorIsOver Is Nothing Then
                                    If mMouseDownHitTest.Type = HitTestTypeEnum.Cell Then
                                        If HyperlinkCursorIsOver.Link.Length = 0 Then
                                            DevExpress.XtraEditors.XtraMessageBox.Show("The URL link is missing for " & HyperlinkCursorIsOver.LinkText, _
                                                                          "URL Missing", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Else
                                            HyperlinkCursorIsOver.Activate()
                                        End If

                                    End If
                                    Exit Sub
                                End If

                            Catch exinv As System.Exception
                                DevExpress.XtraEditors.XtraMessageBox.Show("The request to open the hyperlink failed. There may be an issue with the web browser on your workstation." & vbCrLf _
                                                                           & "The error that occurred is: " & exinv.Message, _
                                                                           "Could not open hyperlink", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                            End Try

                        Else

                            ' Right Button clicked handled in OnClick so to avoid a double call to ProcessControlEvent

                        End If
                    End If


            End Select
        Catch exgn As System.Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:OnMouseDown", exgn)

        Finally

        End Try

    End Sub

    Protected Overrides Sub OnClick(e As System.EventArgs)
        Dim m As System.Windows.Forms.MouseEventArgs

        Try
            If mTraceEnabled Then
                GarreFenDlg.LogMessage("In draderexGrid:OnClick. RowsSelected=" & Me.Rows.Selected.Count)
            End If

            ' Set before the base handler so code it triggers sees the press ended in a click.
            mMouseDownEndedInMouseClick = True
            MyBase.OnClick(e)

            If mServerHasEnabledGrid = False Then
                Exit Sub
            End If

            ' Exclude the hit test types that are not processed as clicks
            Select Case mMouseDownHitTest.Type
                Case HitTestTypeEnum.None, CType(2, HitTestTypeEnum), CType(3, HitTestTypeEnum), CType(4, HitTestTypeEnum), CType(7, HitTestTypeEnum)

                    Exit Sub

                Case Else

            End Select

            If mGridRowSelectionOption = GridRowSelectionOptions.NoRowSelect Then
                ' The grid is not set to select anything, so ignore the mouse down
                ' Should never happen
                Exit Sub
            End If

            If mMouseDownHitTest.Row < Me.Rows.Fixed OrElse mMouseDownHitTest.Column = -1 Then
                ' in row or column header
                ' Mouse moved to a header node before the mouse moved
                ' This should not happen.
                Exit Sub
            End If

            ' With a visible check column, no click is sent while several rows are selected or
            ' when only Ctrl or only Shift is held.
            If mMutiSelectMode = MutiSelectModes.MutliSelectVisableCheck Then
                ' When multiple rows can be selected with the a checkbox column,
                ' clicking on any single area shouldn't raise the click event.
                If Me.Rows.Selected.Count > 1 Then
                    Exit Sub
                End If
                If Control.ModifierKeys = Keys.Control OrElse Control.ModifierKeys = Keys.Shift Then
                    Exit Sub
                End If
            End If

            ' Single-row mode moves Row and RowSel to the clicked row first, so the server sees
            ' the row actually clicked.
            If mGridRowSelectionOption = GridRowSelectionOptions.SingleRowSelect AndAlso _
                mMouseDownHitTest.Type = HitTestTypeEnum.Cell Then
                m = CType(e, System.Windows.Forms.MouseEventArgs)
                Dim h As HitTestInfo = Me.HitTest(m.X, m.Y)
                If h.Row >= Me.Rows.Fixed AndAlso Me.Row <> h.Row Then Me.Row = h.Row
                If Me.RowSel <> Me.Row Then Me.RowSel = Me.Row
            End If

            If mSendOnSingleClick = False Then
                ' IF no action on a single click, this is a NoOp.
                Exit Sub
            End If
            If mSingleClickWasHandledInOnCellChecked Then
                ' This section of code is here so that for checkbox
                ' columns, the single click event that is raised
                ' when the user clicks on a checkbox, is not
                ' duplicated, because it is raised in Both the 
                ' OnCellChecked event and the OnClick event.
                mSingleClickWasHandledInOnCellChecked = False
            Else
                If mSendOnDoubleClick Then
                    ' Deal with the single click
                    If mSendOnSingleClick AndAlso Not clickTimer Is Nothing AndAlso Not clickTimer.Enabled Then
                        clickTimer.Start()
                    End If
                Else
                    ' Without double-click handling, the single click is raised at once.
                    mUserAction = iDraderexBufferControl.UserAction.SnglClick
                    RaiseEvent ProcessControl(Me, mUserAction)
                End If
            End If

        Catch exgn As System.Exception
            GarreFenDlg.ShowError("An error occurred in OnClick.", exgn)

        Finally

        End Try

    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        Dim m As System.Windows.Forms.MouseEventArgs
        Dim h As HitTestInfo

        Try
            If mTraceEnabled Then
                GarreFenDlg.LogMessage("In draderexGrid:OnDoubleClick. RowsSelected=" & Me.Rows.Selected.Count)
            End If
            ' Stops a pending single click from the first press of this double click.
            clickTimer.Stop()

            Select Case mMouseDownHitTest.Type
                ' This is the switch that excludes processing of clicks that are
                ' not processed as double clicks.
                Case HitTestTypeEnum.None, CType(2, HitTestTypeEnum), CType(4, HitTestTypeEnum), CType(7, HitTestTypeEnum)

                    Exit Sub
                Case CType(3, HitTestTypeEnum)
                    ' For this hit type a double click auto-sizes the column instead of being sent
                    ' to the server. After a width change either all columns are re-sized or the
                    ' layout is saved and flagged as changed.
                    If Me.AllowMerging <> C1.Win.C1FlexGrid.AllowMergingEnum.Spill OrElse Me.Cols(Me.HitTest.Column).Style.Trimming <> Drawing.StringTrimming.None Then
                        If AutoSetColumnWidth(mMouseDownHitTest.Column) Then
                            If Me.mAutoAdjustGrid AndAlso Me.Rows.Count > 0 AndAlso Me.Cols.Count > 0 Then
                                ' The user resized a column and all others
                                ' will automatically be resized           
                                AutoSizeGridColumns(True)
                            Else
                                'The user  moved a column or changed a column width                 
                                SetFixedRowHeight()
                                SaveGridLayout("", True)
                                mGridLayoutChanged = True
                            End If
                        End If
                    End If

                    Exit Sub
                Case Else

            End Select


            ' The row is synced to the clicked row before the base handler and ProcessControl run.
            If mGridRowSelectionOption = GridRowSelectionOptions.SingleRowSelect AndAlso mMouseDownHitTest.Type = HitTestTypeEnum.Cell Then
                m = CType(e, System.Windows.Forms.MouseEventArgs)
                h = Me.HitTest(m.X, m.Y)
                If h.Row >= Me.Rows.Fixed AndAlso Me.Row <> h.Row Then Me.Row = h.Row
                If Me.RowSel <> Me.Row Then Me.RowSel = Me.Row
            End If

            MyBase.OnDoubleClick(e)

            If mServerHasEnabledGrid = False Then
                ' Should NOT HAPPEN
                Exit Sub
            End If
            If mGridRowSelectionOption = GridRowSelectionOptions.NoRowSelect Then
                ' The grid is not set to select anything, so ignore the mouse down
                ' Should never happen
                Exit Sub
            End If
            If mSendOnDoubleClick Then
                If mMouseDownHitTest.Type = HitTestTypeEnum.Cell AndAlso mMouseDownHitTest.Row >= Me.Rows.Fixed AndAlso mMouseDownHitTest.Column >= Me.Cols.Fixed Then
                    ' No rows means nothing to open, so no event is raised.
                    If TotalRows <= 0 Then
                        ' Nothing to open, a cell clicked on is not a data row.
                        ' data is being retrieved.
                        Exit Sub
                    End If

                    ' The RowSel must be >=the number of fixed rows if
                    ' the the record was not clicked in the fixe section.
                    If Me.RowSel >= Me.Rows.Fixed Then
                        ' User clicked an actual table row
                        mUserAction = iDraderexBufferControl.UserAction.DblClick
                        RaiseEvent ProcessControl(Me, mUserAction)
                    End If
                End If
            End If


        Catch exgn As System.Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:OnDoubleClick", exgn)

        Finally

        End Try

    End Sub


#End Region


End Class

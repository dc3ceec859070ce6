' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid.C1FlexGrid): mouse and
' keyboard handling, the cell editor, check boxes and the clipboard.
Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid

        Private mEditor As Control
        Private mEditRow As Integer = -1
        Private mEditCol As Integer = -1
        Private mFinishing As Boolean
        Private mMouseMode As MouseMode = MouseMode.None
        Private mDragIndex As Integer = -1
        Private mDragStart As Point
        Private mDragMoved As Boolean
        Private mSearchText As String = ""
        Private mSearchTime As DateTime

        Private Enum MouseMode
            None
            Selecting
            ResizeCol
            HeaderDown
            DragCol
            FreezeCol
            FreezeRow
        End Enum

#Region "Editing"
        ' The editors take Enter, Escape and the arrow keys themselves (and Tab when the grid moves
        ' with it), so KeyDownEdit sees them instead of the form.
        Private Class EditorTextBox
            Inherits TextBox
            Friend Grid As C1FlexGrid
            Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
                Return IsEditorKey(Grid, keyData) OrElse MyBase.IsInputKey(keyData)
            End Function
        End Class

        Private Class EditorComboBox
            Inherits ComboBox
            Friend Grid As C1FlexGrid
            Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
                Return IsEditorKey(Grid, keyData) OrElse MyBase.IsInputKey(keyData)
            End Function
        End Class

        Private Shared Function IsEditorKey(ByVal grid As C1FlexGrid, ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Enter, Keys.Escape, Keys.Up, Keys.Down : Return (keyData And Keys.Alt) = 0
                Case Keys.Tab : Return grid.mKeyActionTab <> KeyActionEnum.None AndAlso (keyData And (Keys.Control Or Keys.Alt)) = 0
            End Select
            Return False
        End Function

        Private Function CanEdit(ByVal row As Integer, ByVal col As Integer) As Boolean
            If Not CheckCell(row, col) OrElse row < mRows.Fixed OrElse col < mCols.Fixed Then Return False
            Return mAllowEditing AndAlso mCols.mItems(col).AllowEditing AndAlso mRows.mItems(row).AllowEditing
        End Function

        ''' <summary>Starts editing the current cell.</summary>
        Public Function StartEditing() As Boolean
            Return BeginEdit(mRow, mCol, Nothing)
        End Function

        ''' <summary>Moves to the cell and opens its editor: a list for ComboList/DataMap columns, else a
        ''' text box. Returns False when the cell cannot be edited or StartEdit cancelled.</summary>
        Public Function StartEditing(ByVal row As Integer, ByVal col As Integer) As Boolean
            Return BeginEdit(row, col, Nothing)
        End Function

        Private Function BeginEdit(ByVal row As Integer, ByVal col As Integer, ByVal firstChar As String) As Boolean
            If Not CanEdit(row, col) OrElse IsCheckCell(row, col) Then Return False
            If mEditor IsNot Nothing Then
                If mEditRow = row AndAlso mEditCol = col Then Return True
                If Not FinishEditing(False) Then Return False
            End If
            If row <> mRow OrElse col <> mCol Then
                If Not SelectCore(row, col, row, col, True) Then Return False
            Else
                ShowCell(row, col)
            End If
            Dim se As New RowColEventArgs(row, col)
            OnStartEdit(se)
            If se.Cancel Then Return False
            Dim column As Column = mCols.mItems(col)
            Dim value As Object = GetData(row, col)
            Dim st As CellStyle = ComposeStyle(row, col, False, False)
            Dim items As New List(Of String)
            Dim editable As Boolean = True
            If column.DataMap IsNot Nothing Then
                For Each v As Object In column.DataMap.Values
                    items.Add(If(v Is Nothing, "", v.ToString()))
                Next
                editable = False
            ElseIf column.ComboList.Length > 0 AndAlso column.ComboList <> "..." Then
                editable = column.ComboList.StartsWith("|")
                For Each s As String In column.ComboList.Split("|"c)
                    If s.Length > 0 Then items.Add(s)
                Next
            End If
            Dim ed As Control
            If items.Count > 0 Then
                Dim cb As New EditorComboBox With {.Grid = Me}
                cb.DropDownStyle = If(editable, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
                cb.Items.AddRange(items.ToArray())
                Dim shown As String = If(column.DataMap IsNot Nothing, GetDataDisplay(row, col), If(value Is Nothing, "", value.ToString()))
                Dim idx As Integer = items.IndexOf(shown)
                If idx >= 0 Then
                    cb.SelectedIndex = idx
                ElseIf editable Then
                    cb.Text = shown
                End If
                AddHandler cb.DropDownClosed, Sub(s, a) If mEditor IsNot Nothing Then OnComboCloseUp(New RowColEventArgs(mEditRow, mEditCol))
                AddHandler cb.SelectedIndexChanged, AddressOf Editor_TextChanged
                ed = cb
            Else
                Dim tb As New EditorTextBox With {.Grid = Me}
                tb.BorderStyle = System.Windows.Forms.BorderStyle.None
                tb.Multiline = st.WordWrap
                tb.Text = If(firstChar, If(value Is Nothing, "", value.ToString()))
                Select Case TextFlags(st, IsNumericCell(row, col)) And (TextFormatFlags.HorizontalCenter Or TextFormatFlags.Right)
                    Case TextFormatFlags.HorizontalCenter : tb.TextAlign = HorizontalAlignment.Center
                    Case TextFormatFlags.Right : tb.TextAlign = HorizontalAlignment.Right
                End Select
                ed = tb
            End If
            ed.Font = st.Font
            ed.BackColor = st.BackColor
            ed.ForeColor = st.ForeColor
            mEditRow = row
            mEditCol = col
            mEditor = ed
            Dim b As Rectangle = CellBounds(row, col)
            Dim btn As Rectangle = ButtonRect(row, col, b)
            If Not btn.IsEmpty AndAlso TypeOf ed Is TextBox Then b.Width = btn.Left - b.Left
            If TypeOf ed Is TextBox AndAlso Not CType(ed, TextBox).Multiline Then
                Dim h As Integer = ed.PreferredSize.Height
                ed.SetBounds(b.Left + 2, b.Top + Math.Max(0, (b.Height - h) \ 2), Math.Max(1, b.Width - 3), Math.Max(1, Math.Min(b.Height - 1, h)))
            Else
                ed.SetBounds(b.Left, b.Top, Math.Max(1, b.Width - 1), Math.Max(1, b.Height - 1))
            End If
            AddHandler ed.KeyDown, AddressOf Editor_KeyDown
            AddHandler ed.KeyPress, AddressOf Editor_KeyPress
            AddHandler ed.TextChanged, AddressOf Editor_TextChanged
            AddHandler ed.Leave, AddressOf Editor_Leave
            Controls.Add(ed)
            ed.BringToFront()
            ed.Focus()
            If TypeOf ed Is TextBox Then
                Dim tb As TextBox = CType(ed, TextBox)
                If firstChar IsNot Nothing Then tb.SelectionStart = tb.Text.Length Else tb.SelectAll()
            End If
            Invalidate()
            Return True
        End Function

        ''' <summary>Ends editing; with cancel the cell keeps its old value, else it takes the editor's
        ''' (refused, with the editor left open and False returned, when it does not fit the column's
        ''' DataType). AfterEdit follows a kept value.</summary>
        Public Function FinishEditing(ByVal cancel As Boolean) As Boolean
            If mEditor Is Nothing OrElse mFinishing Then Return True
            mFinishing = True
            Try
                Dim row As Integer = mEditRow, col As Integer = mEditCol
                Dim keep As Boolean = Not cancel AndAlso CheckCell(row, col)
                If keep Then
                    Dim value As Object = EditorValue(col)
                    Dim old As Object = GetData(row, col)
                    If Not String.Equals(If(old Is Nothing, Nothing, old.ToString()), If(value Is Nothing, Nothing, value.ToString())) Then
                        If Not SetData(row, col, value) Then Return False
                    End If
                End If
                Dim ed As Control = mEditor
                Dim hadFocus As Boolean = ed.ContainsFocus
                mEditor = Nothing
                mEditRow = -1 : mEditCol = -1
                RemoveHandler ed.Leave, AddressOf Editor_Leave
                Controls.Remove(ed)
                ed.Dispose()
                If hadFocus AndAlso CanFocus Then Focus()
                Invalidate()
                If keep Then OnAfterEdit(New RowColEventArgs(row, col))
                Return True
            Finally
                mFinishing = False
            End Try
        End Function

        ' The editor's text as the value to store (through the DataMap back to its key).
        Private Function EditorValue(ByVal col As Integer) As Object
            Dim text As String = mEditor.Text
            Dim map As IDictionary = mCols.mItems(col).DataMap
            If map IsNot Nothing Then
                For Each de As DictionaryEntry In map
                    If String.Equals(If(de.Value Is Nothing, "", de.Value.ToString()), text) Then Return de.Key
                Next
            End If
            Return If(text.Length = 0, Nothing, text)
        End Function

        Private Sub Editor_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If mEditor IsNot Nothing Then OnChangeEdit(EventArgs.Empty)
        End Sub

        Private Sub Editor_Leave(ByVal sender As Object, ByVal e As EventArgs)
            FinishEditing(False)
        End Sub

        Private Sub Editor_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            If mEditor Is Nothing Then Exit Sub
            Dim ke As New KeyPressEditEventArgs(mEditCol, e.KeyChar)
            OnKeyPressEdit(ke)
            If ke.Handled Then
                e.Handled = True
            ElseIf ke.KeyChar <> e.KeyChar Then
                e.KeyChar = ke.KeyChar
            End If
            If e.KeyChar = ControlChars.Cr OrElse e.KeyChar = ControlChars.Tab OrElse e.KeyChar = ChrW(27) Then e.Handled = True
        End Sub

        Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If mEditor Is Nothing Then Exit Sub
            Dim ke As New KeyEditEventArgs(mEditRow, mEditCol, e.KeyData)
            OnKeyDownEdit(ke)
            If ke.Handled Then
                e.Handled = True
                Exit Sub
            End If
            Dim dropped As Boolean = TypeOf mEditor Is ComboBox AndAlso CType(mEditor, ComboBox).DroppedDown
            Select Case e.KeyCode
                Case Keys.Escape
                    e.Handled = True
                    FinishEditing(True)
                Case Keys.Enter
                    If dropped Then Exit Sub
                    e.Handled = True
                    If FinishEditing(False) Then DoKeyAction(mKeyActionEnter, False)
                Case Keys.Tab
                    e.Handled = True
                    If FinishEditing(False) Then
                        If mKeyActionTab = KeyActionEnum.None Then
                            If Parent IsNot Nothing Then Parent.SelectNextControl(Me, Not e.Shift, True, True, True)
                        Else
                            DoKeyAction(mKeyActionTab, e.Shift)
                        End If
                    End If
                Case Keys.Up, Keys.Down
                    If TypeOf mEditor Is ComboBox OrElse CType(mEditor, TextBox).Multiline Then Exit Sub
                    e.Handled = True
                    If FinishEditing(False) Then MoveCursor(If(e.KeyCode = Keys.Up, -1, 1), 0, False)
            End Select
        End Sub
#End Region

#Region "Check boxes"
        ' Flips a check box cell, and with MultiCheck the boxes of the other selected rows too.
        Private Sub ToggleCheck(ByVal row As Integer, ByVal col As Integer)
            If Not CanEdit(row, col) Then Exit Sub
            Dim newValue As Boolean = Not IsChecked(row, col)
            Dim targets As New List(Of Integer) From {row}
            If (mEditOptions And EditFlags.MultiCheck) <> 0 Then
                If mSelectionMode = SelectionModeEnum.ListBox Then
                    If mRows.mItems(row).Selected Then
                        For Each rw As Row In mRows.Selected
                            If Not targets.Contains(rw.Index) Then targets.Add(rw.Index)
                        Next
                    End If
                ElseIf Selection.ContainsRow(row) Then
                    For r As Integer = Math.Max(mRows.Fixed, Selection.r1) To Selection.r2
                        If Not targets.Contains(r) Then targets.Add(r)
                    Next
                End If
            End If
            For Each r As Integer In targets
                If CanEdit(r, col) AndAlso IsChecked(r, col) <> newValue Then
                    SetData(r, col, newValue)
                    OnCellChecked(New RowColEventArgs(r, col))
                End If
            Next
        End Sub
#End Region

#Region "Mouse"
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If CanFocus AndAlso Not ContainsFocus Then Focus()
            Dim h As HitTestInfo = HitTest(e.X, e.Y)
            mDragStart = e.Location
            mDragMoved = False
            If e.Button = MouseButtons.Left Then
                Select Case h.Type
                    Case HitTestTypeEnum.ColumnResize
                        Dim ea As New RowColEventArgs(-1, h.Column)
                        OnBeforeResizeColumn(ea)
                        If Not ea.Cancel Then
                            FinishEditing(False)
                            mMouseMode = MouseMode.ResizeCol : mDragIndex = h.Column
                        End If
                    Case HitTestTypeEnum.ColumnFreeze
                        mMouseMode = MouseMode.FreezeCol
                    Case HitTestTypeEnum.RowFreeze
                        mMouseMode = MouseMode.FreezeRow
                    Case HitTestTypeEnum.ColumnHeader
                        mMouseMode = MouseMode.HeaderDown : mDragIndex = h.Column
                    Case HitTestTypeEnum.RowHeader
                        If mSelectionMode = SelectionModeEnum.ListBox Then ListBoxClick(h.Row)
                        SelectCore(h.Row, Math.Max(mCols.Fixed, Math.Min(If(mCol < 0, mCols.Fixed, mCol), mCols.Count - 1)), h.Row, mCols.Count - 1, True)
                        mMouseMode = MouseMode.Selecting
                    Case HitTestTypeEnum.Cell
                        If mSelectionMode = SelectionModeEnum.ListBox Then ListBoxClick(h.Row)
                        Dim extend As Boolean = (Control.ModifierKeys And Keys.Shift) <> 0 AndAlso mRow >= 0 AndAlso
                                                mSelectionMode <> SelectionModeEnum.Cell AndAlso mSelectionMode <> SelectionModeEnum.Row
                        If extend Then
                            SelectCore(mRow, mCol, h.Row, h.Column, True)
                        Else
                            SelectCore(h.Row, h.Column, h.Row, h.Column, True)
                        End If
                        If mRow = h.Row AndAlso mCol = h.Column Then
                            Dim b As Rectangle = CellBounds(h.Row, h.Column)
                            If IsCheckCell(h.Row, h.Column) AndAlso CheckRect(b).Contains(e.Location) Then
                                ToggleCheck(h.Row, h.Column)
                            ElseIf ButtonRect(h.Row, h.Column, b).Contains(e.Location) Then
                                If mCols.mItems(h.Column).ComboList = "..." Then
                                    OnCellButtonClick(New RowColEventArgs(h.Row, h.Column))
                                ElseIf BeginEdit(h.Row, h.Column, Nothing) AndAlso TypeOf mEditor Is ComboBox Then
                                    CType(mEditor, ComboBox).DroppedDown = True
                                End If
                            End If
                        End If
                        mMouseMode = MouseMode.Selecting
                End Select
            End If
            MyBase.OnMouseDown(e)
        End Sub

        ' ListBox mode: a click picks one row, Ctrl+click toggles one, Shift+click adds a run.
        Private Sub ListBoxClick(ByVal row As Integer)
            If row < mRows.Fixed Then Exit Sub
            Dim mods As Keys = Control.ModifierKeys
            If (mods And Keys.Control) <> 0 Then
                mRows.mItems(row).Selected = Not mRows.mItems(row).Selected
                Exit Sub
            End If
            If (mods And Keys.Shift) <> 0 AndAlso mRow >= mRows.Fixed Then
                For r As Integer = Math.Min(mRow, row) To Math.Max(mRow, row)
                    mRows.mItems(r).SetSelectedQuiet(True)
                Next
            Else
                For Each r As Row In mRows.mItems
                    r.SetSelectedQuiet(False)
                Next
                mRows.mItems(row).SetSelectedQuiet(True)
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If Math.Abs(e.X - mDragStart.X) > 3 OrElse Math.Abs(e.Y - mDragStart.Y) > 3 Then mDragMoved = True
            Select Case mMouseMode
                Case MouseMode.ResizeCol
                    mCols.mItems(mDragIndex).Width = mCols.ClampSize(e.X - ColBounds(mDragIndex).Left)
                Case MouseMode.HeaderDown
                    If mDragMoved AndAlso mAllowDragging = AllowDraggingEnum.Columns AndAlso mDragIndex >= mCols.Fixed AndAlso mCols.mItems(mDragIndex).AllowDragging Then
                        mMouseMode = MouseMode.DragCol
                        Cursor = Cursors.SizeWE
                    End If
                Case MouseMode.Selecting
                    If e.Button = MouseButtons.Left AndAlso mDragMoved AndAlso mRow >= 0 AndAlso
                            mSelectionMode <> SelectionModeEnum.Cell AndAlso mSelectionMode <> SelectionModeEnum.Row Then
                        Dim h As HitTestInfo = HitTest(e.X, e.Y)
                        Dim r As Integer = h.Row, c As Integer = h.Column
                        Dim view As Rectangle = ViewRect()
                        If e.Y >= view.Bottom Then r = Math.Min(mRows.Count - 1, BottomRow + 1)
                        If e.Y < view.Top + FixedHeight() AndAlso TopRow > mRows.Fixed + mRows.Frozen Then r = TopRow - 1
                        If c < 0 Then c = mColSel
                        If r >= mRows.Fixed AndAlso c >= mCols.Fixed Then
                            If mSelectionMode = SelectionModeEnum.ListBox Then
                                For i As Integer = Math.Min(mRow, r) To Math.Max(mRow, r)
                                    mRows.mItems(i).SetSelectedQuiet(True)
                                Next
                            End If
                            SelectCore(mRow, mCol, r, c, False)
                            ShowCell(r, c)
                        End If
                    End If
                Case MouseMode.None
                    Select Case HitTest(e.X, e.Y).Type
                        Case HitTestTypeEnum.ColumnResize, HitTestTypeEnum.ColumnFreeze : Cursor = Cursors.VSplit
                        Case HitTestTypeEnum.RowFreeze : Cursor = Cursors.HSplit
                        Case Else : If Cursor Is Cursors.VSplit OrElse Cursor Is Cursors.HSplit Then Cursor = Cursors.Default
                    End Select
            End Select
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            Dim mode As MouseMode = mMouseMode
            mMouseMode = MouseMode.None
            Select Case mode
                Case MouseMode.ResizeCol
                    OnAfterResizeColumn(New RowColEventArgs(-1, mDragIndex))
                Case MouseMode.DragCol
                    Cursor = Cursors.Default
                    Dim target As Integer = ColAtX(e.X)
                    If e.X >= ViewRect().Right Then target = mCols.Count - 1
                    If target >= mCols.Fixed AndAlso target <> mDragIndex Then
                        mCols.Move(mDragIndex, target)
                        OnAfterDragColumn(New DragRowColEventArgs(mDragIndex, target))
                    End If
                Case MouseMode.HeaderDown
                    Dim h As HitTestInfo = HitTest(e.X, e.Y)
                    If e.Button = MouseButtons.Left AndAlso h.Type = HitTestTypeEnum.ColumnHeader AndAlso h.Column = mDragIndex AndAlso
                            mAllowSorting <> AllowSortingEnum.None Then
                        SortByUser(mDragIndex)
                    End If
                Case MouseMode.FreezeCol
                    Dim c As Integer = ColAtX(e.X)
                    If c >= mCols.Fixed Then
                        Dim ea As New RowColEventArgs(-1, c)
                        OnBeforeFreezeColumn(ea)
                        If Not ea.Cancel Then
                            mCols.Frozen = c - mCols.Fixed
                            OnAfterFreezeColumn(New RowColEventArgs(-1, c))
                        End If
                    End If
                Case MouseMode.FreezeRow
                    Dim r As Integer = RowAtY(e.Y)
                    If r >= mRows.Fixed Then
                        mRows.Frozen = r - mRows.Fixed
                        OnAfterFreezeRow(New RowColEventArgs(r, -1))
                    End If
            End Select
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            Dim p As Point = PointToClient(Control.MousePosition)
            Dim h As HitTestInfo = HitTest(p.X, p.Y)
            If h.Type = HitTestTypeEnum.Cell AndAlso h.Row = mRow AndAlso h.Column = mCol Then BeginEdit(h.Row, h.Column, Nothing)
            MyBase.OnDoubleClick(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Dim notches As Integer = e.Delta \ 120
            If notches = 0 Then notches = Math.Sign(e.Delta)
            If mVScroll.Visible Then
                ScrollTo(mScrollRowPos - notches * SystemInformation.MouseWheelScrollLines, mScrollX)
            ElseIf mHScroll.Visible Then
                ScrollTo(mScrollRowPos, mScrollX - notches * 40)
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub
#End Region

#Region "Keyboard"
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End, Keys.Enter
                    Return True
                Case Keys.Tab
                    Return mKeyActionTab <> KeyActionEnum.None AndAlso (keyData And (Keys.Control Or Keys.Alt)) = 0
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ' Moves the cursor by rows and columns, skipping hidden ones; with extend the selection grows.
        Private Sub MoveCursor(ByVal dRow As Integer, ByVal dCol As Integer, ByVal extend As Boolean)
            If mRows.Count <= mRows.Fixed OrElse mCols.Count <= mCols.Fixed Then Exit Sub
            Dim r As Integer = If(extend, mRowSel, mRow), c As Integer = If(extend, mColSel, mCol)
            If r < mRows.Fixed Then r = mRows.Fixed - 1 : If dRow = 0 Then dRow = 1
            If c < mCols.Fixed Then c = mCols.Fixed - 1 : If dCol = 0 Then dCol = 1
            r = StepIndex(r, dRow, mRows.Fixed, mRows.Count, True)
            c = StepIndex(c, dCol, mCols.Fixed, mCols.Count, False)
            If r < mRows.Fixed OrElse c < mCols.Fixed Then Exit Sub
            If extend AndAlso mSelectionMode <> SelectionModeEnum.Cell AndAlso mSelectionMode <> SelectionModeEnum.Row Then
                SelectCore(mRow, mCol, r, c, False)
                ShowCell(r, c)
            Else
                SelectCore(r, c, r, c, True)
                If mSelectionMode = SelectionModeEnum.ListBox AndAlso dRow <> 0 AndAlso mRow = r Then ListBoxClick(r)
            End If
        End Sub

        ' The index delta shown rows/columns away from start (as far as it gets within first..count-1).
        Private Function StepIndex(ByVal start As Integer, ByVal delta As Integer, ByVal first As Integer, ByVal count As Integer, ByVal rows As Boolean) As Integer
            Dim result As Integer = start
            Dim i As Integer = start
            Dim remaining As Integer = Math.Abs(delta)
            While remaining > 0
                i += Math.Sign(delta)
                If i < first OrElse i >= count Then Exit While
                If If(rows, mRows.mItems(i).HeightDisplay, mCols.mItems(i).WidthDisplay) > 0 Then
                    result = i
                    remaining -= 1
                End If
            End While
            Return result
        End Function

        Private Sub DoKeyAction(ByVal action As KeyActionEnum, ByVal back As Boolean)
            Select Case action
                Case KeyActionEnum.MoveDown
                    If mAllowAddNew AndAlso Not back AndAlso mRow = mRows.Count - 1 Then AddNewRow() Else MoveCursor(If(back, -1, 1), 0, False)
                Case KeyActionEnum.MoveAcross
                    Dim lastCol As Integer = StepIndex(mCols.Count, -1, mCols.Fixed, mCols.Count, False)
                    Dim firstCol As Integer = StepIndex(mCols.Fixed - 1, 1, mCols.Fixed, mCols.Count, False)
                    If Not back AndAlso mCol >= lastCol Then
                        If mRow < mRows.Count - 1 Then SelectCore(StepIndex(mRow, 1, mRows.Fixed, mRows.Count, True), firstCol, -1, -1, True)
                    ElseIf back AndAlso mCol <= firstCol Then
                        If mRow > mRows.Fixed Then SelectCore(StepIndex(mRow, -1, mRows.Fixed, mRows.Count, True), lastCol, -1, -1, True)
                    Else
                        MoveCursor(0, If(back, -1, 1), False)
                    End If
            End Select
        End Sub

        Private Sub AddNewRow()
            Dim r As Row = mRows.Add()
            SelectCore(r.Index, Math.Max(mCols.Fixed, mCol), -1, -1, True)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse mEditor IsNot Nothing Then Exit Sub
            Dim page As Integer = Math.Max(1, BottomRow - TopRow)
            Select Case e.KeyCode
                Case Keys.Up : MoveCursor(-1, 0, e.Shift) : e.Handled = True
                Case Keys.Down
                    If mAllowAddNew AndAlso mRow = mRows.Count - 1 AndAlso Not e.Shift Then AddNewRow() Else MoveCursor(1, 0, e.Shift)
                    e.Handled = True
                Case Keys.Left : MoveCursor(0, -1, e.Shift) : e.Handled = True
                Case Keys.Right : MoveCursor(0, 1, e.Shift) : e.Handled = True
                Case Keys.PageUp : MoveCursor(-page, 0, e.Shift) : e.Handled = True
                Case Keys.PageDown : MoveCursor(page, 0, e.Shift) : e.Handled = True
                Case Keys.Home
                    MoveCursor(If(e.Control, -mRows.Count, 0), -mCols.Count, e.Shift) : e.Handled = True
                Case Keys.End
                    MoveCursor(If(e.Control, mRows.Count, 0), mCols.Count, e.Shift) : e.Handled = True
                Case Keys.Enter
                    DoKeyAction(mKeyActionEnter, e.Shift) : e.Handled = True
                Case Keys.Tab
                    If mKeyActionTab <> KeyActionEnum.None Then DoKeyAction(mKeyActionTab, e.Shift) : e.Handled = True
                Case Keys.F2
                    If BeginEdit(mRow, mCol, Nothing) Then e.Handled = True
                Case Keys.Space
                    If mRow >= 0 AndAlso mCol >= 0 AndAlso IsCheckCell(mRow, mCol) Then ToggleCheck(mRow, mCol) : e.Handled = True
                Case Keys.Delete
                    If mAllowDelete AndAlso DeleteSelectedRows() Then
                        e.Handled = True
                    ElseIf mAutoClipboard AndAlso mAllowEditing Then
                        ClearSelection() : e.Handled = True
                    End If
                Case Keys.C, Keys.Insert
                    If mAutoClipboard AndAlso e.Control Then CopyToClipboard() : e.Handled = True
                    If mAutoClipboard AndAlso e.KeyCode = Keys.Insert AndAlso e.Shift Then PasteFromClipboard() : e.Handled = True
                Case Keys.V
                    If mAutoClipboard AndAlso e.Control Then PasteFromClipboard() : e.Handled = True
                Case Keys.X
                    If mAutoClipboard AndAlso e.Control AndAlso mAllowEditing Then CopyToClipboard() : ClearSelection() : e.Handled = True
            End Select
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse mEditor IsNot Nothing OrElse Char.IsControl(e.KeyChar) OrElse mRow < 0 OrElse mCol < 0 Then Exit Sub
            If e.KeyChar = " "c AndAlso IsCheckCell(mRow, mCol) Then Exit Sub
            If CanEdit(mRow, mCol) AndAlso Not IsCheckCell(mRow, mCol) Then
                Dim column As Column = mCols.mItems(mCol)
                Dim typed As String = If(column.DataMap Is Nothing AndAlso column.ComboList.Length = 0, e.KeyChar.ToString(), Nothing)
                If BeginEdit(mRow, mCol, typed) Then e.Handled = True
            ElseIf mAutoSearch = AutoSearchEnum.FromTop Then
                If (DateTime.Now - mSearchTime).TotalSeconds > 1.5 Then mSearchText = ""
                mSearchTime = DateTime.Now
                mSearchText &= e.KeyChar
                For r As Integer = mRows.Fixed To mRows.Count - 1
                    If GetDataDisplay(r, mCol).StartsWith(mSearchText, StringComparison.CurrentCultureIgnoreCase) Then
                        SelectCore(r, mCol, r, mCol, True)
                        Exit For
                    End If
                Next
                e.Handled = True
            End If
        End Sub

        ' Delete key with AllowDelete: removes the selected rows, each after BeforeDeleteRow.
        Private Function DeleteSelectedRows() As Boolean
            Dim targets As New List(Of Row)
            If mSelectionMode = SelectionModeEnum.ListBox Then
                For Each r As Row In mRows.Selected
                    targets.Add(r)
                Next
            ElseIf mRow >= mRows.Fixed AndAlso (mSelectionMode = SelectionModeEnum.Row OrElse
                    (Selection.LeftCol <= mCols.Fixed AndAlso Selection.RightCol >= mCols.Count - 1)) Then
                For r As Integer = Selection.TopRow To Selection.BottomRow
                    targets.Add(mRows.mItems(r))
                Next
            End If
            If targets.Count = 0 Then Return False
            For Each rw As Row In targets
                If rw.Index < mRows.Fixed Then Continue For
                Dim ea As New RowColEventArgs(rw.Index, -1)
                OnBeforeDeleteRow(ea)
                If Not ea.Cancel AndAlso rw.Index >= 0 Then mRows.Remove(rw.Index)
            Next
            Return True
        End Function

        Private Sub ClearSelection()
            Dim sel As CellRange = Selection
            If Not sel.IsValid Then Exit Sub
            For r As Integer = Math.Max(mRows.Fixed, sel.TopRow) To sel.BottomRow
                For c As Integer = Math.Max(mCols.Fixed, sel.LeftCol) To sel.RightCol
                    If CanEdit(r, c) Then SetData(r, c, Nothing)
                Next
            Next
        End Sub

        ' The selection as shown (whole rows in Row and ListBox modes) as tab/CR LF text.
        Private Sub CopyToClipboard()
            If mClipboardCopyMode = ClipboardCopyModeEnum.None OrElse mRow < 0 Then Exit Sub
            Dim sel As CellRange = Selection
            Dim rows As New List(Of Integer), cols As New List(Of Integer)
            If mSelectionMode = SelectionModeEnum.ListBox AndAlso mRows.Selected.Count > 0 Then
                For Each rw As Row In mRows.Selected
                    rows.Add(rw.Index)
                Next
            Else
                For r As Integer = sel.TopRow To sel.BottomRow
                    If mRows.mItems(r).HeightDisplay > 0 Then rows.Add(r)
                Next
            End If
            Dim c1 As Integer = sel.LeftCol, c2 As Integer = sel.RightCol
            If mSelectionMode = SelectionModeEnum.Row OrElse mSelectionMode = SelectionModeEnum.ListBox Then c1 = mCols.Fixed : c2 = mCols.Count - 1
            For c As Integer = c1 To c2
                If mCols.mItems(c).WidthDisplay > 0 Then cols.Add(c)
            Next
            Dim sb As New System.Text.StringBuilder
            For i As Integer = 0 To rows.Count - 1
                If i > 0 Then sb.Append(vbCrLf)
                For j As Integer = 0 To cols.Count - 1
                    If j > 0 Then sb.Append(vbTab)
                    sb.Append(GetDataDisplay(rows(i), cols(j)))
                Next
            Next
            If sb.Length > 0 Then Clipboard.SetText(sb.ToString())
        End Sub

        Private Sub PasteFromClipboard()
            If Not mAllowEditing OrElse mRow < mRows.Fixed OrElse mCol < mCols.Fixed OrElse Not Clipboard.ContainsText() Then Exit Sub
            Clip = Clipboard.GetText()
        End Sub
#End Region

    End Class

End Namespace

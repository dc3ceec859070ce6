' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid.C1FlexGrid): layout,
' scrolling, hit testing and painting of the cells.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid

        Private mVScroll As VScrollBar
        Private mHScroll As HScrollBar
        Private mRowTops() As Integer = {0}
        Private mColLefts() As Integer = {0}
        Private mLayoutDirty As Boolean = True
        Private ReadOnly mScrollRows As New List(Of Integer)   ' shown scrollable rows, top to bottom
        Private mScrollRowPos As Integer                       ' index into mScrollRows of the top row
        Private mScrollX As Integer                            ' pixels scrolled to the right
        Private mInScrollUpdate As Boolean

#Region "Scroll bars"
        ' The scroll bars are child controls that survive Controls.Clear (the grid's users clear the
        ' controls they host in it, such as cell editors).
        Private Class GridControlCollection
            Inherits Control.ControlCollection
            Private ReadOnly mGrid As C1FlexGrid
            Public Sub New(ByVal owner As C1FlexGrid)
                MyBase.New(owner)
                mGrid = owner
            End Sub
            Public Overrides Sub Clear()
                MyBase.Clear()
                mGrid.AddScrollBars()
            End Sub
        End Class

        Protected Overrides Function CreateControlsInstance() As Control.ControlCollection
            Return New GridControlCollection(Me)
        End Function

        Private Sub InitScrollBars()
            mVScroll = New VScrollBar With {.Visible = False, .TabStop = False, .Cursor = Cursors.Default}
            mHScroll = New HScrollBar With {.Visible = False, .TabStop = False, .Cursor = Cursors.Default}
            AddHandler mVScroll.ValueChanged, Sub(s, e) If Not mInScrollUpdate Then ScrollTo(mVScroll.Value, mScrollX)
            AddHandler mHScroll.ValueChanged, Sub(s, e) If Not mInScrollUpdate Then ScrollTo(mScrollRowPos, mHScroll.Value)
            AddScrollBars()
        End Sub

        Private Sub AddScrollBars()
            If mVScroll Is Nothing Then Exit Sub
            If Not Controls.Contains(mVScroll) Then Controls.Add(mVScroll)
            If Not Controls.Contains(mHScroll) Then Controls.Add(mHScroll)
        End Sub

        ''' <summary>Which scroll bars are showing now.</summary>
        <Browsable(False)>
        Public ReadOnly Property ScrollBarsVisible() As ScrollBars
            Get
                Dim r As ScrollBars = ScrollBars.None
                If mVScroll.Visible Then r = r Or ScrollBars.Vertical
                If mHScroll.Visible Then r = r Or ScrollBars.Horizontal
                Return r
            End Get
        End Property
#End Region

#Region "Layout"
        Friend Sub LayoutChanged()
            mLayoutDirty = True
            If mInitializing OrElse Not mRedraw Then Exit Sub
            UpdateScrollBars()
            Invalidate()
        End Sub

        Private Sub EnsureLayout()
            If Not mLayoutDirty Then Exit Sub
            mLayoutDirty = False
            Dim n As Integer = mRows.Count
            If mRowTops.Length <> n + 1 Then ReDim mRowTops(n)
            Dim y As Integer = 0
            For i As Integer = 0 To n - 1
                mRowTops(i) = y
                y += mRows.mItems(i).HeightDisplay
            Next
            mRowTops(n) = y
            Dim m As Integer = mCols.Count
            If mColLefts.Length <> m + 1 Then ReDim mColLefts(m)
            Dim x As Integer = 0
            For i As Integer = 0 To m - 1
                mColLefts(i) = x
                x += mCols.mItems(i).WidthDisplay
            Next
            mColLefts(m) = x
            mScrollRows.Clear()
            For i As Integer = mRows.Fixed + mRows.Frozen To n - 1
                If mRowTops(i + 1) > mRowTops(i) Then mScrollRows.Add(i)
            Next
            If mScrollRowPos >= mScrollRows.Count Then mScrollRowPos = Math.Max(0, mScrollRows.Count - 1)
        End Sub

        Friend Function RowTop(ByVal index As Integer) As Integer
            EnsureLayout()
            Return mRowTops(Math.Max(0, Math.Min(index, mRows.Count)))
        End Function

        Friend Function ColLeft(ByVal index As Integer) As Integer
            EnsureLayout()
            Return mColLefts(Math.Max(0, Math.Min(index, mCols.Count)))
        End Function

        ' The part of the control the cells are drawn in (inside the border, beside the scroll bars).
        Private Function ViewRect() As Rectangle
            Dim r As Rectangle = ClientRectangle
            Dim b As Integer = BorderWidth()
            r.Inflate(-b, -b)
            If mVScroll.Visible Then r.Width -= mVScroll.Width
            If mHScroll.Visible Then r.Height -= mHScroll.Height
            Return New Rectangle(r.Left, r.Top, Math.Max(0, r.Width), Math.Max(0, r.Height))
        End Function

        Private Function BorderWidth() As Integer
            Select Case mBorderStyle
                Case Util.BaseControls.BorderStyleEnum.None : Return 0
                Case Util.BaseControls.BorderStyleEnum.Fixed3D : Return 2
                Case Else : Return 1
            End Select
        End Function

        Private Function FixedHeight() As Integer
            Return RowTop(mRows.Fixed + mRows.Frozen)
        End Function

        Private Function FixedWidth() As Integer
            Return ColLeft(mCols.Fixed + mCols.Frozen)
        End Function

        Private Function ScrollY() As Integer
            EnsureLayout()
            If mScrollRows.Count = 0 Then Return 0
            Return mRowTops(mScrollRows(mScrollRowPos)) - FixedHeight()
        End Function

        ' Number of scrollable rows, from list position pos on, that fit whole in the given height.
        Private Function RowsFitting(ByVal pos As Integer, ByVal height As Integer) As Integer
            Dim used As Integer = 0, n As Integer = 0
            For i As Integer = pos To mScrollRows.Count - 1
                Dim h As Integer = mRows.mItems(mScrollRows(i)).HeightDisplay
                If used + h > height Then Exit For
                used += h
                n += 1
            Next
            Return n
        End Function

        ' The smallest top position that still fills the view down to the last row.
        Private Function MaxTopPos(ByVal height As Integer) As Integer
            Dim used As Integer = 0
            For i As Integer = mScrollRows.Count - 1 To 0 Step -1
                used += mRows.mItems(mScrollRows(i)).HeightDisplay
                If used > height Then Return Math.Min(mScrollRows.Count - 1, i + 1)
            Next
            Return 0
        End Function

        ' Shows the scroll bars the content needs; the vertical one counts rows, the horizontal one pixels.
        Private Sub UpdateScrollBars()
            If mVScroll Is Nothing OrElse mInScrollUpdate Then Exit Sub
            mInScrollUpdate = True
            Try
                EnsureLayout()
                Dim client As Rectangle = ClientRectangle
                Dim b As Integer = BorderWidth()
                client.Inflate(-b, -b)
                Dim totalH As Integer = mRowTops(mRows.Count)
                Dim totalW As Integer = mColLefts(mCols.Count)
                Dim needV As Boolean = False, needH As Boolean = False
                For pass As Integer = 0 To 1
                    needV = totalH > client.Height - If(needH, SystemInformation.HorizontalScrollBarHeight, 0)
                    needH = totalW > client.Width - If(needV, SystemInformation.VerticalScrollBarWidth, 0)
                Next
                mVScroll.Visible = needV
                mHScroll.Visible = needH
                Dim view As Rectangle = ViewRect()
                mVScroll.SetBounds(view.Right, view.Top, SystemInformation.VerticalScrollBarWidth, view.Height)
                mHScroll.SetBounds(view.Left, view.Bottom, view.Width, SystemInformation.HorizontalScrollBarHeight)
                Dim scrollH As Integer = Math.Max(0, view.Height - FixedHeight())
                Dim maxPos As Integer = MaxTopPos(scrollH)
                If mScrollRowPos > maxPos Then mScrollRowPos = maxPos
                If needV Then
                    Dim page As Integer = Math.Max(1, RowsFitting(mScrollRowPos, scrollH))
                    mVScroll.Minimum = 0
                    mVScroll.LargeChange = page
                    mVScroll.SmallChange = 1
                    mVScroll.Maximum = Math.Max(0, maxPos + page - 1)
                    mVScroll.Value = Math.Max(0, Math.Min(mScrollRowPos, maxPos))
                End If
                Dim scrollW As Integer = Math.Max(0, totalW - FixedWidth())
                Dim viewW As Integer = Math.Max(1, view.Width - FixedWidth())
                If mScrollX > Math.Max(0, scrollW - viewW) Then mScrollX = Math.Max(0, scrollW - viewW)
                If needH Then
                    mHScroll.Minimum = 0
                    mHScroll.LargeChange = viewW
                    mHScroll.SmallChange = 20
                    mHScroll.Maximum = Math.Max(0, scrollW - 1)
                    mHScroll.Value = Math.Max(0, Math.Min(mScrollX, Math.Max(0, scrollW - viewW)))
                End If
            Finally
                mInScrollUpdate = False
            End Try
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            UpdateScrollBars()
            Invalidate()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            LayoutChanged()
        End Sub

        Private Function VisibleRange() As CellRange
            Return New CellRange(Me, TopRow, LeftCol, BottomRow, RightCol)
        End Function

        ' Scrolls to a top-row position and a horizontal offset, raising Before/AfterScroll.
        Private Sub ScrollTo(ByVal rowPos As Integer, ByVal x As Integer)
            EnsureLayout()
            Dim view As Rectangle = ViewRect()
            rowPos = Math.Max(0, Math.Min(rowPos, MaxTopPos(Math.Max(0, view.Height - FixedHeight()))))
            Dim maxX As Integer = Math.Max(0, mColLefts(mCols.Count) - FixedWidth() - Math.Max(1, view.Width - FixedWidth()))
            x = Math.Max(0, Math.Min(x, maxX))
            If rowPos = mScrollRowPos AndAlso x = mScrollX Then
                UpdateScrollBars()
                Exit Sub
            End If
            Dim oldRange As CellRange = VisibleRange()
            Dim oldPos As Integer = mScrollRowPos, oldX As Integer = mScrollX
            mScrollRowPos = rowPos : mScrollX = x
            Dim newRange As CellRange = VisibleRange()
            mScrollRowPos = oldPos : mScrollX = oldX
            Dim e As New RangeEventArgs(oldRange, newRange)
            OnBeforeScroll(e)
            If e.Cancel Then
                UpdateScrollBars()
                Exit Sub
            End If
            FinishEditing(False)
            mScrollRowPos = rowPos : mScrollX = x
            UpdateScrollBars()
            Invalidate()
            OnAfterScroll(New RangeEventArgs(oldRange, VisibleRange()))
        End Sub

        ''' <summary>The scrollable row at the top of the view; setting it scrolls.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property TopRow() As Integer
            Get
                EnsureLayout()
                If mScrollRows.Count = 0 Then Return Math.Min(mRows.Fixed + mRows.Frozen, mRows.Count - 1)
                Return mScrollRows(mScrollRowPos)
            End Get
            Set(ByVal value As Integer)
                EnsureLayout()
                Dim pos As Integer = 0
                For i As Integer = 0 To mScrollRows.Count - 1
                    If mScrollRows(i) <= value Then pos = i Else Exit For
                Next
                ScrollTo(pos, mScrollX)
            End Set
        End Property

        ''' <summary>The last row that shows (even in part) in the view.</summary>
        <Browsable(False)>
        Public ReadOnly Property BottomRow() As Integer
            Get
                EnsureLayout()
                Dim limit As Integer = ViewRect().Height - FixedHeight()
                Dim used As Integer = 0
                Dim last As Integer = Math.Min(mRows.Fixed + mRows.Frozen, mRows.Count) - 1
                For i As Integer = mScrollRowPos To mScrollRows.Count - 1
                    If used >= limit Then Exit For
                    last = mScrollRows(i)
                    used += mRows.mItems(last).HeightDisplay
                Next
                Return last
            End Get
        End Property

        Private ReadOnly Property LeftCol() As Integer
            Get
                EnsureLayout()
                Dim first As Integer = mCols.Fixed + mCols.Frozen
                Dim x As Integer = FixedWidth() + mScrollX
                For c As Integer = first To mCols.Count - 1
                    If mColLefts(c + 1) > x Then Return c
                Next
                Return Math.Min(first, mCols.Count - 1)
            End Get
        End Property

        Private ReadOnly Property RightCol() As Integer
            Get
                EnsureLayout()
                Dim right As Integer = mScrollX + ViewRect().Width
                Dim last As Integer = -1
                For c As Integer = 0 To mCols.Count - 1
                    If mColLefts(c) < right AndAlso mColLefts(c + 1) > mColLefts(c) Then last = c
                Next
                Return last
            End Get
        End Property

        ' Scrolls so the cell shows in the view.
        Private Sub ShowCell(ByVal row As Integer, ByVal col As Integer)
            If Not CheckCell(row, col) Then Exit Sub
            EnsureLayout()
            Dim view As Rectangle = ViewRect()
            Dim pos As Integer = mScrollRowPos
            If row >= mRows.Fixed + mRows.Frozen Then
                Dim idx As Integer = mScrollRows.IndexOf(row)
                If idx >= 0 Then
                    If idx < pos Then
                        pos = idx
                    Else
                        Dim avail As Integer = Math.Max(0, view.Height - FixedHeight())
                        While pos < idx AndAlso mRowTops(row + 1) - mRowTops(mScrollRows(pos)) > avail
                            pos += 1
                        End While
                    End If
                End If
            End If
            Dim x As Integer = mScrollX
            If col >= mCols.Fixed + mCols.Frozen Then
                Dim left As Integer = mColLefts(col) - FixedWidth()
                Dim right As Integer = mColLefts(col + 1) - FixedWidth()
                Dim avail As Integer = Math.Max(1, view.Width - FixedWidth())
                If left < x Then
                    x = left
                ElseIf right > x + avail Then
                    x = Math.Min(left, right - avail)
                End If
            End If
            ScrollTo(pos, x)
        End Sub

        ' Screen rectangle of a cell (may lie outside the view).
        Private Function CellBounds(ByVal row As Integer, ByVal col As Integer) As Rectangle
            EnsureLayout()
            Dim y As Integer = mRowTops(row)
            If row >= mRows.Fixed + mRows.Frozen Then y -= ScrollY()
            Dim cb As Rectangle = ColBounds(col)
            Return New Rectangle(cb.Left, ViewRect().Top + y, cb.Width, mRowTops(row + 1) - mRowTops(row))
        End Function

        ' Screen left and width of a column (Top and Height unused); ExtendLastCol widens the last one.
        Private Function ColBounds(ByVal col As Integer) As Rectangle
            EnsureLayout()
            Dim view As Rectangle = ViewRect()
            Dim x As Integer = mColLefts(col)
            If col >= mCols.Fixed + mCols.Frozen Then x -= mScrollX
            Dim w As Integer = mColLefts(col + 1) - mColLefts(col)
            If mExtendLastCol AndAlso w > 0 AndAlso col = LastShownCol() Then w = Math.Max(w, view.Right - (view.Left + x))
            Return New Rectangle(view.Left + x, 0, w, 0)
        End Function

        Private Function LastShownCol() As Integer
            For c As Integer = mCols.Count - 1 To 0 Step -1
                If mCols.mItems(c).WidthDisplay > 0 Then Return c
            Next
            Return -1
        End Function

        ''' <summary>The cell's rectangle in client coordinates, after scrolling it into view.</summary>
        Public Function GetCellRect(ByVal row As Integer, ByVal col As Integer) As Rectangle
            Return GetCellRect(row, col, True)
        End Function

        ''' <summary>The cell's rectangle in client coordinates; with show the grid first scrolls it into view.</summary>
        Public Function GetCellRect(ByVal row As Integer, ByVal col As Integer, ByVal show As Boolean) As Rectangle
            RequireCell(row, col)
            If show Then ShowCell(row, col)
            Return CellBounds(row, col)
        End Function

        Private Sub InvalidateCell(ByVal row As Integer, ByVal col As Integer)
            If Not mRedraw OrElse Not IsHandleCreated Then Exit Sub
            If mLayoutDirty Then
                Invalidate()
            Else
                Dim r As Rectangle = CellBounds(row, col)
                If mAllowMerging = AllowMergingEnum.Spill Then r = New Rectangle(r.Left, r.Top, Math.Max(r.Width, ViewRect().Right - r.Left), r.Height)
                Invalidate(r)
            End If
        End Sub

        Private Function RowAtY(ByVal y As Integer) As Integer
            Dim view As Rectangle = ViewRect()
            If y < view.Top OrElse y >= view.Bottom Then Return -1
            Dim vy As Integer = y - view.Top
            If vy < FixedHeight() Then
                For r As Integer = 0 To Math.Min(mRows.Fixed + mRows.Frozen, mRows.Count) - 1
                    If vy >= mRowTops(r) AndAlso vy < mRowTops(r + 1) Then Return r
                Next
                Return -1
            End If
            Dim cy As Integer = vy + ScrollY()
            For i As Integer = mScrollRowPos To mScrollRows.Count - 1
                Dim r As Integer = mScrollRows(i)
                If cy >= mRowTops(r) AndAlso cy < mRowTops(r + 1) Then Return r
                If mRowTops(r) > cy Then Exit For
            Next
            Return -1
        End Function

        Private Function ColAtX(ByVal x As Integer) As Integer
            Dim view As Rectangle = ViewRect()
            If x < view.Left OrElse x >= view.Right Then Return -1
            For c As Integer = 0 To mCols.Count - 1
                Dim b As Rectangle = ColBounds(c)
                If b.Width > 0 AndAlso x >= b.Left AndAlso x < b.Right Then
                    If c >= mCols.Fixed + mCols.Frozen AndAlso x - view.Left < FixedWidth() Then Continue For
                    Return c
                End If
            Next
            Return -1
        End Function

        ''' <summary>What lies under the mouse pointer.</summary>
        Public Function HitTest() As HitTestInfo
            Dim p As Point = PointToClient(Control.MousePosition)
            Return HitTest(p.X, p.Y)
        End Function

        ''' <summary>What lies under a point in client coordinates: a heading (or the resize grip at a
        ''' heading's edge, or the edge of the frozen columns), a row heading (or the edge of the
        ''' frozen rows), a cell, or nothing.</summary>
        Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As HitTestInfo
            EnsureLayout()
            If mRows.Count = 0 OrElse mCols.Count = 0 Then Return New HitTestInfo(HitTestTypeEnum.None, -1, -1)
            Dim r As Integer = RowAtY(y)
            Dim c As Integer = ColAtX(x)
            If r < 0 OrElse c < 0 Then Return New HitTestInfo(HitTestTypeEnum.None, r, c)
            Dim b As Rectangle = CellBounds(r, c)
            Const Grip As Integer = 3
            Dim freeze As Boolean = mAllowFreezing = AllowFreezingEnum.Both
            If r < mRows.Fixed Then
                If x >= b.Right - Grip Then Return New HitTestInfo(HitTestTypeEnum.ColumnResize, r, c)
                If x < b.Left + Grip AndAlso c > 0 Then
                    Dim pc As Integer = c - 1
                    While pc > 0 AndAlso mCols.mItems(pc).WidthDisplay = 0
                        pc -= 1
                    End While
                    Return New HitTestInfo(HitTestTypeEnum.ColumnResize, r, pc)
                End If
                If freeze AndAlso c >= mCols.Fixed AndAlso Math.Abs(x - (ViewRect().Left + FixedWidth())) <= Grip Then
                    Return New HitTestInfo(HitTestTypeEnum.ColumnFreeze, r, c)
                End If
                Return New HitTestInfo(HitTestTypeEnum.ColumnHeader, r, c)
            End If
            If c < mCols.Fixed Then
                If freeze AndAlso Math.Abs(y - (ViewRect().Top + FixedHeight())) <= Grip Then Return New HitTestInfo(HitTestTypeEnum.RowFreeze, r, c)
                Return New HitTestInfo(HitTestTypeEnum.RowHeader, r, c)
            End If
            Return New HitTestInfo(HitTestTypeEnum.Cell, r, c)
        End Function

        ' Where the check box of a cell is drawn.
        Private Shared Function CheckRect(ByVal b As Rectangle) As Rectangle
            Dim s As Integer = Math.Min(13, Math.Max(0, b.Height - 2))
            Return New Rectangle(b.Left + (b.Width - s) \ 2, b.Top + (b.Height - s) \ 2, s, s)
        End Function

        ' The drop-down or "..." button of a cell, when it shows one (empty otherwise).
        Private Function ButtonRect(ByVal row As Integer, ByVal col As Integer, ByVal b As Rectangle) As Rectangle
            If row < mRows.Fixed OrElse col < mCols.Fixed Then Return Rectangle.Empty
            Dim column As Column = mCols.mItems(col)
            If column.ComboList.Length = 0 AndAlso column.DataMap Is Nothing Then Return Rectangle.Empty
            If Not CanEdit(row, col) Then Return Rectangle.Empty
            If mShowButtons <> ShowButtonsEnum.Always AndAlso Not (row = mRow AndAlso col = mCol) Then Return Rectangle.Empty
            Dim w As Integer = Math.Min(SystemInformation.VerticalScrollBarWidth, b.Width)
            Return New Rectangle(b.Right - w, b.Top, w, b.Height)
        End Function
#End Region

#Region "Painting"
        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
            ' Everything is drawn in OnPaint.
        End Sub

        ' Four areas are painted, each clipped: the scrolling cells, the headings above them, the row
        ' headings beside them, and the top-left corner.
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(mStyles.EmptyArea.BackColor)
            If mRedraw Then
                EnsureLayout()
                Dim view As Rectangle = ViewRect()
                Dim fixedH As Integer = Math.Min(FixedHeight(), view.Height), fixedW As Integer = Math.Min(FixedWidth(), view.Width)
                Dim scrollArea As New Rectangle(view.Left + fixedW, view.Top + fixedH, view.Width - fixedW, view.Height - fixedH)
                Dim topArea As New Rectangle(view.Left + fixedW, view.Top, view.Width - fixedW, fixedH)
                Dim leftArea As New Rectangle(view.Left, view.Top + fixedH, fixedW, view.Height - fixedH)
                Dim corner As New Rectangle(view.Left, view.Top, fixedW, fixedH)
                Dim scrollRows As New List(Of Integer)
                Dim used As Integer = 0
                For i As Integer = mScrollRowPos To mScrollRows.Count - 1
                    If used >= scrollArea.Height Then Exit For
                    scrollRows.Add(mScrollRows(i))
                    used += mRowTops(mScrollRows(i) + 1) - mRowTops(mScrollRows(i))
                Next
                Dim headRows As New List(Of Integer)
                For r As Integer = 0 To Math.Min(mRows.Fixed + mRows.Frozen, mRows.Count) - 1
                    If mRowTops(r + 1) > mRowTops(r) Then headRows.Add(r)
                Next
                Dim scrollCols As New List(Of Integer), headCols As New List(Of Integer)
                For c As Integer = 0 To mCols.Count - 1
                    If mColLefts(c + 1) = mColLefts(c) Then Continue For
                    If c < mCols.Fixed + mCols.Frozen Then
                        headCols.Add(c)
                    Else
                        Dim b As Rectangle = ColBounds(c)
                        If b.Right > scrollArea.Left AndAlso b.Left < view.Right Then scrollCols.Add(c)
                    End If
                Next
                PaintArea(g, scrollArea, scrollRows, scrollCols)
                PaintArea(g, topArea, headRows, scrollCols)
                PaintArea(g, leftArea, scrollRows, headCols)
                PaintArea(g, corner, headRows, headCols)
            End If
            PaintBorder(g)
            MyBase.OnPaint(e)
        End Sub

        Private Sub PaintBorder(ByVal g As Graphics)
            Dim r As Rectangle = ClientRectangle
            If r.Width <= 0 OrElse r.Height <= 0 Then Exit Sub
            Select Case mBorderStyle
                Case Util.BaseControls.BorderStyleEnum.Fixed3D
                    ControlPaint.DrawBorder3D(g, r, Border3DStyle.Sunken)
                Case Util.BaseControls.BorderStyleEnum.FixedSingle
                    ControlPaint.DrawBorder(g, r, SystemColors.WindowFrame, ButtonBorderStyle.Solid)
            End Select
            If mVScroll.Visible AndAlso mHScroll.Visible Then
                Using br As New SolidBrush(SystemColors.Control)
                    g.FillRectangle(br, mVScroll.Left, mHScroll.Top, mVScroll.Width, mHScroll.Height)
                End Using
            End If
        End Sub

        Private Function IsHighlighted(ByVal row As Integer, ByVal col As Integer) As Boolean
            If row < mRows.Fixed OrElse col < mCols.Fixed OrElse mRow < 0 Then Return False
            If mHighLight = HighLightEnum.Never Then Return False
            If mHighLight = HighLightEnum.WithFocus AndAlso Not ContainsFocus Then Return False
            Select Case mSelectionMode
                Case SelectionModeEnum.ListBox
                    Return mRows.mItems(row).Selected
                Case SelectionModeEnum.Row
                    Return Selection.ContainsRow(row)
                Case SelectionModeEnum.Cell
                    Return False
                Case Else
                    Dim sel As CellRange = Selection
                    Return Not sel.IsSingleCell AndAlso sel.Contains(row, col) AndAlso Not (row = mRow AndAlso col = mCol)
            End Select
        End Function

        Private Class CellLook
            Public Row As Integer
            Public Col As Integer
            Public Bounds As Rectangle
            Public Style As CellStyle
            Public Text As String
            Public Image As Image
        End Class

        ' Per row: backgrounds and borders first, then the contents, so Spill text can run on over
        ' the empty cells to its right.
        Private Sub PaintArea(ByVal g As Graphics, ByVal area As Rectangle, ByVal rows As List(Of Integer), ByVal cols As List(Of Integer))
            If area.Width <= 0 OrElse area.Height <= 0 OrElse rows.Count = 0 OrElse cols.Count = 0 Then Exit Sub
            Dim saved As GraphicsState = g.Save()
            g.SetClip(area)
            Try
                For Each r As Integer In rows
                    Dim looks As New List(Of CellLook)(cols.Count)
                    For Each c As Integer In cols
                        Dim b As Rectangle = CellBounds(r, c)
                        If b.Width <= 0 OrElse b.Height <= 0 Then Continue For
                        Dim st As CellStyle = ComposeStyle(r, c, IsHighlighted(r, c), r = mRow AndAlso c = mCol)
                        Dim d As CellData = CellOf(r, c, False)
                        Dim text As String = If(IsCheckCell(r, c), "", GetDataDisplay(r, c))
                        If mDrawMode = DrawModeEnum.OwnerDraw Then
                            ' A handler may give the cell another style; the elements it defines win.
                            Dim oe As New OwnerDrawCellEventArgs(r, c, st)
                            OnOwnerDrawCell(oe)
                            If oe.Style IsNot Nothing AndAlso oe.Style IsNot st Then
                                Dim over As CellStyle = st.Resolved()
                                over.MergeWith(oe.Style)
                                st = over
                            End If
                        End If
                        looks.Add(New CellLook With {.Row = r, .Col = c, .Bounds = b, .Style = st, .Text = text, .Image = If(d Is Nothing, Nothing, d.Image)})
                        Using br As New SolidBrush(st.BackColor)
                            g.FillRectangle(br, b)
                        End Using
                        DrawBorder(g, b, st.Border)
                    Next
                    For i As Integer = 0 To looks.Count - 1
                        Dim lk As CellLook = looks(i)
                        Dim b As Rectangle = lk.Bounds
                        If mAllowMerging = AllowMergingEnum.Spill AndAlso lk.Text.Length > 0 AndAlso lk.Row >= mRows.Fixed Then
                            Dim need As Integer = TextRenderer.MeasureText(g, lk.Text, lk.Style.Font).Width + 4
                            Dim j As Integer = i + 1
                            While need > b.Width AndAlso j < looks.Count AndAlso looks(j).Text.Length = 0 AndAlso looks(j).Image Is Nothing
                                b = Rectangle.Union(b, looks(j).Bounds)
                                j += 1
                            End While
                        End If
                        DrawContent(g, lk.Row, lk.Col, lk.Bounds, b, lk.Style, lk.Text, lk.Image)
                    Next
                Next
            Finally
                g.Restore(saved)
            End Try
        End Sub

        ' Draws a cell's content: sort glyph, button, check box, image, text and focus rectangle.
        ' textBounds is wider than the cell when its text spills.
        Private Sub DrawContent(ByVal g As Graphics, ByVal row As Integer, ByVal col As Integer, ByVal b As Rectangle, ByVal textBounds As Rectangle,
                                ByVal st As CellStyle, ByVal text As String, ByVal img As Image)
            Dim isFixed As Boolean = row < mRows.Fixed OrElse col < mCols.Fixed
            Dim inner As New Rectangle(textBounds.Left + 2, textBounds.Top + 1, Math.Max(0, textBounds.Width - 5), Math.Max(0, textBounds.Height - 3))
            If row = mRows.Fixed - 1 AndAlso col >= mCols.Fixed AndAlso mShowSort AndAlso mShowSortPosition <> ShowSortPositionEnum.None Then
                Dim order As SortFlags = mCols.mItems(col).mSort
                If order <> SortFlags.None Then
                    Dim cx As Integer = inner.Right - 6, cy As Integer = inner.Top + inner.Height \ 2
                    Dim pts() As Point
                    If (order And SortFlags.Ascending) <> 0 Then
                        pts = {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 3)}
                    Else
                        pts = {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)}
                    End If
                    Using br As New SolidBrush(SystemColors.ControlDark)
                        g.FillPolygon(br, pts)
                    End Using
                    inner.Width = Math.Max(0, inner.Width - 12)
                End If
            End If
            Dim btn As Rectangle = ButtonRect(row, col, b)
            If Not btn.IsEmpty Then
                If mCols.mItems(col).ComboList = "..." Then
                    ControlPaint.DrawButton(g, btn, ButtonState.Normal)
                    TextRenderer.DrawText(g, "...", Font, btn, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                Else
                    ControlPaint.DrawComboButton(g, btn, ButtonState.Normal)
                End If
                inner.Width = Math.Max(0, btn.Left - inner.Left)
            End If
            If Not isFixed AndAlso IsCheckCell(row, col) Then
                Dim cr As Rectangle = CheckRect(b)
                If cr.Width > 0 Then ControlPaint.DrawCheckBox(g, cr, If(IsChecked(row, col), ButtonState.Checked Or ButtonState.Flat, ButtonState.Flat))
            End If
            If img IsNot Nothing Then
                Dim iw As Integer = Math.Min(img.Width, inner.Width), ih As Integer = Math.Min(img.Height, inner.Height)
                If iw > 0 AndAlso ih > 0 Then g.DrawImage(img, New Rectangle(inner.Left, inner.Top + (inner.Height - ih) \ 2, iw, ih))
                inner = New Rectangle(inner.Left + iw + 2, inner.Top, Math.Max(0, inner.Width - iw - 2), inner.Height)
            End If
            If text.Length > 0 AndAlso inner.Width > 0 AndAlso inner.Height > 0 Then
                TextRenderer.DrawText(g, text, st.Font, inner, st.ForeColor, TextFlags(st, IsNumericCell(row, col)))
            End If
            If row = mRow AndAlso col = mCol AndAlso Not isFixed AndAlso mFocusRect <> FocusRectEnum.None AndAlso Focused AndAlso mEditor Is Nothing Then
                ControlPaint.DrawFocusRectangle(g, New Rectangle(b.Left, b.Top, b.Width - 1, b.Height - 1), st.ForeColor, st.BackColor)
            End If
        End Sub

        Private Function IsNumericCell(ByVal row As Integer, ByVal col As Integer) As Boolean
            If row < mRows.Fixed Then Return False
            Dim v As Object = GetData(row, col)
            Return TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Double OrElse
                   TypeOf v Is Single OrElse TypeOf v Is Decimal OrElse TypeOf v Is Byte
        End Function

        Private Shared Function TextFlags(ByVal st As CellStyle, ByVal numeric As Boolean) As TextFormatFlags
            Dim f As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.PreserveGraphicsClipping
            If st.WordWrap Then f = f Or TextFormatFlags.WordBreak Else f = f Or TextFormatFlags.SingleLine
            Select Case st.Trimming
                Case StringTrimming.EllipsisCharacter, StringTrimming.EllipsisWord : f = f Or TextFormatFlags.EndEllipsis
                Case StringTrimming.EllipsisPath : f = f Or TextFormatFlags.PathEllipsis
            End Select
            Dim a As TextAlignEnum = st.TextAlign
            If a = TextAlignEnum.GeneralCenter Then a = If(numeric, TextAlignEnum.RightCenter, TextAlignEnum.LeftCenter)
            Select Case a
                Case TextAlignEnum.LeftTop, TextAlignEnum.CenterTop, TextAlignEnum.RightTop : f = f Or TextFormatFlags.Top
                Case TextAlignEnum.LeftBottom, TextAlignEnum.CenterBottom, TextAlignEnum.RightBottom : f = f Or TextFormatFlags.Bottom
                Case Else : f = f Or TextFormatFlags.VerticalCenter
            End Select
            Select Case a
                Case TextAlignEnum.CenterTop, TextAlignEnum.CenterCenter, TextAlignEnum.CenterBottom : f = f Or TextFormatFlags.HorizontalCenter
                Case TextAlignEnum.RightTop, TextAlignEnum.RightCenter, TextAlignEnum.RightBottom : f = f Or TextFormatFlags.Right
                Case Else : f = f Or TextFormatFlags.Left
            End Select
            Return f
        End Function

        ' Cell lines are drawn on the right and bottom edges (Double adds the left and top ones).
        Private Shared Sub DrawBorder(ByVal g As Graphics, ByVal b As Rectangle, ByVal border As CellBorder)
            If border.Style = BorderStyleEnum.None OrElse border.Width <= 0 Then Exit Sub
            Dim right As Integer = b.Right - 1, bottom As Integer = b.Bottom - 1
            Dim horiz As Boolean = border.Direction <> BorderDirEnum.Vertical
            Dim vert As Boolean = border.Direction <> BorderDirEnum.Horizontal
            Using p As New Pen(border.Color, border.Width)
                If horiz Then g.DrawLine(p, b.Left, bottom, right, bottom)
                If vert Then g.DrawLine(p, right, b.Top, right, bottom)
                If border.Style = BorderStyleEnum.Double Then
                    If horiz Then g.DrawLine(p, b.Left, b.Top, right, b.Top)
                    If vert Then g.DrawLine(p, b.Left, b.Top, b.Left, bottom)
                End If
            End Using
        End Sub
#End Region

    End Class

End Namespace

' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid): subtotals and the
' outline tree. Subtotal puts a node row above each group of rows (a grand total row above all of
' them) holding the sum of a column over the group's shown rows; the tree's buttons collapse a
' node, hiding the rows under it, and expand it again.
Imports System.ComponentModel
Imports System.Globalization

Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid

        Private ReadOnly mTree As GridTree = NewTree()
        ' The rows hidden under collapsed nodes (rows hidden otherwise are left as they are).
        Private ReadOnly mOutlineHidden As New List(Of Row)

        Private Function NewTree() As GridTree
            AddHandler Paint, AddressOf PaintOutline
            AddHandler MouseDown, AddressOf OutlineMouseDown
            Return New GridTree(Me)
        End Function

        ''' <summary>The outline tree: the column its buttons show in, and Show(level).</summary>
        <Browsable(False)>
        Public ReadOnly Property Tree() As GridTree
            Get
                Return mTree
            End Get
        End Property

        ''' <summary>With Clear removes every subtotal row (showing the rows collapsed nodes hid).</summary>
        Public Sub Subtotal(ByVal aggType As AggregateEnum)
            If aggType <> AggregateEnum.Clear Then Exit Sub
            FinishEditing(False)
            Dim oldRedraw As Boolean = mRedraw
            mRedraw = False
            Try
                ShowOutlineRows()
                For r As Integer = mRows.Count - 1 To mRows.Fixed Step -1
                    If mRows.mItems(r).IsNode Then mRows.Remove(r)
                Next
            Finally
                mRedraw = oldRedraw
            End Try
            LayoutChanged()
        End Sub

        ''' <summary>Subtotals of the groups of rows with the same value in the column groupOn.</summary>
        Public Sub Subtotal(ByVal aggType As AggregateEnum, ByVal level As Integer, ByVal groupOn As Integer, ByVal totalOn As Integer, ByVal caption As String)
            Subtotal(aggType, level, groupOn, groupOn, totalOn, caption)
        End Sub

        ''' <summary>Puts a node row of the level above each run of rows whose values in the columns
        ''' groupFrom to groupTo are the same (level -1: one grand total row at the top), holding the
        ''' sum of the run's shown rows in column totalOn (none when it is -1) and the caption, with
        ''' {0} the group's value, in its groupTo column (a grand total's in the tree column).
        ''' A node row of that level already above the run is reused, so that one row may hold the
        ''' sums of several columns. Node rows get the style "Subtotal" &amp; level or "GrandTotal".</summary>
        Public Sub Subtotal(ByVal aggType As AggregateEnum, ByVal level As Integer, ByVal groupFrom As Integer, ByVal groupTo As Integer,
                            ByVal totalOn As Integer, ByVal caption As String)
            If aggType = AggregateEnum.Clear Then
                Subtotal(aggType)
                Exit Sub
            End If
            If totalOn >= mCols.Count OrElse groupTo >= mCols.Count OrElse (level >= 0 AndAlso (groupFrom < 0 OrElse groupTo < groupFrom)) Then
                Throw New IndexOutOfRangeException("Subtotal column is out of range.")
            End If
            FinishEditing(False)
            Dim oldRedraw As Boolean = mRedraw
            mRedraw = False
            Try
                ShowOutlineRows()
                Dim r As Integer = mRows.Fixed
                While r < mRows.Count
                    If mRows.mItems(r).IsNode Then
                        r += 1
                        Continue While
                    End If
                    ' The run: data rows from r on, past deeper nodes, up to a node of this level or
                    ' an outer one, or a row of another group.
                    Dim first As Integer = r
                    Dim members As New List(Of Row)
                    While r < mRows.Count
                        Dim rw As Row = mRows.mItems(r)
                        If rw.IsNode Then
                            If rw.mNode.Level <= level Then Exit While
                        ElseIf level >= 0 AndAlso Not SameGroup(mRows.mItems(first), rw, groupFrom, groupTo) Then
                            Exit While
                        Else
                            members.Add(rw)
                        End If
                        r += 1
                    End While
                    Dim node As Row = Nothing
                    Dim pos As Integer = first
                    If level < 0 Then
                        pos = mRows.Fixed
                        If mRows.mItems(pos).IsNode AndAlso mRows.mItems(pos).mNode.Level < 0 Then node = mRows.mItems(pos)
                    Else
                        While pos - 1 >= mRows.Fixed AndAlso mRows.mItems(pos - 1).IsNode AndAlso mRows.mItems(pos - 1).mNode.Level >= level
                            pos -= 1
                            If mRows.mItems(pos).mNode.Level = level Then
                                node = mRows.mItems(pos)
                                Exit While
                            End If
                        End While
                    End If
                    Dim shown As List(Of Row) = members.FindAll(Function(m) m.Visible)
                    If node Is Nothing Then
                        If shown.Count = 0 Then Continue While
                        node = mRows.Insert(pos)
                        r += 1
                        node.mNode = New Node(node, level)
                        Dim styleName As String = If(level < 0, "GrandTotal", "Subtotal" & level.ToString(CultureInfo.InvariantCulture))
                        node.Style = If(mStyles.Find(styleName), mStyles.Add(styleName))
                        Dim captionCol As Integer = groupTo
                        If level < 0 Then captionCol = If(mTree.Column >= 0 AndAlso mTree.Column < mCols.Count, mTree.Column, mCols.Fixed)
                        Dim groupValue As Object = If(level >= 0 AndAlso members.Count > 0, members(0)(groupTo), "")
                        If captionCol >= 0 AndAlso caption IsNot Nothing Then SetData(node.Index, captionCol, String.Format(CultureInfo.CurrentCulture, caption, groupValue))
                    End If
                    If totalOn >= 0 Then
                        Dim sum As Decimal = 0
                        For Each m As Row In shown
                            sum += NumberOf(m(totalOn))
                        Next
                        SetData(node.Index, totalOn, sum)
                    End If
                End While
                ApplyOutline()
            Finally
                mRedraw = oldRedraw
            End Try
            LayoutChanged()
        End Sub

        Private Function SameGroup(ByVal a As Row, ByVal b As Row, ByVal groupFrom As Integer, ByVal groupTo As Integer) As Boolean
            For c As Integer = groupFrom To groupTo
                If CompareValues(a, b, c) <> 0 Then Return False
            Next
            Return True
        End Function

        ' A cell's value as a number (0 for empty cells and text that is not a number).
        Private Shared Function NumberOf(ByVal v As Object) As Decimal
            If v Is Nothing Then Return 0
            If IsNumber(v) Then Return Convert.ToDecimal(v, CultureInfo.CurrentCulture)
            Dim d As Decimal
            If Decimal.TryParse(v.ToString(), NumberStyles.Number, CultureInfo.CurrentCulture, d) Then Return d
            Return 0
        End Function

        ' Shows again the rows collapsed nodes hid.
        Private Sub ShowOutlineRows()
            For Each rw As Row In mOutlineHidden
                If rw.Index >= 0 Then rw.Visible = True
            Next
            mOutlineHidden.Clear()
        End Sub

        ' Hides the shown rows under each collapsed node: those after it up to the next node of its
        ' level or an outer one (a grand total node hides nothing).
        Friend Sub ApplyOutline()
            Dim oldRedraw As Boolean = mRedraw
            mRedraw = False
            Try
                ShowOutlineRows()
                For r As Integer = mRows.Fixed To mRows.Count - 1
                    Dim nd As Node = mRows.mItems(r).mNode
                    If nd Is Nothing OrElse nd.Level < 0 OrElse Not nd.Collapsed Then Continue For
                    For i As Integer = r + 1 To mRows.Count - 1
                        Dim rw As Row = mRows.mItems(i)
                        If rw.IsNode AndAlso rw.mNode.Level <= nd.Level Then Exit For
                        If rw.Visible Then
                            rw.Visible = False
                            mOutlineHidden.Add(rw)
                        End If
                    Next
                Next
            Finally
                mRedraw = oldRedraw
            End Try
            LayoutChanged()
        End Sub

        Friend Sub ShowOutlineLevel(ByVal level As Integer)
            For Each rw As Row In mRows.mItems
                If rw.IsNode AndAlso rw.mNode.Level >= 0 Then rw.mNode.mCollapsed = rw.mNode.Level >= level
            Next
            ApplyOutline()
        End Sub

        ' The tree's buttons: a box with a minus (expanded) or plus (collapsed) in the tree column of
        ' each node row, set in by the node's level.
        Private Sub PaintOutline(ByVal sender As Object, ByVal e As PaintEventArgs)
            Dim col As Integer = mTree.Column
            If Not mRedraw OrElse col < 0 OrElse col >= mCols.Count OrElse mCols.mItems(col).WidthDisplay = 0 Then Exit Sub
            EnsureLayout()
            Dim view As Rectangle = ViewRect()
            Dim area As New Rectangle(view.Left + FixedWidth(), view.Top + FixedHeight(), view.Width - FixedWidth(), view.Height - FixedHeight())
            If col < mCols.Fixed + mCols.Frozen Then area = New Rectangle(view.Left, area.Top, view.Width, area.Height)
            If area.Width <= 0 OrElse area.Height <= 0 Then Exit Sub
            e.Graphics.SetClip(area)
            For i As Integer = mScrollRowPos To mScrollRows.Count - 1
                Dim r As Integer = mScrollRows(i)
                Dim b As Rectangle = CellBounds(r, col)
                If b.Top >= area.Bottom Then Exit For
                Dim nd As Node = mRows.mItems(r).mNode
                If nd Is Nothing OrElse nd.Level < 0 Then Continue For
                Dim box As Rectangle = OutlineBox(b, nd.Level)
                Using br As New SolidBrush(SystemColors.Window), p As New Pen(SystemColors.ControlDarkDark)
                    e.Graphics.FillRectangle(br, box)
                    e.Graphics.DrawRectangle(p, box)
                    Dim my As Integer = box.Top + box.Height \ 2, mx As Integer = box.Left + box.Width \ 2
                    e.Graphics.DrawLine(p, box.Left + 2, my, box.Right - 2, my)
                    If nd.Collapsed Then e.Graphics.DrawLine(p, mx, box.Top + 2, mx, box.Bottom - 2)
                End Using
            Next
            e.Graphics.ResetClip()
        End Sub

        Private Shared Function OutlineBox(ByVal cell As Rectangle, ByVal level As Integer) As Rectangle
            Return New Rectangle(cell.Left + 3 + level * 9, cell.Top + (cell.Height - 9) \ 2, 8, 8)
        End Function

        ' A click on a node's button collapses or expands it.
        Private Sub OutlineMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button <> MouseButtons.Left OrElse mTree.Column < 0 Then Exit Sub
            Dim h As HitTestInfo = HitTest(e.X, e.Y)
            If h.Type <> HitTestTypeEnum.Cell OrElse h.Column <> mTree.Column Then Exit Sub
            Dim nd As Node = mRows.mItems(h.Row).mNode
            If nd Is Nothing OrElse nd.Level < 0 Then Exit Sub
            Dim box As Rectangle = OutlineBox(CellBounds(h.Row, h.Column), nd.Level)
            box.Inflate(2, 2)
            If box.Contains(e.Location) Then nd.Collapsed = Not nd.Collapsed
        End Sub

    End Class

    ''' <summary>The grid's outline tree.</summary>
    Public Class GridTree
        Private ReadOnly mGrid As C1FlexGrid
        Private mColumn As Integer = -1

        Friend Sub New(ByVal grid As C1FlexGrid)
            mGrid = grid
        End Sub

        ''' <summary>The column the node buttons (and grand total captions) show in; -1 for none.</summary>
        Public Property Column() As Integer
            Get
                Return mColumn
            End Get
            Set(ByVal value As Integer)
                mColumn = value
                mGrid.Invalidate()
            End Set
        End Property

        ''' <summary>Collapses the nodes of the level given and the deeper ones, and expands the outer
        ''' ones (0 shows only the outermost subtotals).</summary>
        Public Sub Show(ByVal level As Integer)
            mGrid.ShowOutlineLevel(level)
        End Sub
    End Class

    ''' <summary>The outline node of a subtotal row.</summary>
    Public Class Node
        Private ReadOnly mRow As Row
        Private ReadOnly mLevel As Integer
        Friend mCollapsed As Boolean

        Friend Sub New(ByVal row As Row, ByVal level As Integer)
            mRow = row
            mLevel = level
        End Sub

        ''' <summary>0 for the outermost groups, -1 for a grand total.</summary>
        Public ReadOnly Property Level() As Integer
            Get
                Return mLevel
            End Get
        End Property

        ''' <summary>A collapsed node hides the rows under it.</summary>
        Public Property Collapsed() As Boolean
            Get
                Return mCollapsed
            End Get
            Set(ByVal value As Boolean)
                If mCollapsed = value Then Exit Property
                mCollapsed = value
                If mRow.mGrid IsNot Nothing AndAlso mRow.Index >= 0 Then mRow.mGrid.ApplyOutline()
            End Set
        End Property
    End Class

End Namespace

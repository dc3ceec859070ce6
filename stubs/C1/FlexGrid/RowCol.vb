' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid): rows, columns and
' their collections. Cell contents live on the Row objects, keyed by Column object, so moving a
' row or a column carries its cells with it.
Namespace C1.Win.C1FlexGrid

    ''' <summary>What one cell holds.</summary>
    Friend Class CellData
        Public Value As Object
        Public Style As CellStyle
        Public Image As Image
        Public UserData As Object
        Public Function IsEmpty() As Boolean
            Return Value Is Nothing AndAlso Style Is Nothing AndAlso Image Is Nothing AndAlso UserData Is Nothing
        End Function
    End Class

    Public MustInherit Class RowCol
        Friend mGrid As C1FlexGrid
        Friend mIndex As Integer = -1
        Friend mSize As Integer = -1
        Private mUserData As Object
        Private mVisible As Boolean = True
        Private mDataType As Type
        Private mAllowEditing As Boolean = True
        Private mAllowDragging As Boolean = True
        Private mStyle As CellStyle
        Private mOwnStyle As Boolean
        Private mFormat As String = ""
        Private mComboList As String = ""
        Private mDataMap As IDictionary
        Private mName As String = ""

        Friend Sub New(ByVal grid As C1FlexGrid)
            mGrid = grid
        End Sub

        Friend Sub Changed(Optional ByVal layout As Boolean = False)
            If mGrid Is Nothing Then Exit Sub
            If layout Then mGrid.LayoutChanged() Else mGrid.Invalidate()
        End Sub

        ''' <summary>Position in its collection, or -1 once removed.</summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return mIndex
            End Get
        End Property

        Public Property UserData() As Object
            Get
                Return mUserData
            End Get
            Set(ByVal value As Object)
                mUserData = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = If(value, "")
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                If mVisible <> value Then
                    mVisible = value
                    Changed(True)
                End If
            End Set
        End Property

        ''' <summary>Values stored in the cells are converted to this type; Boolean cells show a check box.</summary>
        Public Property DataType() As Type
            Get
                Return mDataType
            End Get
            Set(ByVal value As Type)
                mDataType = value
                Changed()
            End Set
        End Property

        Public Property AllowEditing() As Boolean
            Get
                Return mAllowEditing
            End Get
            Set(ByVal value As Boolean)
                mAllowEditing = value
            End Set
        End Property

        ''' <summary>False keeps the user from dragging the column to another place.</summary>
        Public Property AllowDragging() As Boolean
            Get
                Return mAllowDragging
            End Get
            Set(ByVal value As Boolean)
                mAllowDragging = value
            End Set
        End Property

        ''' <summary>The style of the whole row or column (Nothing when none was given).</summary>
        Public Property Style() As CellStyle
            Get
                Return mStyle
            End Get
            Set(ByVal value As CellStyle)
                mStyle = value
                mOwnStyle = False
                Changed()
            End Set
        End Property

        ' The row's or column's own style, made on first use (a copy of a shared one it had).
        Private Function OwnStyle() As CellStyle
            If mStyle Is Nothing OrElse Not mOwnStyle Then
                Dim s As New CellStyle(If(mGrid Is Nothing, Nothing, mGrid.Styles), If(TypeOf Me Is Row, "Row", "Col") & mIndex.ToString(), Nothing)
                If mStyle IsNot Nothing Then s.MergeWith(mStyle)
                mStyle = s
                mOwnStyle = True
            End If
            Return mStyle
        End Function

        Public Property TextAlign() As TextAlignEnum
            Get
                If mStyle IsNot Nothing AndAlso (mStyle.DefinedElements And StyleElementFlags.TextAlign) <> 0 Then Return mStyle.TextAlign
                Return TextAlignEnum.GeneralCenter
            End Get
            Set(ByVal value As TextAlignEnum)
                OwnStyle().TextAlign = value
            End Set
        End Property

        ''' <summary>.NET format string applied to the values for display ("N2", "MM/dd/yyyy", ...).</summary>
        Public Property Format() As String
            Get
                Return mFormat
            End Get
            Set(ByVal value As String)
                mFormat = If(value, "")
                Changed()
            End Set
        End Property

        ''' <summary>"a|b|c" gives the editor a fixed list ("|a|b" an editable one); "..." shows a cell
        ''' button that raises CellButtonClick.</summary>
        Public Property ComboList() As String
            Get
                Return mComboList
            End Get
            Set(ByVal value As String)
                mComboList = If(value, "")
                Changed()
            End Set
        End Property

        ''' <summary>Maps stored values to the text shown; the editor offers the map's values.</summary>
        Public Property DataMap() As IDictionary
            Get
                Return mDataMap
            End Get
            Set(ByVal value As IDictionary)
                mDataMap = value
                Changed()
            End Set
        End Property
    End Class

    Public Class Row
        Inherits RowCol

        Friend mCells As New Dictionary(Of Column, CellData)
        Private mSelected As Boolean
        Friend mNode As Node

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid)
        End Sub

        Friend Function Cell(ByVal c As Column, ByVal create As Boolean) As CellData
            Dim d As CellData = Nothing
            If Not mCells.TryGetValue(c, d) AndAlso create Then
                d = New CellData
                mCells(c) = d
            End If
            Return d
        End Function

        ''' <summary>Height in pixels; setting -1 goes back to the collection's DefaultSize.</summary>
        Public Property Height() As Integer
            Get
                If mSize >= 0 Then Return mSize
                Return If(mGrid Is Nothing, 18, mGrid.Rows.DefaultSize)
            End Get
            Set(ByVal value As Integer)
                mSize = value
                Changed(True)
            End Set
        End Property

        ' The height the row is drawn with (0 when hidden).
        Friend ReadOnly Property HeightDisplay() As Integer
            Get
                If Not Visible Then Return 0
                If mSize >= 0 Then Return mSize
                Return If(mGrid Is Nothing, 18, mGrid.Rows.DefaultSize)
            End Get
        End Property

        ''' <summary>Distance in pixels from the top of the grid's first row (scrolling not counted).</summary>
        Public ReadOnly Property Top() As Integer
            Get
                If mGrid Is Nothing OrElse mIndex < 0 Then Return 0
                Return mGrid.RowTop(mIndex)
            End Get
        End Property

        Public ReadOnly Property Bottom() As Integer
            Get
                Return Top + HeightDisplay
            End Get
        End Property

        ''' <summary>Set for the rows picked in ListBox mode, or lying in the selection in Row mode.</summary>
        Public Property Selected() As Boolean
            Get
                Return mSelected
            End Get
            Set(ByVal value As Boolean)
                If mSelected <> value Then
                    mSelected = value
                    Changed()
                End If
            End Set
        End Property

        Friend Sub SetSelectedQuiet(ByVal value As Boolean)
            mSelected = value
        End Sub

        ''' <summary>True for the subtotal rows Subtotal adds (the outline's nodes).</summary>
        Public ReadOnly Property IsNode() As Boolean
            Get
                Return mNode IsNot Nothing
            End Get
        End Property

        ''' <summary>The row's outline node (Nothing for a row that is not a subtotal row).</summary>
        Public ReadOnly Property Node() As Node
            Get
                Return mNode
            End Get
        End Property

        Default Public Property Item(ByVal col As Integer) As Object
            Get
                Return mGrid.GetData(mIndex, col)
            End Get
            Set(ByVal value As Object)
                mGrid(mIndex, col) = value
            End Set
        End Property
    End Class

    Public Class Column
        Inherits RowCol

        Friend mSort As SortFlags = SortFlags.None
        Private mCaption As String = ""
        Private mStyleFixed As CellStyle

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid)
        End Sub

        ''' <summary>The style of the column's fixed (heading) cells; Nothing until TextAlignFixed is set.</summary>
        Public ReadOnly Property StyleFixed() As CellStyle
            Get
                Return mStyleFixed
            End Get
        End Property

        ''' <summary>Alignment of the column's heading text.</summary>
        Public Property TextAlignFixed() As TextAlignEnum
            Get
                If mStyleFixed IsNot Nothing AndAlso (mStyleFixed.DefinedElements And StyleElementFlags.TextAlign) <> 0 Then Return mStyleFixed.TextAlign
                Return TextAlignEnum.GeneralCenter
            End Get
            Set(ByVal value As TextAlignEnum)
                If mStyleFixed Is Nothing Then mStyleFixed = New CellStyle(If(mGrid Is Nothing, Nothing, mGrid.Styles), "ColFixed" & Index.ToString(), Nothing)
                mStyleFixed.TextAlign = value
            End Set
        End Property

        ''' <summary>Width in pixels; setting -1 goes back to the collection's DefaultSize.</summary>
        Public Property Width() As Integer
            Get
                If mSize >= 0 Then Return mSize
                Return If(mGrid Is Nothing, 75, mGrid.Cols.DefaultSize)
            End Get
            Set(ByVal value As Integer)
                mSize = value
                Changed(True)
            End Set
        End Property

        ''' <summary>The width the column is drawn with (0 when hidden); setting it sets Width.</summary>
        Public Property WidthDisplay() As Integer
            Get
                If Not Visible Then Return 0
                If mSize >= 0 Then Return mSize
                Return If(mGrid Is Nothing, 75, mGrid.Cols.DefaultSize)
            End Get
            Set(ByVal value As Integer)
                Width = value
            End Set
        End Property

        ''' <summary>Distance in pixels from the left of the grid's first column (scrolling not counted).</summary>
        Public ReadOnly Property Left() As Integer
            Get
                If mGrid Is Nothing OrElse mIndex < 0 Then Return 0
                Return mGrid.ColLeft(mIndex)
            End Get
        End Property

        Public ReadOnly Property Right() As Integer
            Get
                Return Left + WidthDisplay
            End Get
        End Property

        ''' <summary>The column heading: the text of fixed row 0 (kept on the column while there is none).</summary>
        Public Property Caption() As String
            Get
                If mGrid IsNot Nothing AndAlso mIndex >= 0 AndAlso mGrid.Rows.Count > 0 AndAlso mGrid.Rows.Fixed > 0 Then
                    Dim v As Object = mGrid.GetData(0, mIndex)
                    Return If(v Is Nothing, "", v.ToString())
                End If
                Return mCaption
            End Get
            Set(ByVal value As String)
                mCaption = If(value, "")
                If mGrid IsNot Nothing AndAlso mIndex >= 0 AndAlso mGrid.Rows.Count > 0 AndAlso mGrid.Rows.Fixed > 0 Then
                    mGrid(0, mIndex) = mCaption
                End If
            End Set
        End Property

        ''' <summary>Moves the column (with its cells) to another position.</summary>
        Public Sub Move(ByVal newIndex As Integer)
            If mGrid IsNot Nothing Then mGrid.Cols.Move(mIndex, newIndex)
        End Sub
    End Class

    ''' <summary>Shared logic of the row and column collections.</summary>
    Public MustInherit Class RowColCollection(Of T As RowCol)
        Implements IEnumerable

        Friend ReadOnly mGrid As C1FlexGrid
        Friend ReadOnly mItems As New List(Of T)
        Private mFixed As Integer
        Private mFrozen As Integer
        Private mDefaultSize As Integer
        Private mMaxSize As Integer

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal defaultSize As Integer)
            mGrid = grid
            mDefaultSize = defaultSize
        End Sub

        Friend MustOverride Function NewItem() As T
        Friend Overridable Sub OnRemoved(ByVal item As T)
        End Sub

        Private Sub Renumber(ByVal fromIndex As Integer)
            For i As Integer = Math.Max(0, fromIndex) To mItems.Count - 1
                mItems(i).mIndex = i
            Next
        End Sub

        ''' <summary>Number of rows/columns; growing adds empty ones at the end, shrinking removes from
        ''' the end (and lowers Fixed and Frozen to fit).</summary>
        Public Property Count() As Integer
            Get
                Return mItems.Count
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value = mItems.Count Then Exit Property
                mGrid.FinishEditing(True)
                While mItems.Count < value
                    Dim it As T = NewItem()
                    it.mIndex = mItems.Count
                    mItems.Add(it)
                End While
                While mItems.Count > value
                    Dim it As T = mItems(mItems.Count - 1)
                    mItems.RemoveAt(mItems.Count - 1)
                    it.mIndex = -1
                    OnRemoved(it)
                End While
                If mFixed > value Then mFixed = value
                If mFixed + mFrozen > value Then mFrozen = Math.Max(0, value - mFixed)
                mGrid.StructureChanged()
            End Set
        End Property

        ''' <summary>Leading rows/columns that are headings (not scrolled, drawn with the Fixed style).</summary>
        Public Property Fixed() As Integer
            Get
                Return mFixed
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value > mItems.Count Then Count = value
                mFixed = value
                If mFixed + mFrozen > mItems.Count Then mFrozen = Math.Max(0, mItems.Count - mFixed)
                mGrid.StructureChanged()
            End Set
        End Property

        ''' <summary>Rows/columns after the fixed ones that stay in view while scrolling.</summary>
        Public Property Frozen() As Integer
            Get
                Return mFrozen
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If mFixed + value > mItems.Count Then value = Math.Max(0, mItems.Count - mFixed)
                mFrozen = value
                mGrid.StructureChanged()
            End Set
        End Property

        ''' <summary>Size in pixels of rows/columns that have none of their own (values below 1 are ignored).</summary>
        Public Property DefaultSize() As Integer
            Get
                Return mDefaultSize
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then mDefaultSize = value
                mGrid.LayoutChanged()
            End Set
        End Property

        ''' <summary>Largest size auto-sizing and the user may give (0 = no limit).</summary>
        Public Property MaxSize() As Integer
            Get
                Return mMaxSize
            End Get
            Set(ByVal value As Integer)
                mMaxSize = Math.Max(0, value)
            End Set
        End Property

        Friend Function ClampSize(ByVal size As Integer) As Integer
            If mMaxSize > 0 AndAlso size > mMaxSize Then size = mMaxSize
            Return Math.Max(0, size)
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                If index < 0 OrElse index >= mItems.Count Then
                    Throw New IndexOutOfRangeException("Index " & index & " is out of range (count " & mItems.Count & ").")
                End If
                Return mItems(index)
            End Get
        End Property

        Public Function Add() As T
            Return Insert(mItems.Count)
        End Function

        Public Function Insert(ByVal index As Integer) As T
            If index < 0 OrElse index > mItems.Count Then Throw New IndexOutOfRangeException("Insert index " & index & " is out of range.")
            mGrid.FinishEditing(True)
            Dim it As T = NewItem()
            mItems.Insert(index, it)
            Renumber(index)
            If index < mFixed Then mFixed += 1
            mGrid.StructureChanged()
            Return it
        End Function

        Public Sub InsertRange(ByVal index As Integer, ByVal count As Integer)
            For i As Integer = 0 To count - 1
                Insert(index)
            Next
        End Sub

        Public Sub Remove(ByVal index As Integer)
            RemoveRange(index, 1)
        End Sub

        Public Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
            If count <= 0 Then Exit Sub
            If index < 0 OrElse index + count > mItems.Count Then Throw New IndexOutOfRangeException("Remove range " & index & "+" & count & " is out of range.")
            mGrid.FinishEditing(True)
            For i As Integer = index + count - 1 To index Step -1
                Dim it As T = mItems(i)
                mItems.RemoveAt(i)
                it.mIndex = -1
                OnRemoved(it)
            Next
            Renumber(index)
            mFixed -= Math.Max(0, Math.Min(mFixed, index + count) - index)
            If mFixed + mFrozen > mItems.Count Then mFrozen = Math.Max(0, mItems.Count - mFixed)
            mGrid.StructureChanged()
        End Sub

        ' Moves one row/column from one position to another.
        Friend Sub Move(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            If oldIndex = newIndex Then Exit Sub
            If oldIndex < 0 OrElse oldIndex >= mItems.Count Then Throw New IndexOutOfRangeException("Move index " & oldIndex & " is out of range.")
            newIndex = Math.Max(0, Math.Min(newIndex, mItems.Count - 1))
            mGrid.FinishEditing(True)
            Dim it As T = mItems(oldIndex)
            mItems.RemoveAt(oldIndex)
            mItems.Insert(newIndex, it)
            Renumber(Math.Min(oldIndex, newIndex))
            mGrid.StructureChanged()
        End Sub

        ' Puts the given items, in their new order, at fromIndex onwards (sorting).
        Friend Sub ReorderRange(ByVal fromIndex As Integer, ByVal ordered As List(Of T))
            For i As Integer = 0 To ordered.Count - 1
                mItems(fromIndex + i) = ordered(i)
            Next
            Renumber(fromIndex)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class RowCollection
        Inherits RowColCollection(Of Row)

        Private ReadOnly mSelected As SelectedRowCollection

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid, 18)
            mSelected = New SelectedRowCollection(Me)
        End Sub

        Friend Overrides Function NewItem() As Row
            Return New Row(mGrid)
        End Function

        Friend Overrides Sub OnRemoved(ByVal item As Row)
            item.SetSelectedQuiet(False)
        End Sub

        ''' <summary>The rows whose Selected flag is set, top to bottom.</summary>
        Public ReadOnly Property Selected() As SelectedRowCollection
            Get
                Return mSelected
            End Get
        End Property
    End Class

    Public Class SelectedRowCollection
        Implements IEnumerable

        Private ReadOnly mRows As RowCollection

        Friend Sub New(ByVal rows As RowCollection)
            mRows = rows
        End Sub

        Private Function List() As List(Of Row)
            Return mRows.mItems.FindAll(Function(r) r.Selected)
        End Function

        ''' <summary>Number of selected rows; setting 0 clears every row's selection.</summary>
        Public Property Count() As Integer
            Get
                Return List().Count
            End Get
            Set(ByVal value As Integer)
                If value <> 0 Then Exit Property
                For Each r As Row In mRows.mItems
                    r.SetSelectedQuiet(False)
                Next
                mRows.mGrid.Invalidate()
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                Return List()(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List().GetEnumerator()
        End Function
    End Class

    Public Class ColumnCollection
        Inherits RowColCollection(Of Column)

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid, 75)
        End Sub

        Friend Overrides Function NewItem() As Column
            Return New Column(mGrid)
        End Function

        Friend Overrides Sub OnRemoved(ByVal item As Column)
            For Each r As Row In mGrid.Rows.mItems
                r.mCells.Remove(item)
            Next
        End Sub
    End Class

End Namespace

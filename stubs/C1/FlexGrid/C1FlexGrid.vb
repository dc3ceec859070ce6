' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid.C1FlexGrid): a grid
' control over an in-memory cell model. This file holds the model, the settings, the selection
' and the events; painting, input, files and sorting are in the other C1FlexGrid.*.vb files.
Imports System.ComponentModel
Imports System.Globalization

Namespace C1.Win.C1FlexGrid

    <DesignerCategory("Code")>
    Partial Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly mRows As RowCollection
        Private ReadOnly mCols As ColumnCollection
        Private mStyles As CellStyleCollection
        Private mRow As Integer = -1
        Private mCol As Integer = -1
        Private mRowSel As Integer = -1
        Private mColSel As Integer = -1
        Private mInitializing As Boolean
        Private mRedraw As Boolean = True

        Private mAllowAddNew As Boolean
        Private mAllowDelete As Boolean
        Private mAllowDragging As AllowDraggingEnum = AllowDraggingEnum.Columns
        Private mAllowEditing As Boolean = True
        Private mAllowFiltering As Boolean
        Private mAllowFreezing As AllowFreezingEnum = AllowFreezingEnum.None
        Private mAllowMerging As AllowMergingEnum = AllowMergingEnum.None
        Private mAllowSorting As AllowSortingEnum = AllowSortingEnum.SingleColumn
        Private mAutoClipboard As Boolean
        Private mAutoResize As Boolean
        Private mAutoSearch As AutoSearchEnum = AutoSearchEnum.None
        Private mBorderStyle As Util.BaseControls.BorderStyleEnum = Util.BaseControls.BorderStyleEnum.Fixed3D
        Private mClipboardCopyMode As ClipboardCopyModeEnum = ClipboardCopyModeEnum.DataOnly
        Private mDrawMode As DrawModeEnum = DrawModeEnum.Normal
        Private mEditOptions As EditFlags = EditFlags.MultiCheck
        Private mExtendLastCol As Boolean
        Private mFocusRect As FocusRectEnum = FocusRectEnum.Light
        Private mHighLight As HighLightEnum = HighLightEnum.Always
        Private mKeyActionEnter As KeyActionEnum = KeyActionEnum.MoveDown
        Private mKeyActionTab As KeyActionEnum = KeyActionEnum.None
        Private mScrollOptions As ScrollFlags = ScrollFlags.None
        Private mSelectionMode As SelectionModeEnum = SelectionModeEnum.Default
        Private mShowButtons As ShowButtonsEnum = ShowButtonsEnum.WithFocus
        Private mShowSort As Boolean = True
        Private mShowSortPosition As ShowSortPositionEnum = ShowSortPositionEnum.Flat
        Private mSortColumn As Column

        ''' <summary>A new grid has 10 columns and 50 rows, one of each fixed, and its cursor on (1, 1).</summary>
        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.StandardClick Or ControlStyles.StandardDoubleClick, True)
            mRows = New RowCollection(Me)
            mCols = New ColumnCollection(Me)
            mStyles = New CellStyleCollection()
            mStyles.mGrid = Me
            InitScrollBars()
            MyBase.BackColor = SystemColors.Window
            MyBase.ForeColor = SystemColors.WindowText
            mCols.Count = 10
            mCols.Fixed = 1
            mRows.Count = 50
            mRows.Fixed = 1
            mRow = 1 : mCol = 1 : mRowSel = 1 : mColSel = 1
            Size = New Size(240, 150)
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
            mInitializing = True
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            mInitializing = False
            StructureChanged()
        End Sub

#Region "Rows, columns, styles"
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Rows() As RowCollection
            Get
                Return mRows
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Cols() As ColumnCollection
            Get
                Return mCols
            End Get
        End Property

        ''' <summary>The grid's named styles; a collection built from text may be given.</summary>
        Public Property Styles() As CellStyleCollection
            Get
                Return mStyles
            End Get
            Set(ByVal value As CellStyleCollection)
                If value Is Nothing Then value = New CellStyleCollection()
                If mStyles IsNot value Then mStyles.mGrid = Nothing
                mStyles = value
                mStyles.mGrid = Me
                Invalidate()
            End Set
        End Property

        ''' <summary>The styles in their text form, "Name{Key:Value;...}" items ended by tabs.</summary>
        <Browsable(False)>
        Public Property StyleInfo() As String
            Get
                Return mStyles.BuildString()
            End Get
            Set(ByVal value As String)
                mStyles.ParseString(value)
                Invalidate()
            End Set
        End Property
#End Region

#Region "Settings"
        ''' <summary>Down (or Enter) on the last row adds a row.</summary>
        Public Property AllowAddNew() As Boolean
            Get
                Return mAllowAddNew
            End Get
            Set(ByVal value As Boolean)
                mAllowAddNew = value
            End Set
        End Property

        ''' <summary>The Delete key removes the selected rows (each after BeforeDeleteRow, which may cancel).</summary>
        Public Property AllowDelete() As Boolean
            Get
                Return mAllowDelete
            End Get
            Set(ByVal value As Boolean)
                mAllowDelete = value
            End Set
        End Property

        ''' <summary>Columns lets the user drag a heading to move its column.</summary>
        Public Property AllowDragging() As AllowDraggingEnum
            Get
                Return mAllowDragging
            End Get
            Set(ByVal value As AllowDraggingEnum)
                mAllowDragging = value
            End Set
        End Property

        Public Property AllowEditing() As Boolean
            Get
                Return mAllowEditing
            End Get
            Set(ByVal value As Boolean)
                mAllowEditing = value
                If Not value Then FinishEditing(False)
            End Set
        End Property

        ''' <summary>Kept for the code that sets it; the stand-in offers no column filter of its own.</summary>
        Public Property AllowFiltering() As Boolean
            Get
                Return mAllowFiltering
            End Get
            Set(ByVal value As Boolean)
                mAllowFiltering = value
            End Set
        End Property

        ''' <summary>Both lets the user drag the edge of the frozen area to freeze more or fewer rows/columns.</summary>
        Public Property AllowFreezing() As AllowFreezingEnum
            Get
                Return mAllowFreezing
            End Get
            Set(ByVal value As AllowFreezingEnum)
                mAllowFreezing = value
            End Set
        End Property

        Public Property AllowMerging() As AllowMergingEnum
            Get
                Return mAllowMerging
            End Get
            Set(ByVal value As AllowMergingEnum)
                mAllowMerging = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Anything but None lets a click on a heading sort by that column.</summary>
        Public Property AllowSorting() As AllowSortingEnum
            Get
                Return mAllowSorting
            End Get
            Set(ByVal value As AllowSortingEnum)
                mAllowSorting = value
            End Set
        End Property

        ''' <summary>Ctrl+C / Ctrl+Insert copy the selection; where editing is allowed Ctrl+V / Shift+Insert
        ''' paste, Ctrl+X cuts and Delete clears.</summary>
        Public Property AutoClipboard() As Boolean
            Get
                Return mAutoClipboard
            End Get
            Set(ByVal value As Boolean)
                mAutoClipboard = value
            End Set
        End Property

        Public Property ClipboardCopyMode() As ClipboardCopyModeEnum
            Get
                Return mClipboardCopyMode
            End Get
            Set(ByVal value As ClipboardCopyModeEnum)
                mClipboardCopyMode = value
            End Set
        End Property

        ''' <summary>A row is re-sized to fit its text whenever one of its cells changes.</summary>
        Public Property AutoResize() As Boolean
            Get
                Return mAutoResize
            End Get
            Set(ByVal value As Boolean)
                mAutoResize = value
            End Set
        End Property

        ''' <summary>FromTop: typing (where editing is not allowed) moves to the first row whose cell in
        ''' the current column starts with the typed text.</summary>
        Public Property AutoSearch() As AutoSearchEnum
            Get
                Return mAutoSearch
            End Get
            Set(ByVal value As AutoSearchEnum)
                mAutoSearch = value
            End Set
        End Property

        Public Shadows Property BorderStyle() As Util.BaseControls.BorderStyleEnum
            Get
                Return mBorderStyle
            End Get
            Set(ByVal value As Util.BaseControls.BorderStyleEnum)
                mBorderStyle = value
                LayoutChanged()
            End Set
        End Property

        ''' <summary>OwnerDraw raises OwnerDrawCell for each cell painted.</summary>
        Public Property DrawMode() As DrawModeEnum
            Get
                Return mDrawMode
            End Get
            Set(ByVal value As DrawModeEnum)
                mDrawMode = value
                Invalidate()
            End Set
        End Property

        ''' <summary>MultiCheck: toggling a check box in a selected row toggles it in every selected row.</summary>
        Public Property EditOptions() As EditFlags
            Get
                Return mEditOptions
            End Get
            Set(ByVal value As EditFlags)
                mEditOptions = value
            End Set
        End Property

        ''' <summary>The last column is widened to fill the grid's width.</summary>
        Public Property ExtendLastCol() As Boolean
            Get
                Return mExtendLastCol
            End Get
            Set(ByVal value As Boolean)
                mExtendLastCol = value
                LayoutChanged()
            End Set
        End Property

        Public Property FocusRect() As FocusRectEnum
            Get
                Return mFocusRect
            End Get
            Set(ByVal value As FocusRectEnum)
                mFocusRect = value
                Invalidate()
            End Set
        End Property

        ''' <summary>When selected cells get the Highlight style.</summary>
        Public Property HighLight() As HighLightEnum
            Get
                Return mHighLight
            End Get
            Set(ByVal value As HighLightEnum)
                mHighLight = value
                Invalidate()
            End Set
        End Property

        Public Property KeyActionEnter() As KeyActionEnum
            Get
                Return mKeyActionEnter
            End Get
            Set(ByVal value As KeyActionEnum)
                mKeyActionEnter = value
            End Set
        End Property

        ''' <summary>None leaves Tab to move the focus to the next control.</summary>
        Public Property KeyActionTab() As KeyActionEnum
            Get
                Return mKeyActionTab
            End Get
            Set(ByVal value As KeyActionEnum)
                mKeyActionTab = value
            End Set
        End Property

        Public Property ScrollOptions() As ScrollFlags
            Get
                Return mScrollOptions
            End Get
            Set(ByVal value As ScrollFlags)
                mScrollOptions = value
            End Set
        End Property

        Public Property SelectionMode() As SelectionModeEnum
            Get
                Return mSelectionMode
            End Get
            Set(ByVal value As SelectionModeEnum)
                mSelectionMode = value
                SyncRowSelection()
                Invalidate()
            End Set
        End Property

        ''' <summary>When list and "..." cells show their button: on the cursor cell, or always.</summary>
        Public Property ShowButtons() As ShowButtonsEnum
            Get
                Return mShowButtons
            End Get
            Set(ByVal value As ShowButtonsEnum)
                mShowButtons = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Shows the sort glyph on the sorted column's heading.</summary>
        Public Property ShowSort() As Boolean
            Get
                Return mShowSort
            End Get
            Set(ByVal value As Boolean)
                mShowSort = value
                Invalidate()
            End Set
        End Property

        Public Property ShowSortPosition() As ShowSortPositionEnum
            Get
                Return mShowSortPosition
            End Get
            Set(ByVal value As ShowSortPositionEnum)
                mShowSortPosition = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Stops painting and layout work until EndUpdate.</summary>
        Public Sub BeginUpdate()
            mRedraw = False
        End Sub

        Public Sub EndUpdate()
            mRedraw = True
            LayoutChanged()
        End Sub

        ''' <summary>The column of the last sort (Nothing before any).</summary>
        <Browsable(False)>
        Public ReadOnly Property SortColumn() As Column
            Get
                If mSortColumn IsNot Nothing AndAlso mSortColumn.Index < 0 Then Return Nothing
                Return mSortColumn
            End Get
        End Property

        ''' <summary>A new font sets the rows' DefaultSize to fit its height.</summary>
        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            mRows.DefaultSize = Font.Height + 5
        End Sub
#End Region

#Region "Cell data"
        Private Function CheckCell(ByVal row As Integer, ByVal col As Integer) As Boolean
            Return row >= 0 AndAlso col >= 0 AndAlso row < mRows.Count AndAlso col < mCols.Count
        End Function

        Private Sub RequireCell(ByVal row As Integer, ByVal col As Integer)
            If Not CheckCell(row, col) Then
                Throw New IndexOutOfRangeException(String.Format("Cell ({0},{1}) is outside the grid ({2} rows, {3} columns).", row, col, mRows.Count, mCols.Count))
            End If
        End Sub

        Private Function CellOf(ByVal row As Integer, ByVal col As Integer, ByVal create As Boolean) As CellData
            Return mRows.mItems(row).Cell(mCols.mItems(col), create)
        End Function

        ''' <summary>The value of a cell. A value given to a cell of a column with a DataType is converted
        ''' to it; one that cannot be is refused and GridError raised.</summary>
        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Return GetData(row, col)
            End Get
            Set(ByVal value As Object)
                SetData(row, col, value)
            End Set
        End Property

        Public Function GetData(ByVal row As Integer, ByVal col As Integer) As Object
            RequireCell(row, col)
            Dim d As CellData = CellOf(row, col, False)
            Return If(d Is Nothing, Nothing, d.Value)
        End Function

        Private Function SetData(ByVal row As Integer, ByVal col As Integer, ByVal value As Object) As Boolean
            RequireCell(row, col)
            If TypeOf value Is DBNull Then value = Nothing
            If value IsNot Nothing AndAlso row >= mRows.Fixed Then
                Dim t As Type = mCols.mItems(col).DataType
                If t Is Nothing Then t = mRows.mItems(row).DataType
                If t IsNot Nothing AndAlso Not t.IsInstanceOfType(value) Then
                    Try
                        value = ConvertValue(value, t)
                    Catch ex As Exception
                        OnGridError(New GridErrorEventArgs(row, col, New FormatException(String.Format("Cannot convert '{0}' to {1}.", value, t.Name), ex)))
                        Return False
                    End Try
                End If
            End If
            Dim d As CellData = CellOf(row, col, value IsNot Nothing)
            If d Is Nothing OrElse Object.Equals(d.Value, value) Then Return True
            d.Value = value
            If mAutoResize AndAlso mRedraw Then AutoSizeRow(row)
            InvalidateCell(row, col)
            ' Cells filled while the form designer's code initializes the grid (ColumnInfo captions
            ' between BeginInit and EndInit) raise no event.
            If Not mInitializing Then OnCellChanged(New RowColEventArgs(row, col))
            Return True
        End Function

        Private Shared Function ConvertValue(ByVal value As Object, ByVal t As Type) As Object
            Dim u As Type = If(Nullable.GetUnderlyingType(t), t)
            If TypeOf value Is String Then
                Dim s As String = CStr(value)
                If s.Trim().Length = 0 AndAlso u IsNot GetType(String) Then Return Nothing
                If u Is GetType(Boolean) Then
                    Select Case s.Trim().ToUpperInvariant()
                        Case "TRUE", "T", "Y", "YES", "1", "-1" : Return True
                        Case "FALSE", "F", "N", "NO", "0" : Return False
                    End Select
                ElseIf u Is GetType(DateTime) Then
                    Return DateTime.Parse(s, CultureInfo.CurrentCulture)
                ElseIf u.IsEnum Then
                    Return [Enum].Parse(u, s, True)
                End If
            End If
            Return Convert.ChangeType(value, u, CultureInfo.CurrentCulture)
        End Function

        ' The text a cell shows: its value through the column's DataMap and Format.
        Private Function GetDataDisplay(ByVal row As Integer, ByVal col As Integer) As String
            Dim v As Object = GetData(row, col)
            If v Is Nothing Then Return ""
            If row >= mRows.Fixed Then
                Dim map As IDictionary = mCols.mItems(col).DataMap
                If map IsNot Nothing AndAlso map.Contains(v) Then
                    Dim m As Object = map(v)
                    Return If(m Is Nothing, "", m.ToString())
                End If
                Dim fmt As String = mCols.mItems(col).Format
                If fmt.Length = 0 Then fmt = mRows.mItems(row).Format
                If fmt.Length > 0 AndAlso TypeOf v Is IFormattable Then
                    Try
                        Return CType(v, IFormattable).ToString(fmt, CultureInfo.CurrentCulture)
                    Catch ex As FormatException
                    End Try
                End If
            End If
            Return v.ToString()
        End Function

        Public Function GetUserData(ByVal row As Integer, ByVal col As Integer) As Object
            RequireCell(row, col)
            Dim d As CellData = CellOf(row, col, False)
            Return If(d Is Nothing, Nothing, d.UserData)
        End Function

        Public Sub SetUserData(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
            RequireCell(row, col)
            Dim d As CellData = CellOf(row, col, value IsNot Nothing)
            If d IsNot Nothing Then d.UserData = value
        End Sub

        Public Sub SetCellImage(ByVal row As Integer, ByVal col As Integer, ByVal newImage As Image)
            RequireCell(row, col)
            Dim d As CellData = CellOf(row, col, newImage IsNot Nothing)
            If d IsNot Nothing Then
                d.Image = newImage
                InvalidateCell(row, col)
            End If
        End Sub

        ' Cells of a Boolean column (or holding a Boolean) show a check box.
        Private Function IsCheckCell(ByVal row As Integer, ByVal col As Integer) As Boolean
            If row < mRows.Fixed OrElse col < mCols.Fixed Then Return False
            Dim t As Type = mCols.mItems(col).DataType
            If t Is Nothing Then t = mRows.mItems(row).DataType
            If t IsNot Nothing Then Return t Is GetType(Boolean)
            Dim d As CellData = CellOf(row, col, False)
            Return d IsNot Nothing AndAlso TypeOf d.Value Is Boolean
        End Function

        Private Function IsChecked(ByVal row As Integer, ByVal col As Integer) As Boolean
            Dim v As Object = GetData(row, col)
            If v Is Nothing Then Return False
            If TypeOf v Is Boolean Then Return CBool(v)
            Try
                Return CBool(ConvertValue(v, GetType(Boolean)))
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetCellRange(ByVal row As Integer, ByVal col As Integer) As CellRange
            Return New CellRange(Me, row, col, row, col)
        End Function

        Public Function GetCellRange(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As CellRange
            Return New CellRange(Me, row1, col1, row2, col2)
        End Function

        ''' <summary>The selection as text (cells separated by tabs, rows by CR LF); setting pastes from the cursor.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Clip() As String
            Get
                Return Selection.Clip
            End Get
            Set(ByVal value As String)
                Dim rg As CellRange = Selection
                rg.Clip = value
            End Set
        End Property

        ''' <summary>Empties every cell of the given content (values, styles and images, user data).</summary>
        Public Sub Clear(ByVal flags As ClearFlags)
            FinishEditing(True)
            For Each rw As Row In mRows.mItems
                For Each c As Column In mCols.mItems
                    Dim d As CellData = rw.Cell(c, False)
                    If d Is Nothing Then Continue For
                    If (flags And ClearFlags.Content) <> 0 Then d.Value = Nothing
                    If (flags And ClearFlags.Style) <> 0 Then d.Style = Nothing : d.Image = Nothing
                    If (flags And ClearFlags.UserData) <> 0 Then d.UserData = Nothing
                    If d.IsEmpty() Then rw.mCells.Remove(c)
                Next
                If (flags And ClearFlags.Style) <> 0 Then rw.Style = Nothing
                If (flags And ClearFlags.UserData) <> 0 Then rw.UserData = Nothing
            Next
            For Each c As Column In mCols.mItems
                If (flags And ClearFlags.Style) <> 0 Then c.Style = Nothing
                If (flags And ClearFlags.UserData) <> 0 Then c.UserData = Nothing
            Next
            Invalidate()
        End Sub

        Public Sub RemoveItem(ByVal index As Integer)
            mRows.Remove(index)
        End Sub
#End Region

#Region "Cell styles"
        ''' <summary>The style given to the cell itself (Nothing when none).</summary>
        Public Function GetCellStyle(ByVal row As Integer, ByVal col As Integer) As CellStyle
            RequireCell(row, col)
            Dim d As CellData = CellOf(row, col, False)
            Return If(d Is Nothing, Nothing, d.Style)
        End Function

        Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal newStyle As CellStyle)
            RequireCell(row, col)
            Dim d As CellData = CellOf(row, col, newStyle IsNot Nothing)
            If d IsNot Nothing Then
                d.Style = newStyle
                InvalidateCell(row, col)
            End If
        End Sub

        ''' <summary>Gives the cell the grid's style of that name (none when there is no such style).</summary>
        Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal styleName As String)
            SetCellStyle(row, col, mStyles.Find(styleName))
        End Sub

        Private Function BaseStyleFor(ByVal row As Integer, ByVal col As Integer) As CellStyle
            If row < mRows.Fixed OrElse col < mCols.Fixed Then Return mStyles.Fixed
            Dim frozen As CellStyle = mStyles.Find("Frozen")
            If (row < mRows.Fixed + mRows.Frozen OrElse col < mCols.Fixed + mCols.Frozen) AndAlso frozen.DefinedElements <> StyleElementFlags.None Then Return frozen
            If ((row - mRows.Fixed) Mod 2) = 1 AndAlso mStyles.Alternate.DefinedElements <> StyleElementFlags.None Then Return mStyles.Alternate
            Return mStyles.Normal
        End Function

        ' The style (a layer or one it is based on, short of Normal) that defines the element.
        Private Shared Function Defines(ByVal s As CellStyle, ByVal flag As StyleElementFlags) As CellStyle
            Dim guard As Integer = 0
            While s IsNot Nothing AndAlso guard < 32
                If (s.DefinedElements And flag) <> 0 Then Return s
                If s.Name = "Normal" Then Return Nothing
                s = s.BaseStyle
                guard += 1
            End While
            Return Nothing
        End Function

        ''' <summary>The style a cell is drawn with: its own, its row's and its column's style (the
        ''' column's StyleFixed for heading cells) over the base style (Fixed, Frozen, Alternate or Normal).</summary>
        Public Function GetCellStyleDisplay(ByVal row As Integer, ByVal col As Integer) As CellStyle
            RequireCell(row, col)
            Return ComposeStyle(row, col, False, False)
        End Function

        ' As GetCellStyleDisplay, with the Highlight and Focus styles laid over when they apply.
        Private Function ComposeStyle(ByVal row As Integer, ByVal col As Integer, ByVal highlighted As Boolean, ByVal isCursor As Boolean) As CellStyle
            Dim layers As New List(Of CellStyle)(5)
            If isCursor AndAlso mStyles.Focus.DefinedElements <> StyleElementFlags.None Then layers.Add(mStyles.Focus)
            If highlighted Then layers.Add(mStyles.Highlight)
            Dim d As CellData = CellOf(row, col, False)
            If d IsNot Nothing AndAlso d.Style IsNot Nothing Then layers.Add(d.Style)
            If mRows.mItems(row).Style IsNot Nothing Then layers.Add(mRows.mItems(row).Style)
            If row < mRows.Fixed Then
                If mCols.mItems(col).StyleFixed IsNot Nothing Then layers.Add(mCols.mItems(col).StyleFixed)
            ElseIf mCols.mItems(col).Style IsNot Nothing Then
                layers.Add(mCols.mItems(col).Style)
            End If
            Dim baseStyle As CellStyle = BaseStyleFor(row, col)
            Dim result As CellStyle = baseStyle.Resolved()
            For Each flag As StyleElementFlags In New StyleElementFlags() {StyleElementFlags.BackColor, StyleElementFlags.ForeColor,
                    StyleElementFlags.Font, StyleElementFlags.TextAlign, StyleElementFlags.WordWrap, StyleElementFlags.Trimming, StyleElementFlags.Border}
                For Each layer As CellStyle In layers
                    Dim src As CellStyle = Defines(layer, flag)
                    If src Is Nothing Then Continue For
                    Select Case flag
                        Case StyleElementFlags.BackColor : result.BackColor = src.BackColor
                        Case StyleElementFlags.ForeColor : result.ForeColor = src.ForeColor
                        Case StyleElementFlags.Font : If src.Font IsNot Nothing Then result.Font = src.Font
                        Case StyleElementFlags.TextAlign : result.TextAlign = src.TextAlign
                        Case StyleElementFlags.WordWrap : result.WordWrap = src.WordWrap
                        Case StyleElementFlags.Trimming : result.Trimming = src.Trimming
                        Case StyleElementFlags.Border : result.Border.CopyFrom(src.Border)
                    End Select
                    Exit For
                Next
            Next
            result.mName = If(layers.Count > 0, layers(0).Name, baseStyle.Name)
            Return result
        End Function
#End Region

#Region "Cursor and selection"
        ''' <summary>The current row (-1 for none). Setting it moves the cursor and collapses the selection.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Row() As Integer
            Get
                Return mRow
            End Get
            Set(ByVal value As Integer)
                SelectCore(value, mCol, value, mColSel, False)
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Col() As Integer
            Get
                Return mCol
            End Get
            Set(ByVal value As Integer)
                SelectCore(mRow, value, mRowSel, value, False)
            End Set
        End Property

        ''' <summary>The row at the far end of the selection from the cursor.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property RowSel() As Integer
            Get
                Return mRowSel
            End Get
            Set(ByVal value As Integer)
                SelectCore(mRow, mCol, value, mColSel, False)
            End Set
        End Property

        ''' <summary>The selected block, normalized (r1 &lt;= r2, c1 &lt;= c2).</summary>
        <Browsable(False)>
        Public ReadOnly Property Selection() As CellRange
            Get
                Dim rg As New CellRange(Me, mRow, mCol, mRowSel, mColSel)
                rg.Normalize()
                Return rg
            End Get
        End Property

        Public Sub [Select](ByVal row As Integer, ByVal col As Integer)
            SelectCore(row, col, row, col, True)
        End Sub

        Public Sub [Select](ByVal row As Integer, ByVal col As Integer, ByVal show As Boolean)
            SelectCore(row, col, row, col, show)
        End Sub

        Public Sub [Select](ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            SelectCore(row1, col1, row2, col2, True)
        End Sub

        Public Sub [Select](ByVal rg As CellRange)
            SelectCore(rg.r1, rg.c1, rg.r2, rg.c2, True)
        End Sub

        ''' <summary>Moves the cursor to (row1, col1) and extends the selection to (row2, col2); with
        ''' show the grid scrolls the cursor into view. Raises BeforeRowColChange (which may cancel),
        ''' AfterRowColChange and AfterSelChange.</summary>
        Public Sub [Select](ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal show As Boolean)
            SelectCore(row1, col1, row2, col2, show)
        End Sub

        Private Function SelectCore(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal show As Boolean) As Boolean
            row1 = ClampIndex(row1, mRows.Count) : row2 = ClampIndex(row2, mRows.Count)
            col1 = ClampIndex(col1, mCols.Count) : col2 = ClampIndex(col2, mCols.Count)
            If row1 < 0 Then row2 = -1 Else If row2 < 0 Then row2 = row1
            If col1 < 0 Then col2 = -1 Else If col2 < 0 Then col2 = col1
            Dim cursorMoves As Boolean = row1 <> mRow OrElse col1 <> mCol
            If Not cursorMoves AndAlso row2 = mRowSel AndAlso col2 = mColSel Then
                If show AndAlso row1 >= 0 AndAlso col1 >= 0 Then ShowCell(row1, col1)
                Return True
            End If
            If cursorMoves Then
                If Not FinishEditing(False) Then Return False
                Dim ea As New RangeEventArgs(New CellRange(Me, mRow, mCol, mRow, mCol), New CellRange(Me, row1, col1, row1, col1))
                OnBeforeRowColChange(ea)
                If ea.Cancel Then Return False
            End If
            Dim oldSel As CellRange = Selection
            Dim oldRow As Integer = mRow, oldCol As Integer = mCol
            mRow = row1 : mCol = col1 : mRowSel = row2 : mColSel = col2
            SyncRowSelection()
            If show AndAlso mRow >= 0 AndAlso mCol >= 0 Then ShowCell(mRow, mCol)
            Invalidate()
            If cursorMoves Then OnAfterRowColChange(New RangeEventArgs(New CellRange(Me, oldRow, oldCol, oldRow, oldCol), New CellRange(Me, mRow, mCol, mRow, mCol)))
            OnAfterSelChange(New RangeEventArgs(oldSel, Selection))
            Return True
        End Function

        Private Shared Function ClampIndex(ByVal i As Integer, ByVal count As Integer) As Integer
            If i < 0 OrElse count = 0 Then Return -1
            Return Math.Min(i, count - 1)
        End Function

        ' In Row mode the rows' Selected flags follow the selection.
        Private Sub SyncRowSelection()
            If mSelectionMode <> SelectionModeEnum.Row Then Exit Sub
            Dim sel As CellRange = Selection
            For Each r As Row In mRows.mItems
                r.SetSelectedQuiet(mRow >= 0 AndAlso r.Index >= mRows.Fixed AndAlso sel.ContainsRow(r.Index))
            Next
        End Sub

        ' After rows or columns are added, removed or moved, the cursor is kept inside the grid.
        Friend Sub StructureChanged()
            If mRow >= mRows.Count OrElse mRowSel >= mRows.Count OrElse mCol >= mCols.Count OrElse mColSel >= mCols.Count Then
                mRow = Math.Min(mRow, mRows.Count - 1) : mRowSel = Math.Min(mRowSel, mRows.Count - 1)
                mCol = Math.Min(mCol, mCols.Count - 1) : mColSel = Math.Min(mColSel, mCols.Count - 1)
                If mRow < 0 OrElse mCol < 0 Then mRow = -1 : mCol = -1 : mRowSel = -1 : mColSel = -1
            End If
            LayoutChanged()
        End Sub
#End Region

#Region "Events"
        Public Event BeforeRowColChange As RangeEventHandler
        Public Event AfterRowColChange As RangeEventHandler
        Public Event AfterSelChange As RangeEventHandler
        Public Event BeforeScroll As RangeEventHandler
        Public Event AfterScroll As RangeEventHandler
        Public Event BeforeResizeColumn As RowColEventHandler
        Public Event AfterResizeColumn As RowColEventHandler
        Public Event BeforeFreezeColumn As RowColEventHandler
        Public Event AfterFreezeColumn As RowColEventHandler
        Public Event AfterFreezeRow As RowColEventHandler
        Public Event AfterDragColumn As DragRowColEventHandler
        Public Event BeforeSort As SortColEventHandler
        Public Event AfterSort As SortColEventHandler
        Public Event StartEdit As RowColEventHandler
        Public Event AfterEdit As RowColEventHandler
        Public Event ChangeEdit As EventHandler
        Public Event KeyDownEdit As KeyEditEventHandler
        Public Event KeyPressEdit As KeyPressEditEventHandler
        Public Event CellButtonClick As RowColEventHandler
        Public Event ComboCloseUp As RowColEventHandler
        Public Event CellChanged As RowColEventHandler
        Public Event CellChecked As RowColEventHandler
        Public Event OwnerDrawCell As OwnerDrawCellEventHandler
        Public Event BeforeDeleteRow As RowColEventHandler
        Public Event GridError As GridErrorEventHandler

        Protected Overridable Sub OnBeforeRowColChange(ByVal e As RangeEventArgs)
            RaiseEvent BeforeRowColChange(Me, e)
        End Sub
        Protected Overridable Sub OnAfterRowColChange(ByVal e As RangeEventArgs)
            RaiseEvent AfterRowColChange(Me, e)
        End Sub
        Protected Overridable Sub OnAfterSelChange(ByVal e As RangeEventArgs)
            RaiseEvent AfterSelChange(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeScroll(ByVal e As RangeEventArgs)
            RaiseEvent BeforeScroll(Me, e)
        End Sub
        Protected Overridable Sub OnAfterScroll(ByVal e As RangeEventArgs)
            RaiseEvent AfterScroll(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeResizeColumn(ByVal e As RowColEventArgs)
            RaiseEvent BeforeResizeColumn(Me, e)
        End Sub
        Protected Overridable Sub OnAfterResizeColumn(ByVal e As RowColEventArgs)
            RaiseEvent AfterResizeColumn(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeFreezeColumn(ByVal e As RowColEventArgs)
            RaiseEvent BeforeFreezeColumn(Me, e)
        End Sub
        Protected Overridable Sub OnAfterFreezeColumn(ByVal e As RowColEventArgs)
            RaiseEvent AfterFreezeColumn(Me, e)
        End Sub
        Protected Overridable Sub OnAfterFreezeRow(ByVal e As RowColEventArgs)
            RaiseEvent AfterFreezeRow(Me, e)
        End Sub
        Protected Overridable Sub OnAfterDragColumn(ByVal e As DragRowColEventArgs)
            RaiseEvent AfterDragColumn(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeSort(ByVal e As SortColEventArgs)
            RaiseEvent BeforeSort(Me, e)
        End Sub
        Protected Overridable Sub OnAfterSort(ByVal e As SortColEventArgs)
            RaiseEvent AfterSort(Me, e)
        End Sub
        Protected Overridable Sub OnStartEdit(ByVal e As RowColEventArgs)
            RaiseEvent StartEdit(Me, e)
        End Sub
        Protected Overridable Sub OnAfterEdit(ByVal e As RowColEventArgs)
            RaiseEvent AfterEdit(Me, e)
        End Sub
        Protected Overridable Sub OnChangeEdit(ByVal e As EventArgs)
            RaiseEvent ChangeEdit(Me, e)
        End Sub
        Protected Overridable Sub OnKeyDownEdit(ByVal e As KeyEditEventArgs)
            RaiseEvent KeyDownEdit(Me, e)
        End Sub
        Protected Overridable Sub OnKeyPressEdit(ByVal e As KeyPressEditEventArgs)
            RaiseEvent KeyPressEdit(Me, e)
        End Sub
        Protected Overridable Sub OnCellButtonClick(ByVal e As RowColEventArgs)
            RaiseEvent CellButtonClick(Me, e)
        End Sub
        Protected Overridable Sub OnComboCloseUp(ByVal e As RowColEventArgs)
            RaiseEvent ComboCloseUp(Me, e)
        End Sub
        Protected Overridable Sub OnCellChanged(ByVal e As RowColEventArgs)
            RaiseEvent CellChanged(Me, e)
        End Sub
        Protected Overridable Sub OnCellChecked(ByVal e As RowColEventArgs)
            RaiseEvent CellChecked(Me, e)
        End Sub
        Protected Overridable Sub OnOwnerDrawCell(ByVal e As OwnerDrawCellEventArgs)
            RaiseEvent OwnerDrawCell(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeDeleteRow(ByVal e As RowColEventArgs)
            RaiseEvent BeforeDeleteRow(Me, e)
        End Sub
        Protected Overridable Sub OnGridError(ByVal e As GridErrorEventArgs)
            RaiseEvent GridError(Me, e)
        End Sub
#End Region

    End Class

End Namespace

' Part of the PivotCubeX stand-in (see PivotCubeXControl.vb): the pivot grid of the control and its
' drawing settings. The grid is laid out from the cube and its map:
'   heading rows   0            the captions of the column dimensions over the data columns and
'                               the row totals caption over the row totals
'                  1 .. L       one row a column level, each member once at the start of its span
'                  L + 1        the measure names, and the row dimension captions over the row headers
'   data rows      one a row member (an upper level shown once at the start of its group), then the
'                  column totals row when column totals are on
'   columns        one a row level, then one a column member and measure, then the row totals
' where L is the number of column levels. Values are the sums of the facts that fall in the cell.
Imports System.Globalization
Imports PivotCubeXLib

''' <summary>How one kind of cell or toolbar is drawn. Colours are COLORREF values (red lowest).</summary>
Public Class CellDrawing
    Public Property Style As TxStyleType = TxStyleType.gssColor
    Public Property Color As UInteger
    Public Property FontColor As UInteger

    Friend Sub New(ByVal clrColor As UInteger)
        Color = clrColor
    End Sub

    Friend ReadOnly Property BackColor() As Drawing.Color
        Get
            Return ToColor(Color)
        End Get
    End Property

    Friend ReadOnly Property ForeColor() As Drawing.Color
        Get
            Return ToColor(FontColor)
        End Get
    End Property

    Friend Shared Function ToColor(ByVal clr As UInteger) As Drawing.Color
        Return Drawing.Color.FromArgb(CInt(clr And &HFFUI), CInt((clr >> 8) And &HFFUI), CInt((clr >> 16) And &HFFUI))
    End Function
End Class

Public Class GridCells
    Public ReadOnly Property Focused As New CellDrawing(&HFFE0C0UI)
    Public ReadOnly Property Selected As New CellDrawing(&HFFE0C0UI)
    Public ReadOnly Property Sort As New CellDrawing(&HFFFFFFUI)
    Public ReadOnly Property Negative As New CellDrawing(&HFFFFFFUI)
    Public ReadOnly Property Positive As New CellDrawing(&HFFFFFFUI)
    Public ReadOnly Property Zero As New CellDrawing(&HFFFFFFUI)
End Class

Public Class GridSettings
    Private ReadOnly mGrid As PivotGrid
    Private mColumnTotals As TxPivotGridTotalsType = TxPivotGridTotalsType.pvgtAtEnd
    Private mRowTotals As TxPivotGridTotalsType = TxPivotGridTotalsType.pvgtAtEnd

    Friend Sub New(ByVal grid As PivotGrid)
        mGrid = grid
    End Sub

    ''' <summary>The totals row under the rows (the totals of each column); off when disabled.</summary>
    Public Property ColumnTotals() As TxPivotGridTotalsType
        Get
            Return mColumnTotals
        End Get
        Set(ByVal value As TxPivotGridTotalsType)
            mColumnTotals = value
            mGrid.Rebuild()
        End Set
    End Property

    ''' <summary>The totals columns after the columns (the totals of each row); off when disabled.</summary>
    Public Property RowTotals() As TxPivotGridTotalsType
        Get
            Return mRowTotals
        End Get
        Set(ByVal value As TxPivotGridTotalsType)
            mRowTotals = value
            mGrid.Rebuild()
        End Set
    End Property

    Public Property ChartDropDownInColumn As Boolean
    Public Property ChartDropDownInView As Boolean
    Public Property DoubleBuffering As Boolean
    Public Property Lines As Boolean = True
    Public Property LineColor As UInteger = &HC0C0C0UI
    Public ReadOnly Property Background As New CellDrawing(&HFFFFFFUI)
    Public ReadOnly Property Dimension As New CellDrawing(&HE0E0E0UI)
End Class

Public Class GridSubtotalSettings
    Public Property DisableIfOnlyOne As Boolean = True
End Class

Public Class PivotGridProperties
    Friend Sub New(ByVal grid As PivotGrid)
        Specific = New GridSettings(grid)
    End Sub

    Public ReadOnly Property Cells As New GridCells
    Public ReadOnly Property ColumnHeader As New CellDrawing(&HE0E0E0UI)
    Public ReadOnly Property RowHeader As New CellDrawing(&HE0E0E0UI)
    Public ReadOnly Property Totals As New CellDrawing(&HF0F0F0UI)
    Public ReadOnly Property Specific As GridSettings
    Public ReadOnly Property Subtotals As New GridSubtotalSettings
End Class

''' <summary>The kinds of cell, for drawing.</summary>
Friend Enum CellKind
    Corner
    ColumnHeader
    RowHeader
    Value
    Total
End Enum

Public Class PivotGrid
    Private ReadOnly mOwner As PivotCubeXControl
    Private mCells As New List(Of String())
    Private mKinds As New List(Of CellKind())
    Private mValues As New List(Of Double())
    Private mintColumnCount As Integer
    ''' <summary>The row header columns, one a row level.</summary>
    Friend FixedColumns As Integer

    Friend Sub New(ByVal owner As PivotCubeXControl)
        mOwner = owner
        Settings = New PivotGridProperties(Me)
    End Sub

    Public ReadOnly Property Settings As PivotGridProperties
    Public Property MaxColWidth As Integer = 300
    Public Property FixedColWidth As Integer
    Public Property BorderStyle As TxActiveFormBorderStyle = TxActiveFormBorderStyle.afbSingle

    Public ReadOnly Property RowCount() As Integer
        Get
            Return mCells.Count
        End Get
    End Property

    Public ReadOnly Property ColumnCount() As Integer
        Get
            Return mintColumnCount
        End Get
    End Property

    ''' <summary>The text of a cell as the grid shows it; outside the grid the text is empty.</summary>
    Default Public ReadOnly Property Cells(ByVal Col As Integer, ByVal Row As Integer) As String
        Get
            If Row < 0 OrElse Row >= mCells.Count OrElse Col < 0 OrElse Col >= mintColumnCount Then Return ""
            Return mCells(Row)(Col)
        End Get
    End Property

    Friend Function Kind(ByVal col As Integer, ByVal row As Integer) As CellKind
        Return mKinds(row)(col)
    End Function

    Friend Function Value(ByVal col As Integer, ByVal row As Integer) As Double
        Return mValues(row)(col)
    End Function

    Friend Sub Rebuild()
        mOwner.RebuildGrid()
    End Sub

    ''' <summary>Lays the cube out by the map (see the top of this file).</summary>
    Friend Sub Build(ByVal cube As CubeData, ByVal map As PivotMap, ByVal blnHideEmptyRows As Boolean, ByVal blnHideEmptyColumns As Boolean)
        mCells = New List(Of String()) : mKinds = New List(Of CellKind()) : mValues = New List(Of Double())
        mintColumnCount = 0 : FixedColumns = 0
        If cube Is Nothing Then Exit Sub

        Dim rowDims() As Integer = map.RowDimensions.Select(Function(d) cube.Dimensions.IndexOf(d)).ToArray()
        Dim colDims() As Integer = map.ColumnDimensions.Select(Function(d) cube.Dimensions.IndexOf(d)).ToArray()
        Dim measures() As Integer = map.VisibleMeasures.Select(Function(m) cube.Measures.IndexOf(m)).ToArray()
        Dim rowKeys As List(Of String()) = MemberKeys(cube, rowDims, blnHideEmptyRows)
        Dim colKeys As List(Of String()) = MemberKeys(cube, colDims, blnHideEmptyColumns)
        Dim blnRowTotals As Boolean = Settings.Specific.RowTotals <> TxPivotGridTotalsType.pvgtDisabled AndAlso colDims.Length > 0
        Dim blnColumnTotals As Boolean = Settings.Specific.ColumnTotals <> TxPivotGridTotalsType.pvgtDisabled AndAlso rowDims.Length > 0

        ' Sums by row member, column member and measure.
        Dim sums As New Dictionary(Of String, Double())
        For f As Integer = 0 To cube.Keys.Count - 1
            Dim strKey As String = KeyText(cube.Keys(f), rowDims) & vbLf & KeyText(cube.Keys(f), colDims)
            Dim acc() As Double = Nothing
            If Not sums.TryGetValue(strKey, acc) Then
                ReDim acc(cube.Measures.Count - 1)
                For m As Integer = 0 To acc.Length - 1 : acc(m) = Double.NaN : Next
                sums(strKey) = acc
            End If
            For m As Integer = 0 To acc.Length - 1
                Dim dblValue As Double = cube.Values(f)(m)
                If Not Double.IsNaN(dblValue) Then acc(m) = If(Double.IsNaN(acc(m)), 0, acc(m)) + dblValue
            Next
        Next

        Dim intFirstData As Integer = rowDims.Length
        FixedColumns = intFirstData
        Dim intTotalCol As Integer = intFirstData + colKeys.Count * measures.Length
        mintColumnCount = intTotalCol + If(blnRowTotals, measures.Length, 0)
        Dim intLevels As Integer = colDims.Length

        ' Heading rows.
        For r As Integer = 0 To intLevels + 1
            AddRow(CellKind.ColumnHeader)
            For c As Integer = 0 To intFirstData - 1 : mKinds(r)(c) = CellKind.Corner : Next
        Next
        If intLevels > 0 AndAlso colKeys.Count > 0 Then mCells(0)(intFirstData) = String.Join(" / ", map.ColumnDimensions.ToArray())
        For c As Integer = 0 To colKeys.Count - 1
            For j As Integer = 0 To intLevels - 1
                If c = 0 OrElse KeyText(colKeys(c), j + 1) <> KeyText(colKeys(c - 1), j + 1) Then
                    mCells(j + 1)(intFirstData + c * measures.Length) = colKeys(c)(j)
                End If
            Next
            For m As Integer = 0 To measures.Length - 1
                mCells(intLevels + 1)(intFirstData + c * measures.Length + m) = cube.Measures(measures(m))
            Next
        Next
        If blnRowTotals Then
            mCells(0)(intTotalCol) = Language.Text("RowTotalName", "Total by ROWS")
            For m As Integer = 0 To measures.Length - 1
                mCells(intLevels + 1)(intTotalCol + m) = cube.Measures(measures(m))
                For r As Integer = 0 To intLevels + 1 : mKinds(r)(intTotalCol + m) = CellKind.Total : Next
            Next
        End If
        For i As Integer = 0 To rowDims.Length - 1
            mCells(intLevels + 1)(i) = map.RowDimensions(i)
        Next

        ' Data rows, then the column totals.
        Dim colTotals(mintColumnCount - 1) As Double
        For c As Integer = 0 To mintColumnCount - 1 : colTotals(c) = Double.NaN : Next
        For r As Integer = 0 To rowKeys.Count - 1
            Dim row As Integer = AddRow(CellKind.Value)
            For i As Integer = 0 To rowDims.Length - 1
                mKinds(row)(i) = CellKind.RowHeader
                If r = 0 OrElse KeyText(rowKeys(r), i + 1) <> KeyText(rowKeys(r - 1), i + 1) Then mCells(row)(i) = rowKeys(r)(i)
            Next
            For c As Integer = 0 To colKeys.Count - 1
                Dim acc() As Double = Nothing
                If Not sums.TryGetValue(String.Join(vbTab, rowKeys(r)) & vbLf & String.Join(vbTab, colKeys(c)), acc) Then Continue For
                For m As Integer = 0 To measures.Length - 1
                    Dim intCol As Integer = intFirstData + c * measures.Length + m
                    SetValue(row, intCol, acc(measures(m)))
                    If blnRowTotals Then SetValue(row, intTotalCol + m, Add(mValues(row)(intTotalCol + m), acc(measures(m))))
                Next
            Next
            For c As Integer = intFirstData To mintColumnCount - 1
                colTotals(c) = Add(colTotals(c), mValues(row)(c))
                If c >= intTotalCol Then mKinds(row)(c) = CellKind.Total
            Next
        Next
        If blnColumnTotals Then
            Dim row As Integer = AddRow(CellKind.Total)
            mCells(row)(0) = Language.Text("ColumnTotalName", "Total by COLUMNS")
            For c As Integer = intFirstData To mintColumnCount - 1 : SetValue(row, c, colTotals(c)) : Next
        End If
    End Sub

    Private Function AddRow(ByVal kind As CellKind) As Integer
        Dim cells(mintColumnCount - 1) As String
        Dim kinds(mintColumnCount - 1) As CellKind
        Dim values(mintColumnCount - 1) As Double
        For c As Integer = 0 To mintColumnCount - 1
            cells(c) = "" : kinds(c) = kind : values(c) = Double.NaN
        Next
        mCells.Add(cells) : mKinds.Add(kinds) : mValues.Add(values)
        Return mCells.Count - 1
    End Function

    Private Sub SetValue(ByVal row As Integer, ByVal col As Integer, ByVal dblValue As Double)
        mValues(row)(col) = dblValue
        mCells(row)(col) = If(Double.IsNaN(dblValue), "", dblValue.ToString("#,##0.##", CultureInfo.CurrentCulture))
    End Sub

    Private Shared Function Add(ByVal dblSum As Double, ByVal dblValue As Double) As Double
        If Double.IsNaN(dblValue) Then Return dblSum
        Return If(Double.IsNaN(dblSum), 0, dblSum) + dblValue
    End Function

    Private Shared Function KeyText(ByVal key() As String, ByVal dims() As Integer) As String
        Return String.Join(vbTab, dims.Select(Function(d) key(d)).ToArray())
    End Function

    ''' <summary>The first intLevels values of a member key, to tell where a span or group starts.</summary>
    Private Shared Function KeyText(ByVal key() As String, ByVal intLevels As Integer) As String
        Return String.Join(vbTab, key, 0, intLevels)
    End Function

    ''' <summary>
    ''' The members of a set of dimensions in sorted order: the combinations the facts hold when
    ''' empty ones are hidden, else every combination of the dimensions' members.
    ''' </summary>
    Private Shared Function MemberKeys(ByVal cube As CubeData, ByVal dims() As Integer, ByVal blnHideEmpty As Boolean) As List(Of String())
        Dim keys As New List(Of String())
        If blnHideEmpty Then
            Dim seen As New HashSet(Of String)
            For Each fact As String() In cube.Keys
                Dim key() As String = dims.Select(Function(d) fact(d)).ToArray()
                If seen.Add(String.Join(vbTab, key)) Then keys.Add(key)
            Next
        Else
            keys.Add(New String() {})
            For Each d As Integer In dims
                Dim members As List(Of String) = cube.Keys.Select(Function(k) k(d)).Distinct().ToList()
                Dim grown As New List(Of String())
                For Each key As String() In keys
                    For Each strMember As String In members
                        grown.Add(key.Concat(New String() {strMember}).ToArray())
                    Next
                Next
                keys = grown
            Next
        End If
        keys.Sort(AddressOf CompareKeys)
        Return keys
    End Function

    ''' <summary>Members compare as numbers where both are numbers, else as text.</summary>
    Private Shared Function CompareKeys(ByVal a() As String, ByVal b() As String) As Integer
        For i As Integer = 0 To a.Length - 1
            Dim dblA, dblB As Double
            Dim intResult As Integer
            If Double.TryParse(a(i), NumberStyles.Float, CultureInfo.InvariantCulture, dblA) AndAlso Double.TryParse(b(i), NumberStyles.Float, CultureInfo.InvariantCulture, dblB) Then
                intResult = dblA.CompareTo(dblB)
            Else
                intResult = String.Compare(a(i), b(i), StringComparison.CurrentCultureIgnoreCase)
            End If
            If intResult <> 0 Then Return intResult
        Next
        Return 0
    End Function
End Class

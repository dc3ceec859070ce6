' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid.C1FlexGrid): sorting,
' auto-sizing, the ColumnInfo layout text, and saving/loading the grid as delimited text
' (Excel output is written as comma-separated text).
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid

#Region "Sorting"
        ''' <summary>Sorts the data rows by one column.</summary>
        Public Sub Sort(ByVal order As SortFlags, ByVal col As Integer)
            Sort(order, col, col)
        End Sub

        ''' <summary>Sorts the data rows by the columns col1 to col2 (the first one first).</summary>
        Public Sub Sort(ByVal order As SortFlags, ByVal col1 As Integer, ByVal col2 As Integer)
            SortRows(order, mRows.Fixed, mRows.Count - 1, Math.Min(col1, col2), Math.Max(col1, col2))
        End Sub

        Private Sub SortRows(ByVal order As SortFlags, ByVal r1 As Integer, ByVal r2 As Integer, ByVal c1 As Integer, ByVal c2 As Integer)
            If c1 < 0 OrElse c2 >= mCols.Count Then Throw New IndexOutOfRangeException("Sort column is out of range.")
            FinishEditing(False)
            If r2 > r1 Then
                Dim keys As New List(Of Integer)
                For c As Integer = c1 To c2
                    keys.Add(c)
                Next
                Dim rows As New List(Of Row)
                For r As Integer = r1 To r2
                    rows.Add(mRows.mItems(r))
                Next
                Dim pos As New Dictionary(Of Row, Integer)
                For i As Integer = 0 To rows.Count - 1
                    pos(rows(i)) = i
                Next
                ' Equal keys keep their order (the old position breaks ties).
                Dim cmp As Comparison(Of Row) =
                    Function(a As Row, b As Row) As Integer
                        If (order And (SortFlags.Ascending Or SortFlags.Descending)) <> 0 Then
                            For Each c As Integer In keys
                                Dim res As Integer = CompareValues(a, b, c)
                                If (order And SortFlags.Descending) <> 0 Then res = -res
                                If res <> 0 Then Return res
                            Next
                        End If
                        Return pos(a).CompareTo(pos(b))
                    End Function
                rows.Sort(cmp)
                mRows.ReorderRange(r1, rows)
                mLayoutDirty = True
            End If
            ShowSortAt(order, c1)
            LayoutChanged()
        End Sub

        ' Empty cells first, then numbers, dates and Booleans by value, anything else as text.
        Private Function CompareValues(ByVal a As Row, ByVal b As Row, ByVal col As Integer) As Integer
            Dim da As CellData = a.Cell(mCols.mItems(col), False), db As CellData = b.Cell(mCols.mItems(col), False)
            Dim va As Object = If(da Is Nothing, Nothing, da.Value), vb As Object = If(db Is Nothing, Nothing, db.Value)
            If va Is Nothing OrElse (TypeOf va Is String AndAlso CStr(va).Length = 0) Then
                Return If(vb Is Nothing OrElse (TypeOf vb Is String AndAlso CStr(vb).Length = 0), 0, -1)
            End If
            If vb Is Nothing OrElse (TypeOf vb Is String AndAlso CStr(vb).Length = 0) Then Return 1
            If IsNumber(va) AndAlso IsNumber(vb) Then Return Convert.ToDouble(va).CompareTo(Convert.ToDouble(vb))
            If TypeOf va Is DateTime AndAlso TypeOf vb Is DateTime Then Return CDate(va).CompareTo(CDate(vb))
            If TypeOf va Is Boolean AndAlso TypeOf vb Is Boolean Then Return CBool(va).CompareTo(CBool(vb))
            Return String.Compare(va.ToString(), vb.ToString(), StringComparison.CurrentCulture)
        End Function

        Private Shared Function IsNumber(ByVal v As Object) As Boolean
            Return TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Double OrElse
                   TypeOf v Is Single OrElse TypeOf v Is Decimal OrElse TypeOf v Is Byte
        End Function

        ' A click on a column heading sorts by it, ascending first and then alternating; BeforeSort
        ' may cancel, AfterSort follows the sort.
        Private Sub SortByUser(ByVal col As Integer)
            If Not FinishEditing(False) Then Exit Sub
            Dim order As SortFlags = If(mCols.mItems(col).mSort = SortFlags.Ascending, SortFlags.Descending, SortFlags.Ascending)
            Dim e As New SortColEventArgs(col, order)
            OnBeforeSort(e)
            If e.Cancel Then Exit Sub
            Sort(order, col)
            OnAfterSort(New SortColEventArgs(col, order))
        End Sub

        ''' <summary>Shows the sort glyph for the order on a column without sorting.</summary>
        Public Sub ShowSortAt(ByVal order As SortFlags, ByVal col As Integer)
            For Each c As Column In mCols.mItems
                c.mSort = SortFlags.None
            Next
            If col >= 0 AndAlso col < mCols.Count Then
                mCols.mItems(col).mSort = order And (SortFlags.Ascending Or SortFlags.Descending)
                mSortColumn = mCols.mItems(col)
            Else
                mSortColumn = Nothing
            End If
            Invalidate()
        End Sub
#End Region

#Region "Auto size"
        Private Function MeasureCell(ByVal g As Graphics, ByVal row As Integer, ByVal col As Integer, ByVal maxWidth As Integer) As Size
            Dim st As CellStyle = ComposeStyle(row, col, False, False)
            Dim w As Integer = 6, h As Integer = 4
            Dim text As String = If(IsCheckCell(row, col), "", GetDataDisplay(row, col))
            If text.Length > 0 Then
                Dim flags As TextFormatFlags = TextFormatFlags.NoPrefix
                Dim sz As Size
                If maxWidth > 0 AndAlso st.WordWrap Then
                    sz = TextRenderer.MeasureText(g, text, st.Font, New Size(Math.Max(1, maxWidth - 6), Integer.MaxValue), flags Or TextFormatFlags.WordBreak)
                Else
                    sz = TextRenderer.MeasureText(g, text, st.Font, New Size(Integer.MaxValue, Integer.MaxValue), flags Or TextFormatFlags.SingleLine)
                End If
                w += sz.Width : h += sz.Height
            Else
                h += st.Font.Height
            End If
            Dim d As CellData = CellOf(row, col, False)
            If d IsNot Nothing AndAlso d.Image IsNot Nothing Then
                w += d.Image.Width + 2
                h = Math.Max(h, d.Image.Height + 4)
            End If
            If IsCheckCell(row, col) Then w = Math.Max(w, 17)
            If row = mRows.Fixed - 1 AndAlso mCols.mItems(col).mSort <> SortFlags.None Then w += 12
            Return New Size(w, h)
        End Function

        Public Sub AutoSizeCols()
            If mRows.Count = 0 OrElse mCols.Count = 0 Then Exit Sub
            AutoSizeCols(0, 0, mRows.Count - 1, mCols.Count - 1, 0, AutoSizeFlags.None)
        End Sub

        ''' <summary>Gives each column of the block the width of its widest cell in the block's rows,
        ''' plus extraSpace pixels (hidden rows skipped with IgnoreHidden).</summary>
        Public Sub AutoSizeCols(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal extraSpace As Integer, ByVal flags As AutoSizeFlags)
            If mRows.Count = 0 OrElse mCols.Count = 0 Then Exit Sub
            row1 = Math.Max(0, row1) : row2 = Math.Min(row2, mRows.Count - 1)
            col1 = Math.Max(0, col1) : col2 = Math.Min(col2, mCols.Count - 1)
            Dim widths As New Dictionary(Of Integer, Integer)
            Using g As Graphics = CreateGraphics()
                For c As Integer = col1 To col2
                    If (flags And AutoSizeFlags.IgnoreHidden) <> 0 AndAlso Not mCols.mItems(c).Visible Then Continue For
                    Dim w As Integer = 0
                    For r As Integer = row1 To row2
                        If (flags And AutoSizeFlags.IgnoreHidden) <> 0 AndAlso mRows.mItems(r).HeightDisplay = 0 Then Continue For
                        w = Math.Max(w, MeasureCell(g, r, c, 0).Width)
                    Next
                    widths(c) = w + extraSpace
                Next
            End Using
            For Each kv As KeyValuePair(Of Integer, Integer) In widths
                mCols.mItems(kv.Key).mSize = mCols.ClampSize(kv.Value)
            Next
            LayoutChanged()
        End Sub

        ' Gives a row the height of its tallest cell (text wrapped to the column width).
        Private Sub AutoSizeRow(ByVal row As Integer)
            Dim h As Integer = 0
            Using g As Graphics = CreateGraphics()
                For c As Integer = 0 To mCols.Count - 1
                    If mCols.mItems(c).Visible Then h = Math.Max(h, MeasureCell(g, row, c, mCols.mItems(c).WidthDisplay).Height)
                Next
            End Using
            mRows.mItems(row).mSize = mRows.ClampSize(h)
            LayoutChanged()
        End Sub
#End Region

#Region "ColumnInfo"
        ''' <summary>The column layout as text: "count,fixed,frozen,0,0,defaultWidth,Columns:" followed by
        ''' "index{Key:Value;...}" items ended by tabs (Width, Name, Caption, Visible, AllowEditing,
        ''' DataType, Format, TextAlign, ComboList).</summary>
        <Browsable(False)>
        Public Property ColumnInfo() As String
            Get
                Dim sb As New StringBuilder
                sb.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},0,0,{3},Columns:", mCols.Count, mCols.Fixed, mCols.Frozen, mCols.DefaultSize)
                For Each c As Column In mCols.mItems
                    Dim body As New StringBuilder
                    If c.mSize >= 0 Then body.Append("Width:" & c.mSize.ToString(CultureInfo.InvariantCulture) & ";")
                    If c.Name.Length > 0 Then body.Append("Name:""" & c.Name & """;")
                    If c.Caption.Length > 0 Then body.Append("Caption:""" & c.Caption & """;")
                    If Not c.Visible Then body.Append("Visible:False;")
                    If Not c.AllowEditing Then body.Append("AllowEditing:False;")
                    If c.DataType IsNot Nothing Then body.Append("DataType:" & c.DataType.FullName & ";")
                    If c.Format.Length > 0 Then body.Append("Format:""" & c.Format & """;")
                    If c.Style IsNot Nothing AndAlso (c.Style.DefinedElements And StyleElementFlags.TextAlign) <> 0 Then body.Append("TextAlign:" & c.TextAlign.ToString() & ";")
                    If c.ComboList.Length > 0 Then body.Append("ComboList:""" & c.ComboList & """;")
                    If body.Length > 0 Then sb.Append(c.Index.ToString(CultureInfo.InvariantCulture) & "{" & body.ToString() & "}" & vbTab)
                Next
                Return sb.ToString()
            End Get
            Set(ByVal value As String)
                If String.IsNullOrEmpty(value) Then Exit Property
                Dim mark As Integer = value.IndexOf("Columns:", StringComparison.Ordinal)
                Dim head As String = If(mark >= 0, value.Substring(0, mark), value)
                Dim nums() As String = head.Split(","c)
                Dim n As Integer
                If nums.Length > 0 AndAlso Integer.TryParse(nums(0).Trim(), n) Then mCols.Count = n
                If nums.Length > 1 AndAlso Integer.TryParse(nums(1).Trim(), n) Then mCols.Fixed = n
                If nums.Length > 2 AndAlso Integer.TryParse(nums(2).Trim(), n) Then mCols.Frozen = n
                If mark < 0 Then Exit Property
                For Each item As String In value.Substring(mark + 8).Split(New Char() {ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    Dim open As Integer = item.IndexOf("{"c), close As Integer = item.LastIndexOf("}"c)
                    Dim idx As Integer
                    If open <= 0 OrElse close < open OrElse Not Integer.TryParse(item.Substring(0, open).Trim(), idx) Then Continue For
                    If idx < 0 OrElse idx >= mCols.Count Then Continue For
                    Dim c As Column = mCols.mItems(idx)
                    For Each pair As String In SplitPairs(item.Substring(open + 1, close - open - 1))
                        Dim i As Integer = pair.IndexOf(":"c)
                        If i <= 0 Then Continue For
                        Dim key As String = pair.Substring(0, i).Trim()
                        Dim v As String = pair.Substring(i + 1).Trim()
                        If v.Length >= 2 AndAlso v.StartsWith("""") AndAlso v.EndsWith("""") Then v = v.Substring(1, v.Length - 2)
                        Select Case key.ToLowerInvariant()
                            Case "width" : c.Width = Integer.Parse(v, CultureInfo.InvariantCulture)
                            Case "name" : c.Name = v
                            Case "caption" : c.Caption = v
                            Case "visible" : c.Visible = Boolean.Parse(v)
                            Case "allowediting" : c.AllowEditing = Boolean.Parse(v)
                            Case "datatype" : c.DataType = Type.GetType(v, False, True)
                            Case "format" : c.Format = v
                            Case "textalign" : c.TextAlign = CType([Enum].Parse(GetType(TextAlignEnum), v, True), TextAlignEnum)
                            Case "combolist" : c.ComboList = v
                        End Select
                    Next
                Next
                LayoutChanged()
            End Set
        End Property

        ' Splits "a:1;b:""x;y"";" at the semicolons outside quotes.
        Private Shared Function SplitPairs(ByVal body As String) As List(Of String)
            Dim list As New List(Of String)
            Dim sb As New StringBuilder
            Dim quoted As Boolean = False
            For Each ch As Char In body
                If ch = """"c Then quoted = Not quoted
                If ch = ";"c AndAlso Not quoted Then
                    list.Add(sb.ToString()) : sb.Length = 0
                Else
                    sb.Append(ch)
                End If
            Next
            If sb.Length > 0 Then list.Add(sb.ToString())
            Return list
        End Function
#End Region

#Region "Files"
        Public Sub SaveGrid(ByVal fileName As String, ByVal format As FileFormatEnum)
            SaveGrid(fileName, format, FileFlags.None)
        End Sub

        ''' <summary>Writes the grid as comma (TextComma, Excel) or tab (TextTab, TextCustom) separated
        ''' text: the data cells, with IncludeFixedCells also the fixed ones, with VisibleOnly only the
        ''' shown rows and columns.</summary>
        Public Sub SaveGrid(ByVal fileName As String, ByVal format As FileFormatEnum, ByVal flags As FileFlags)
            FinishEditing(False)
            Dim sep As Char = If(format = FileFormatEnum.TextComma OrElse format = FileFormatEnum.Excel, ","c, ControlChars.Tab)
            Dim firstRow As Integer = If((flags And FileFlags.IncludeFixedCells) <> 0, 0, mRows.Fixed)
            Dim firstCol As Integer = If((flags And FileFlags.IncludeFixedCells) <> 0, 0, mCols.Fixed)
            Dim sb As New StringBuilder
            For r As Integer = firstRow To mRows.Count - 1
                Dim rw As Row = mRows.mItems(r)
                If (flags And FileFlags.VisibleOnly) <> 0 AndAlso rw.HeightDisplay = 0 Then Continue For
                Dim first As Boolean = True
                For c As Integer = firstCol To mCols.Count - 1
                    If (flags And FileFlags.VisibleOnly) <> 0 AndAlso mCols.mItems(c).WidthDisplay = 0 Then Continue For
                    If Not first Then sb.Append(sep)
                    first = False
                    Dim v As Object = GetData(r, c)
                    sb.Append(QuoteField(If(v Is Nothing, "", Convert.ToString(v, CultureInfo.CurrentCulture)), sep))
                Next
                sb.Append(vbCrLf)
            Next
            File.WriteAllText(fileName, sb.ToString(), Encoding.UTF8)
        End Sub

        Private Shared Function QuoteField(ByVal text As String, ByVal sep As Char) As String
            If text.IndexOf(sep) >= 0 OrElse text.IndexOf(""""c) >= 0 OrElse text.IndexOf(ControlChars.Cr) >= 0 OrElse text.IndexOf(ControlChars.Lf) >= 0 Then
                Return """" & text.Replace("""", """""") & """"
            End If
            Return text
        End Function

        ''' <summary>Writes the grid for Excel, as comma-separated text.</summary>
        Public Sub SaveExcel(ByVal fileName As String, ByVal flags As FileFlags)
            SaveGrid(fileName, FileFormatEnum.Excel, flags)
        End Sub

        ''' <summary>Writes the grid for Excel, as comma-separated text (a text file has no sheet name).</summary>
        Public Sub SaveExcel(ByVal fileName As String, ByVal sheetName As String, ByVal flags As FileFlags)
            SaveGrid(fileName, FileFormatEnum.Excel, flags)
        End Sub

        ''' <summary>Fills the grid from comma (TextComma, Excel) or tab separated text: one row per line
        ''' below the fixed rows and right of the fixed columns, the rows and columns grown or shrunk
        ''' to fit. A binary Excel workbook is refused with an IOException.</summary>
        Public Sub LoadGrid(ByVal fileName As String, ByVal format As FileFormatEnum)
            FinishEditing(True)
            Dim bytes() As Byte = File.ReadAllBytes(fileName)
            If bytes.Length >= 4 AndAlso ((bytes(0) = &HD0 AndAlso bytes(1) = &HCF AndAlso bytes(2) = &H11 AndAlso bytes(3) = &HE0) OrElse
                                          (bytes(0) = &H50 AndAlso bytes(1) = &H4B AndAlso bytes(2) = 3 AndAlso bytes(3) = 4)) Then
                Throw New IOException("'" & fileName & "' is a binary Excel workbook; only comma-separated text can be loaded.")
            End If
            Dim text As String
            Using sr As New StreamReader(New MemoryStream(bytes), Encoding.Default, True)
                text = sr.ReadToEnd()
            End Using
            Dim sep As Char = If(format = FileFormatEnum.TextComma OrElse format = FileFormatEnum.Excel, ","c, ControlChars.Tab)
            Dim records As List(Of List(Of String)) = ParseDelimited(text, sep)
            Dim firstRow As Integer = mRows.Fixed
            Dim firstCol As Integer = mCols.Fixed
            Dim width As Integer = 0
            For Each rec As List(Of String) In records
                width = Math.Max(width, rec.Count)
            Next
            Dim oldRedraw As Boolean = mRedraw
            mRedraw = False
            Try
                mRows.Count = firstRow + records.Count
                mCols.Count = firstCol + width
                For r As Integer = firstRow To mRows.Count - 1
                    mRows.mItems(r).mCells.Clear()
                Next
                For i As Integer = 0 To records.Count - 1
                    Dim rw As Row = mRows.mItems(firstRow + i)
                    For j As Integer = 0 To records(i).Count - 1
                        If records(i)(j).Length > 0 Then rw.Cell(mCols.mItems(firstCol + j), True).Value = records(i)(j)
                    Next
                Next
            Finally
                mRedraw = oldRedraw
            End Try
            StructureChanged()
        End Sub

        ' Splits delimited text into records, honouring double-quoted fields (which may hold the
        ' separator, doubled quotes and line breaks).
        Private Shared Function ParseDelimited(ByVal text As String, ByVal sep As Char) As List(Of List(Of String))
            Dim records As New List(Of List(Of String))
            Dim rec As New List(Of String)
            Dim field As New StringBuilder
            Dim quoted As Boolean = False
            Dim atFieldStart As Boolean = True
            Dim i As Integer = 0
            While i < text.Length
                Dim ch As Char = text(i)
                If quoted Then
                    If ch = """"c Then
                        If i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                            field.Append(""""c) : i += 1
                        Else
                            quoted = False
                        End If
                    Else
                        field.Append(ch)
                    End If
                ElseIf ch = """"c AndAlso atFieldStart Then
                    quoted = True
                    atFieldStart = False
                ElseIf ch = sep Then
                    rec.Add(field.ToString()) : field.Length = 0 : atFieldStart = True
                ElseIf ch = ControlChars.Cr OrElse ch = ControlChars.Lf Then
                    If ch = ControlChars.Cr AndAlso i + 1 < text.Length AndAlso text(i + 1) = ControlChars.Lf Then i += 1
                    rec.Add(field.ToString()) : field.Length = 0 : atFieldStart = True
                    records.Add(rec)
                    rec = New List(Of String)
                Else
                    field.Append(ch)
                    atFieldStart = False
                End If
                i += 1
            End While
            If field.Length > 0 OrElse rec.Count > 0 Then
                rec.Add(field.ToString())
                records.Add(rec)
            End If
            Return records
        End Function
#End Region

    End Class

End Namespace

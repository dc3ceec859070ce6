Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils

Namespace Global.SoltaVel

    ''' <summary>
    ''' The grid frmPowerGrid shows: a comma-separated (or tab-delimited) text file whose first line
    ''' holds the column headings, to sort, group with subtotals, total, filter, hide columns of,
    ''' zoom, copy, print and save again. Column 0 holds the row headings and column 1 the outline
    ''' tree and the grand total caption (shown only while there are totals); the file's columns
    ''' start at column 2. A column whose first draderexNumRowsToCheck values are all plain numbers
    ''' holds numbers, so that it sorts by value and can be totalled. The menus of the form follow
    ''' the grid through its events.
    ''' </summary>
    Public Class PowerGrid
        Inherits C1FlexGrid

        Private Const TreeCol As Integer = 1
        Private Const FirstDataCol As Integer = 2
        Private Const GroupCaption As String = "Total for {0}"
        Private Const GrandTotalCaption As String = "Grand Total"
        ' Tree levels 1 to 7: at most six grouped columns.
        Private Const MaxGroupCols As Integer = 6

        Public Event draderexRowOfRows(ByVal iRow As Integer, ByVal iRows As Integer, ByVal iCol As Integer, ByVal iCols As Integer)
        Public Event draderexFileLoaded()
        Public Event draderexColsSelected(ByVal Selected As Boolean, ByVal range As CellRange)
        Public Event draderexColsHidden(ByVal hidden As Boolean)
        Public Event draderexTotalCol(ByVal enabled As Boolean, ByVal checked As Boolean)
        Public Event draderexTreeLevel(ByVal level As Short)
        Public Event draderexGroup(ByVal currentTreeLevel As Short, ByVal sortAscending As Boolean)
        Public Event draderexZoomLevel(ByVal level As Short)
        Public Event draderexSort(ByVal sorted As Boolean)
        Public Event draderexFiltering(ByVal filtered As Boolean)

        Private mGridTextFile As String = ""
        Private mSeparator As Char = ","c
        Private mUtf8Mark As Boolean
        Private mAutoZoom As Boolean
        Private mExtendLastColumn As Boolean
        Private mNumRowsToCheck As Integer = 100
        Private mZoomPercentage As Short = 100
        Private mBaseFont As Font
        Private ReadOnly mBaseWidths As New Dictionary(Of Column, Integer)
        Private ReadOnly mNumericCols As New List(Of Column)
        Private ReadOnly mTotalCols As New List(Of Column)
        Private mTreeColumn As Column
        Private mGroupCols As Integer
        Private mLastGroupCols As Integer = 1
        Private mGroupAscending As Boolean = True
        Private mColsSelected As Boolean
        Private mFiltered As Boolean
        Private mMouseDownAt As Point
        Private ReadOnly mContextMenu As New ContextMenu

        Public Sub New()
            MyBase.New()
            ' Sorting is done through the menus; a click on a heading selects its column.
            AllowSorting = AllowSortingEnum.None
            Rows.Count = Rows.Fixed
            InitializeContextMenu()
        End Sub

#Region "Properties"
        ''' <summary>The file shown; setting a file name loads it.</summary>
        Public Property draderexGridTextFile() As String
            Get
                Return mGridTextFile
            End Get
            Set(ByVal value As String)
                If value Is Nothing OrElse value.Length = 0 Then
                    mGridTextFile = ""
                Else
                    draderexLoadGridFile(value)
                End If
            End Set
        End Property

        ''' <summary>Zooms the columns to fill the grid's width (again whenever the grid is resized).</summary>
        Public Property draderexAutoZoom() As Boolean
            Get
                Return mAutoZoom
            End Get
            Set(ByVal value As Boolean)
                mAutoZoom = value
                ApplyZoom()
            End Set
        End Property

        ''' <summary>The grid's setting for widening the last column to the grid's right edge (Reset
        ''' goes back to it).</summary>
        Public Property draderexExtendLastColumn() As Boolean
            Get
                Return mExtendLastColumn
            End Get
            Set(ByVal value As Boolean)
                mExtendLastColumn = value
                ExtendLastCol = value
            End Set
        End Property

        ''' <summary>How many rows of a new file are looked at to tell number columns and to size the columns.</summary>
        Public Property draderexNumRowsToCheck() As Integer
            Get
                Return mNumRowsToCheck
            End Get
            Set(ByVal value As Integer)
                mNumRowsToCheck = value
            End Set
        End Property

        ''' <summary>The zoom in percent of the grid's own font and column widths.</summary>
        Public Property draderexZoomPercentage() As Short
            Get
                Return mZoomPercentage
            End Get
            Set(ByVal value As Short)
                If value <= 0 Then Exit Property
                mZoomPercentage = value
                ApplyZoom()
            End Set
        End Property

        ''' <summary>True while the grid is sorted and grouped with subtotals. Setting False removes the
        ''' groups; setting True groups again by the columns last grouped on.</summary>
        Public Property SortingAndGrouping() As Boolean
            Get
                Return mGroupCols > 0
            End Get
            Set(ByVal value As Boolean)
                If value = (mGroupCols > 0) OrElse Rows.Count <= Rows.Fixed Then Exit Property
                If value Then
                    GroupBy(mLastGroupCols, mGroupAscending)
                Else
                    mGroupCols = 0
                    ApplyTotals()
                    RaiseEvent draderexSort(True)
                    UpdateTotalState()
                End If
            End Set
        End Property
#End Region

#Region "Files"
        ''' <summary>Loads a CSV or text file (asked for when no name is given).</summary>
        Public Sub draderexLoadGridFile(Optional ByVal fileName As String = "")
            Try
                If fileName Is Nothing OrElse fileName.Length = 0 Then
                    Using dlg As New OpenFileDialog
                        dlg.Title = "Load CSV File"
                        dlg.Filter = "CSV Files (*.csv)|*.csv|Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
                        If mGridTextFile.Length > 0 Then dlg.InitialDirectory = Path.GetDirectoryName(Path.GetFullPath(mGridTextFile))
                        If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                        fileName = dlg.FileName
                    End Using
                End If
                Cursor = Cursors.WaitCursor
                LoadTheFile(fileName)
                RaiseEvent draderexFileLoaded()
                RaiseEvent draderexFiltering(False)
                UpdateTotalState()
                RaiseRowOfRows()
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexLoadGridFile.", ex)
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub

        Private Sub LoadTheFile(ByVal fileName As String)
            Dim sep As Char = SeparatorOf(fileName)
            BeginUpdate()
            Try
                Subtotal(AggregateEnum.Clear)
                mGroupCols = 0
                mFiltered = False
                mTotalCols.Clear()
                mNumericCols.Clear()
                mBaseWidths.Clear()
                If mBaseFont Is Nothing Then mBaseFont = Font Else Font = mBaseFont
                Rows.Count = Rows.Fixed
                Cols.Count = Cols.Fixed
                LoadGrid(fileName, If(sep = ","c, FileFormatEnum.TextComma, FileFormatEnum.TextTab))
                ' The first line holds the headings.
                If Rows.Count > Rows.Fixed Then
                    For c As Integer = Cols.Fixed To Cols.Count - 1
                        Me(0, c) = Me(Rows.Fixed, c)
                    Next
                    Rows.Remove(Rows.Fixed)
                End If
                mTreeColumn = Cols.Insert(TreeCol)
                mTreeColumn.Visible = False
                mTreeColumn.AllowDragging = False
                mTreeColumn.AllowEditing = False
                Tree.Column = TreeCol
                For c As Integer = FirstDataCol To Cols.Count - 1
                    FindNumbers(Cols(c))
                Next
                AutoSizeCols(0, 0, Math.Min(Rows.Count - 1, Rows.Fixed + mNumRowsToCheck), Cols.Count - 1, 6, AutoSizeFlags.None)
                Cols(0).Width = 12
                For c As Integer = 0 To Cols.Count - 1
                    mBaseWidths(Cols(c)) = Cols(c).Width
                Next
                mBaseWidths(mTreeColumn) = TreeColWidth()
                mGridTextFile = fileName
                mSeparator = sep
                mUtf8Mark = HasUtf8Mark(fileName)
                ApplyZoom()
                If Rows.Count > Rows.Fixed AndAlso Cols.Count > FirstDataCol Then [Select](Rows.Fixed, FirstDataCol)
            Finally
                EndUpdate()
            End Try
        End Sub

        ' A .csv file is comma-separated; another file is tab-delimited when its first line holds a tab.
        Private Shared Function SeparatorOf(ByVal fileName As String) As Char
            If String.Equals(Path.GetExtension(fileName), ".csv", StringComparison.OrdinalIgnoreCase) Then Return ","c
            Using sr As New StreamReader(fileName, Encoding.Default, True)
                Dim first As String = sr.ReadLine()
                If first IsNot Nothing AndAlso first.IndexOf(ControlChars.Tab) >= 0 Then Return ControlChars.Tab
            End Using
            Return ","c
        End Function

        Private Shared Function HasUtf8Mark(ByVal fileName As String) As Boolean
            Dim head(2) As Byte
            Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Return fs.Read(head, 0, 3) = 3 AndAlso head(0) = &HEF AndAlso head(1) = &HBB AndAlso head(2) = &HBF
            End Using
        End Function

        ' A column whose first values (up to draderexNumRowsToCheck, empty ones not counted) are all
        ' plain numbers holds numbers: its number texts are stored as numbers.
        Private Sub FindNumbers(ByVal col As Column)
            Dim seen As Integer = 0
            For r As Integer = Rows.Fixed To Rows.Count - 1
                If seen >= mNumRowsToCheck Then Exit For
                Dim v As Object = Me(r, col.Index)
                If v Is Nothing OrElse v.ToString().Length = 0 Then Continue For
                If Not IsPlainNumber(v.ToString()) Then Exit Sub
                seen += 1
            Next
            If seen = 0 Then Exit Sub
            mNumericCols.Add(col)
            StoreNumbers(col, Rows.Fixed, Rows.Count - 1)
        End Sub

        Private Sub StoreNumbers(ByVal col As Column, ByVal r1 As Integer, ByVal r2 As Integer)
            For r As Integer = r1 To r2
                Dim v As Object = Me(r, col.Index)
                If TypeOf v Is String AndAlso IsPlainNumber(CStr(v)) Then Me(r, col.Index) = Decimal.Parse(CStr(v), CultureInfo.CurrentCulture)
            Next
        End Sub

        ' A number written as the number is written back (so "007" or "1,000" stay text).
        Private Shared Function IsPlainNumber(ByVal text As String) As Boolean
            Dim d As Decimal
            Return Decimal.TryParse(text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture, d) AndAlso
                   d.ToString(CultureInfo.CurrentCulture) = text
        End Function

        ''' <summary>Saves the data: the headings and every data row (filtered ones too, subtotals not)
        ''' of every column, in the grid's order. The file is asked for when no name is given.</summary>
        Public Sub draderexSaveToFile(Optional ByVal fileName As String = "")
            Try
                fileName = AskSaveName(fileName, "Save CSV File")
                If fileName.Length = 0 Then Exit Sub
                WriteFile(fileName, False)
                mGridTextFile = fileName
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexSaveToFile.", ex)
            End Try
        End Sub

        ''' <summary>Saves the grid as laid out: the shown columns and rows, subtotal and grand total
        ''' rows included. The file is asked for when no name is given.</summary>
        Public Sub draderexSaveLayoutToFile(Optional ByVal fileName As String = "")
            Try
                fileName = AskSaveName(fileName, "Save CSV w/Layout")
                If fileName.Length = 0 Then Exit Sub
                WriteFile(fileName, True)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexSaveLayoutToFile.", ex)
            End Try
        End Sub

        Private Function AskSaveName(ByVal fileName As String, ByVal title As String) As String
            If fileName IsNot Nothing AndAlso fileName.Length > 0 Then Return fileName
            Using dlg As New SaveFileDialog
                dlg.Title = title
                dlg.Filter = "CSV Files (*.csv)|*.csv|Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
                If mGridTextFile.Length > 0 Then
                    dlg.InitialDirectory = Path.GetDirectoryName(Path.GetFullPath(mGridTextFile))
                    dlg.FileName = Path.GetFileName(mGridTextFile)
                End If
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return ""
                Return dlg.FileName
            End Using
        End Function

        Private Sub WriteFile(ByVal fileName As String, ByVal layout As Boolean)
            FinishEditing(False)
            Dim sep As Char = If(String.Equals(Path.GetExtension(fileName), ".csv", StringComparison.OrdinalIgnoreCase), ","c, mSeparator)
            Dim shown As New List(Of Integer)
            For c As Integer = If(layout, TreeCol, FirstDataCol) To Cols.Count - 1
                If Not layout OrElse Cols(c).Visible Then shown.Add(c)
            Next
            Dim sb As New StringBuilder
            For r As Integer = 0 To Rows.Count - 1
                If r >= Rows.Fixed AndAlso If(layout, Not Rows(r).Visible, Rows(r).IsNode) Then Continue For
                Dim fields As New List(Of String)
                For Each c As Integer In shown
                    Dim v As Object = Me(r, c)
                    fields.Add(QuoteField(If(v Is Nothing, "", Convert.ToString(v, CultureInfo.CurrentCulture)), sep))
                Next
                sb.Append(String.Join(sep, fields)).Append(vbCrLf)
            Next
            ' Written as the file was read: UTF-8 with its mark, or else the system's code page.
            If mUtf8Mark Then
                File.WriteAllText(fileName, sb.ToString(), New UTF8Encoding(True))
            Else
                File.WriteAllBytes(fileName, Encoding.Default.GetBytes(sb.ToString()))
            End If
        End Sub

        Private Shared Function QuoteField(ByVal text As String, ByVal sep As Char) As String
            If text.IndexOf(sep) >= 0 OrElse text.IndexOf(""""c) >= 0 OrElse text.IndexOf(ControlChars.Cr) >= 0 OrElse text.IndexOf(ControlChars.Lf) >= 0 Then
                Return """" & text.Replace("""", """""") & """"
            End If
            Return text
        End Function
#End Region

#Region "Print, copy, paste"
        Private ReadOnly Property DocumentName() As String
            Get
                Return If(mGridTextFile.Length > 0, Path.GetFileName(mGridTextFile), "PowerGrid")
            End Get
        End Property

        Public Sub draderexPrintPreview()
            Try
                PrintGrid(DocumentName, PrintGridFlags.FitToPageWidth Or PrintGridFlags.ShowPreviewDialog)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexPrintPreview.", ex)
            End Try
        End Sub

        Public Sub draderexPrintTheGrid()
            Try
                PrintGrid(DocumentName, PrintGridFlags.FitToPageWidth Or PrintGridFlags.ShowPrintDialog)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexPrintTheGrid.", ex)
            End Try
        End Sub

        ''' <summary>Copies the selected cells, or the whole grid with its headings when one cell is
        ''' selected, as shown (hidden rows and columns left out), tab-delimited.</summary>
        Public Sub draderexCopyGrid()
            Try
                Dim sel As CellRange = Selection
                Dim r1 As Integer = sel.r1, r2 As Integer = sel.r2, c1 As Integer = Math.Max(TreeCol, sel.c1), c2 As Integer = sel.c2
                If sel.r1 = sel.r2 AndAlso sel.c1 = sel.c2 Then
                    r1 = 0 : r2 = Rows.Count - 1 : c1 = TreeCol : c2 = Cols.Count - 1
                End If
                Dim sb As New StringBuilder
                For r As Integer = r1 To r2
                    If Not Rows(r).Visible Then Continue For
                    Dim fields As New List(Of String)
                    For c As Integer = c1 To c2
                        If Not Cols(c).Visible Then Continue For
                        Dim v As Object = Me(r, c)
                        fields.Add(If(v Is Nothing, "", Convert.ToString(v, CultureInfo.CurrentCulture)))
                    Next
                    If sb.Length > 0 Then sb.Append(vbCrLf)
                    sb.Append(String.Join(vbTab, fields))
                Next
                If sb.Length > 0 Then Clipboard.SetText(sb.ToString())
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexCopyGrid.", ex)
            End Try
        End Sub

        ''' <summary>Pastes tab-delimited text from the clipboard at the cursor (into the selection
        ''' when more than one cell is selected); numbers pasted into number columns are numbers.</summary>
        Public Sub draderexPaste()
            Try
                If Not AllowEditing OrElse Row < Rows.Fixed OrElse Col < FirstDataCol OrElse Not Clipboard.ContainsText() Then Exit Sub
                Clip = Clipboard.GetText()
                For Each c As Column In mNumericCols
                    StoreNumbers(c, Rows.Fixed, Rows.Count - 1)
                Next
                If mGroupCols > 0 OrElse mTotalCols.Count > 0 Then ApplyTotals()
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexPaste.", ex)
            End Try
        End Sub
#End Region

#Region "Columns, totals, sorting and grouping"
        ' The selected data columns (first and last; last < first when none).
        Private Sub SelectedDataCols(ByRef c1 As Integer, ByRef c2 As Integer)
            Dim sel As CellRange = Selection
            c1 = Math.Max(FirstDataCol, sel.c1)
            c2 = Math.Min(Cols.Count - 1, sel.c2)
        End Sub

        ''' <summary>Hides the selected columns.</summary>
        Public Sub draderexHideCol()
            Try
                Dim c1, c2 As Integer
                SelectedDataCols(c1, c2)
                If c2 < c1 Then Exit Sub
                For c As Integer = c1 To c2
                    Cols(c).Visible = False
                Next
                ApplyZoom()
                ' The cursor goes to the first column still shown.
                For c As Integer = FirstDataCol To Cols.Count - 1
                    If Cols(c).Visible Then
                        [Select](Math.Max(Rows.Fixed, Row), c)
                        Exit For
                    End If
                Next
                RaiseEvent draderexColsHidden(True)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexHideCol.", ex)
            End Try
        End Sub

        Public Sub draderexShowAllHiddenCols()
            Try
                For c As Integer = FirstDataCol To Cols.Count - 1
                    Cols(c).Visible = True
                Next
                ApplyZoom()
                RaiseEvent draderexColsHidden(False)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexShowAllHiddenCols.", ex)
            End Try
        End Sub

        ''' <summary>Adds a grand total of the current (number) column, or takes it away again.</summary>
        Public Sub draderexTotalColumn()
            Try
                If mGroupCols > 0 OrElse Col < FirstDataCol Then Exit Sub
                Dim c As Column = Cols(Col)
                If mTotalCols.Contains(c) Then
                    mTotalCols.Remove(c)
                ElseIf mNumericCols.Contains(c) Then
                    mTotalCols.Add(c)
                Else
                    Exit Sub
                End If
                ApplyTotals()
                UpdateTotalState()
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexTotalColumn.", ex)
            End Try
        End Sub

        ''' <summary>Sorts the data rows by the selected columns (the groups go; totalled columns keep
        ''' their grand total).</summary>
        Public Sub draderexSortGrid(ByVal ascending As Boolean)
            Try
                Dim c1, c2 As Integer
                SelectedDataCols(c1, c2)
                If c2 < c1 OrElse Rows.Count <= Rows.Fixed Then Exit Sub
                mGroupCols = 0
                Subtotal(AggregateEnum.Clear)
                Sort(If(ascending, SortFlags.Ascending, SortFlags.Descending), c1, c2)
                ApplyTotals()
                RaiseEvent draderexSort(True)
                UpdateTotalState()
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexSortGrid.", ex)
            End Try
        End Sub

        ''' <summary>Groups the rows by the columns from the first one to the last selected (sorted in
        ''' that order), with a subtotal row above each group and a grand total of every number column.</summary>
        Public Sub draderexSortTotalGroups(ByVal ascending As Boolean)
            Try
                Dim c1, c2 As Integer
                SelectedDataCols(c1, c2)
                GroupBy(Math.Max(1, c2 - FirstDataCol + 1), ascending)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexSortTotalGroups.", ex)
            End Try
        End Sub

        Private Sub GroupBy(ByVal groupCols As Integer, ByVal ascending As Boolean)
            If Rows.Count <= Rows.Fixed OrElse Cols.Count <= FirstDataCol Then Exit Sub
            mGroupCols = Math.Min(Math.Min(MaxGroupCols, groupCols), Cols.Count - FirstDataCol)
            mLastGroupCols = mGroupCols
            mGroupAscending = ascending
            Subtotal(AggregateEnum.Clear)
            Sort(If(ascending, SortFlags.Ascending, SortFlags.Descending), FirstDataCol, FirstDataCol + mGroupCols - 1)
            ApplyTotals()
            RaiseEvent draderexGroup(CShort(mGroupCols + 1), ascending)
            UpdateTotalState()
        End Sub

        ' Puts the subtotal rows back: those of the groups (totalling every number column outside
        ' them) and the grand total, or the grand totals of the totalled columns.
        Private Sub ApplyTotals()
            Dim sums As New List(Of Integer)
            BeginUpdate()
            Try
                Subtotal(AggregateEnum.Clear)
                If mGroupCols > 0 Then
                    For Each c As Column In mNumericCols
                        If c.Index >= FirstDataCol + mGroupCols Then sums.Add(c.Index)
                    Next
                    sums.Sort()
                    For level As Integer = 0 To mGroupCols - 1
                        If sums.Count = 0 Then Subtotal(AggregateEnum.Sum, level, FirstDataCol, FirstDataCol + level, -1, GroupCaption)
                        For Each c As Integer In sums
                            Subtotal(AggregateEnum.Sum, level, FirstDataCol, FirstDataCol + level, c, GroupCaption)
                        Next
                    Next
                Else
                    For Each c As Column In mTotalCols
                        If c.Index >= FirstDataCol Then sums.Add(c.Index)
                    Next
                End If
                For Each c As Integer In sums
                    Subtotal(AggregateEnum.Sum, -1, -1, -1, c, GrandTotalCaption)
                Next
                If mTreeColumn IsNot Nothing Then
                    mTreeColumn.Visible = mGroupCols > 0 OrElse sums.Count > 0
                    mBaseWidths(mTreeColumn) = TreeColWidth()
                End If
                ApplyZoom()
            Finally
                EndUpdate()
            End Try
            If mGroupCols > 0 Then RaiseEvent draderexTreeLevel(CShort(mGroupCols + 1))
        End Sub

        ' Room for the grand total caption and the node buttons of each level.
        Private Function TreeColWidth() As Integer
            Return TextRenderer.MeasureText(GrandTotalCaption, mBaseFont).Width + mGroupCols * 9 + 8
        End Function

        ''' <summary>Shows the groups down to a tree level: 1 only the outermost subtotals, one more for
        ''' each grouped column, the last all rows.</summary>
        Public Sub draderexExpandTree(ByVal level As Short)
            Try
                If mGroupCols = 0 Then Exit Sub
                Tree.Show(level - 1)
                RaiseEvent draderexTreeLevel(level)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexExpandTree.", ex)
            End Try
        End Sub

        ' The total menu: a number column can be totalled (or is, while grouped).
        Private Sub UpdateTotalState()
            Dim c As Column = If(Col >= FirstDataCol AndAlso Col < Cols.Count, Cols(Col), Nothing)
            Dim numeric As Boolean = c IsNot Nothing AndAlso mNumericCols.Contains(c)
            If mGroupCols > 0 Then
                RaiseEvent draderexTotalCol(False, numeric)
            Else
                RaiseEvent draderexTotalCol(numeric, c IsNot Nothing AndAlso mTotalCols.Contains(c))
            End If
        End Sub
#End Region

#Region "Filtering"
        ''' <summary>Keeps only the rows whose values in the selected columns are those of the current row.</summary>
        Public Sub draderexFilterExample()
            Try
                If Row < Rows.Fixed OrElse Rows(Row).IsNode Then Exit Sub
                Dim c1, c2 As Integer
                SelectedDataCols(c1, c2)
                If c2 < c1 Then Exit Sub
                Dim example As Row = Rows(Row)
                Dim criteria As New Dictionary(Of Integer, String)
                For c As Integer = c1 To c2
                    Dim v As Object = example(c)
                    criteria(c) = "=" & If(v Is Nothing, "", Convert.ToString(v, CultureInfo.CurrentCulture))
                Next
                ApplyFilter(criteria)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexFilterExample.", ex)
            End Try
        End Sub

        ''' <summary>Asks for a criterion per shown column and keeps only the rows that meet them all.</summary>
        Public Sub draderexFilterByForm()
            Try
                If Rows.Count <= Rows.Fixed Then Exit Sub
                Dim criteria As Dictionary(Of Integer, String) = AskCriteria()
                If criteria Is Nothing OrElse criteria.Count = 0 Then Exit Sub
                ApplyFilter(criteria)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexFilterByForm.", ex)
            End Try
        End Sub

        ''' <summary>Shows every row again.</summary>
        Public Sub draderexFilteringOff()
            Try
                BeginUpdate()
                Try
                    Subtotal(AggregateEnum.Clear)
                    For r As Integer = Rows.Fixed To Rows.Count - 1
                        Rows(r).Visible = True
                    Next
                    ApplyTotals()
                Finally
                    EndUpdate()
                End Try
                mFiltered = False
                RaiseEvent draderexFiltering(False)
                RaiseRowOfRows()
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexFilteringOff.", ex)
            End Try
        End Sub

        ' Hides the shown data rows that miss a criterion (filters add up); the totals follow.
        Private Sub ApplyFilter(ByVal criteria As Dictionary(Of Integer, String))
            BeginUpdate()
            Try
                Subtotal(AggregateEnum.Clear)
                For r As Integer = Rows.Fixed To Rows.Count - 1
                    Dim rw As Row = Rows(r)
                    If Not rw.Visible Then Continue For
                    For Each kv As KeyValuePair(Of Integer, String) In criteria
                        If Not Meets(rw(kv.Key), kv.Value) Then
                            rw.Visible = False
                            Exit For
                        End If
                    Next
                Next
                ApplyTotals()
            Finally
                EndUpdate()
            End Try
            mFiltered = True
            RaiseEvent draderexFiltering(True)
            RaiseRowOfRows()
        End Sub

        ' A criterion: a value (with * and ? as wildcards) the cell equals, ignoring case, or one of
        ' =, <>, <, >, <= and >= before a value; numbers compare as numbers.
        Private Shared Function Meets(ByVal value As Object, ByVal criterion As String) As Boolean
            Dim crit As String = criterion.Trim()
            Dim op As String = ""
            For Each o As String In New String() {"<=", ">=", "<>", "=", "<", ">"}
                If crit.StartsWith(o, StringComparison.Ordinal) Then
                    op = o
                    crit = crit.Substring(o.Length).Trim()
                    Exit For
                End If
            Next
            Dim text As String = If(value Is Nothing, "", Convert.ToString(value, CultureInfo.CurrentCulture)).Trim()
            If op.Length = 0 Then
                If crit.IndexOf("*"c) >= 0 OrElse crit.IndexOf("?"c) >= 0 Then Return text.ToUpperInvariant() Like crit.ToUpperInvariant()
                op = "="
            End If
            Dim a, b As Decimal
            Dim cmp As Integer
            If Decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, a) AndAlso Decimal.TryParse(crit, NumberStyles.Number, CultureInfo.CurrentCulture, b) Then
                cmp = a.CompareTo(b)
            Else
                cmp = String.Compare(text, crit, StringComparison.CurrentCultureIgnoreCase)
            End If
            Select Case op
                Case "=" : Return cmp = 0
                Case "<>" : Return cmp <> 0
                Case "<" : Return cmp < 0
                Case ">" : Return cmp > 0
                Case "<=" : Return cmp <= 0
                Case Else : Return cmp >= 0
            End Select
        End Function

        ' The filter form: a text box for each shown column under its heading.
        Private Function AskCriteria() As Dictionary(Of Integer, String)
            Using dlg As New Form
                dlg.Text = "Filter By Form"
                dlg.FormBorderStyle = FormBorderStyle.FixedDialog
                dlg.StartPosition = FormStartPosition.CenterParent
                dlg.MinimizeBox = False
                dlg.MaximizeBox = False
                dlg.ShowInTaskbar = False
                Dim fields As New Panel With {.AutoScroll = True, .Location = New Point(8, 8)}
                Dim boxes As New Dictionary(Of Integer, TextBox)
                Dim y As Integer = 0
                For c As Integer = FirstDataCol To Cols.Count - 1
                    If Not Cols(c).Visible Then Continue For
                    Dim v As Object = Me(0, c)
                    fields.Controls.Add(New Label With {.Text = If(v Is Nothing, "", v.ToString()), .Location = New Point(0, y + 3), .Size = New Size(150, 20), .AutoEllipsis = True})
                    Dim tb As New TextBox With {.Location = New Point(155, y), .Size = New Size(200, 20)}
                    fields.Controls.Add(tb)
                    boxes(c) = tb
                    y += 26
                Next
                fields.Size = New Size(380, Math.Min(y, 390))
                Dim hint As New Label With {.Location = New Point(8, fields.Bottom + 6), .Size = New Size(380, 30),
                    .Text = "Leave a column blank to skip it. * and ? are wildcards; =, <>, <, >, <= or >= may start a value."}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(222, hint.Bottom + 6), .Size = New Size(75, 23)}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(305, hint.Bottom + 6), .Size = New Size(75, 23)}
                dlg.Controls.AddRange(New Control() {fields, hint, ok, cancel})
                dlg.AcceptButton = ok
                dlg.CancelButton = cancel
                dlg.ClientSize = New Size(396, ok.Bottom + 8)
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
                Dim criteria As New Dictionary(Of Integer, String)
                For Each kv As KeyValuePair(Of Integer, TextBox) In boxes
                    If kv.Value.Text.Trim().Length > 0 Then criteria(kv.Key) = kv.Value.Text
                Next
                Return criteria
            End Using
        End Function
#End Region

#Region "Zoom and reset"
        ''' <summary>Zooms to "25%" ... "200%", "Auto Zoom" (fit the width) or "Custom" (asked for).</summary>
        Public Sub draderexZoom(ByVal zoomLevel As String)
            Try
                Dim level As Short
                Dim pct As Short
                Select Case zoomLevel
                    Case "Auto Zoom"
                        mAutoZoom = True
                        level = 0
                    Case "Custom"
                        Dim answer As String
                        Using box As New draderexInputBox
                            answer = box.InputBox("Zoom percentage (10 to 400):", "Custom Zoom", mZoomPercentage.ToString(CultureInfo.CurrentCulture))
                        End Using
                        If answer Is Nothing OrElse answer.Trim().Length = 0 Then Exit Sub
                        If Not Short.TryParse(answer.Trim().TrimEnd("%"c), pct) OrElse pct < 10 OrElse pct > 400 Then
                            MessageBox.Show("Enter a zoom percentage from 10 to 400.", "Custom Zoom", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                        mAutoZoom = False
                        mZoomPercentage = pct
                        level = 1
                    Case Else
                        If Not Short.TryParse(zoomLevel.Trim().TrimEnd("%"c), pct) OrElse pct <= 0 Then Exit Sub
                        mAutoZoom = False
                        mZoomPercentage = pct
                        level = pct
                End Select
                ApplyZoom()
                RaiseEvent draderexZoomLevel(level)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexZoom.", ex)
            End Try
        End Sub

        ' Scales the font and the column widths of the loaded file (auto zoom: to fit the width, within
        ' the 25% to 200% of the zoom menu).
        Private Sub ApplyZoom()
            If mBaseFont Is Nothing OrElse mBaseWidths.Count = 0 Then Exit Sub
            Dim pct As Double = mZoomPercentage
            If mAutoZoom Then
                Dim total As Integer = 0
                For Each kv As KeyValuePair(Of Column, Integer) In mBaseWidths
                    If kv.Key.Index >= 0 AndAlso kv.Key.Visible Then total += kv.Value
                Next
                Dim avail As Integer = ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 6
                If total > 0 AndAlso avail > 0 Then pct = Math.Max(25, Math.Min(200, avail * 100.0 / total))
            End If
            BeginUpdate()
            Try
                Font = New Font(mBaseFont.FontFamily, CSng(mBaseFont.SizeInPoints * pct / 100), mBaseFont.Style, GraphicsUnit.Point)
                For Each kv As KeyValuePair(Of Column, Integer) In mBaseWidths
                    If kv.Key.Index >= 0 Then kv.Key.Width = Math.Max(1, CInt(kv.Value * pct / 100))
                Next
            Finally
                EndUpdate()
            End Try
        End Sub

        ''' <summary>Back to the file as loaded: file order, all rows and columns, no totals, 100%.</summary>
        Public Sub draderexResetGrid()
            Try
                Dim hidden As Boolean = False
                For c As Integer = FirstDataCol To Cols.Count - 1
                    If Not Cols(c).Visible Then hidden = True
                Next
                mAutoZoom = False
                mZoomPercentage = 100
                ExtendLastCol = mExtendLastColumn
                If mGridTextFile.Length > 0 Then
                    draderexLoadGridFile(mGridTextFile)
                Else
                    ApplyZoom()
                End If
                RaiseEvent draderexZoomLevel(100)
                If hidden Then RaiseEvent draderexColsHidden(False)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel.PowerGrid.draderexResetGrid.", ex)
            End Try
        End Sub
#End Region

#Region "Grid events"
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If mAutoZoom Then ApplyZoom()
        End Sub

        Private Sub RaiseRowOfRows()
            RaiseEvent draderexRowOfRows(Row - Rows.Fixed + 1, Rows.Count - Rows.Fixed, Col - FirstDataCol + 1, Cols.Count - FirstDataCol)
        End Sub

        Protected Overrides Sub OnAfterRowColChange(ByVal e As RangeEventArgs)
            MyBase.OnAfterRowColChange(e)
            RaiseRowOfRows()
            UpdateTotalState()
        End Sub

        ' Whole columns are selected when the selection runs over every row.
        Protected Overrides Sub OnAfterSelChange(ByVal e As RangeEventArgs)
            MyBase.OnAfterSelChange(e)
            Dim sel As CellRange = Selection
            mColsSelected = Rows.Count > Rows.Fixed AndAlso sel.r1 = Rows.Fixed AndAlso sel.r2 = Rows.Count - 1 AndAlso sel.c1 >= FirstDataCol
            RaiseEvent draderexColsSelected(mColsSelected, sel)
        End Sub

        ' A column dragged elsewhere in a grouped grid: it is grouped again by the columns now at the
        ' left. The outline column stays where it is.
        Protected Overrides Sub OnAfterDragColumn(ByVal e As DragRowColEventArgs)
            MyBase.OnAfterDragColumn(e)
            If mTreeColumn IsNot Nothing AndAlso mTreeColumn.Index <> TreeCol Then mTreeColumn.Move(TreeCol)
            If mGroupCols > 0 Then GroupBy(mGroupCols, mGroupAscending)
        End Sub

        Private Sub SelectColumns(ByVal col1 As Integer, ByVal col2 As Integer)
            If Rows.Count <= Rows.Fixed Then Exit Sub
            [Select](Rows.Fixed, col1, Rows.Count - 1, col2, False)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            mMouseDownAt = e.Location
            If e.Button = MouseButtons.Right Then
                ' A right-click outside the selection first selects what it is on.
                Dim h As HitTestInfo = HitTest(e.X, e.Y)
                Dim sel As CellRange = Selection
                Dim inside As Boolean = h.Row >= sel.r1 AndAlso h.Row <= sel.r2 AndAlso h.Column >= sel.c1 AndAlso h.Column <= sel.c2
                If h.Type = HitTestTypeEnum.ColumnHeader AndAlso h.Column >= FirstDataCol AndAlso Not (mColsSelected AndAlso h.Column >= sel.c1 AndAlso h.Column <= sel.c2) Then
                    SelectColumns(h.Column, h.Column)
                ElseIf h.Type = HitTestTypeEnum.Cell AndAlso Not inside Then
                    [Select](h.Row, h.Column)
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        ' A click on a heading selects its column (with Shift, the columns from the current one).
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Left OrElse Math.Abs(e.X - mMouseDownAt.X) > 3 OrElse Math.Abs(e.Y - mMouseDownAt.Y) > 3 Then Exit Sub
            Dim h As HitTestInfo = HitTest(e.X, e.Y)
            If h.Type <> HitTestTypeEnum.ColumnHeader OrElse h.Column < FirstDataCol Then Exit Sub
            SelectColumns(If((Control.ModifierKeys And Keys.Shift) <> 0 AndAlso mColsSelected, Col, h.Column), h.Column)
        End Sub
#End Region

#Region "Context menu"
        ' The options a right-click on the grid or a heading offers.
        Private Sub InitializeContextMenu()
            AddMenuItem("Hide Selected Column(s)", Sub() draderexHideCol())
            AddMenuItem("Show All Columns", Sub() draderexShowAllHiddenCols())
            AddMenuItem("-", Nothing)
            AddMenuItem("Total Column", Sub() draderexTotalColumn())
            AddMenuItem("-", Nothing)
            AddMenuItem("Sort Ascending", Sub() draderexSortGrid(True))
            AddMenuItem("Sort Descending", Sub() draderexSortGrid(False))
            AddMenuItem("Group && Sort Ascending", Sub() draderexSortTotalGroups(True))
            AddMenuItem("Group && Sort Descending", Sub() draderexSortTotalGroups(False))
            AddMenuItem("-", Nothing)
            AddMenuItem("Filter By Example", Sub() draderexFilterExample())
            AddMenuItem("Filter By Form", Sub() draderexFilterByForm())
            AddMenuItem("Turn Filtering Off", Sub() draderexFilteringOff())
            AddMenuItem("-", Nothing)
            AddMenuItem("Copy", Sub() draderexCopyGrid())
            AddMenuItem("Paste", Sub() draderexPaste())
            AddMenuItem("-", Nothing)
            AddMenuItem("Reset Grid", Sub() draderexResetGrid())
            AddHandler mContextMenu.Popup, AddressOf ContextMenu_Popup
            ContextMenu = mContextMenu
        End Sub

        Private Sub AddMenuItem(ByVal text As String, ByVal action As Action)
            Dim item As New MenuItem(text)
            If action IsNot Nothing Then AddHandler item.Click, Sub(s, e) action()
            mContextMenu.MenuItems.Add(item)
        End Sub

        Private Sub ContextMenu_Popup(ByVal sender As Object, ByVal e As EventArgs)
            Dim loaded As Boolean = Rows.Count > Rows.Fixed
            Dim anyHidden As Boolean = False
            For c As Integer = FirstDataCol To Cols.Count - 1
                If Not Cols(c).Visible Then anyHidden = True
            Next
            Dim numeric As Boolean = Col >= FirstDataCol AndAlso Col < Cols.Count AndAlso mNumericCols.Contains(Cols(Col))
            For Each item As MenuItem In mContextMenu.MenuItems
                Select Case item.Text
                    Case "Hide Selected Column(s)", "Sort Ascending", "Sort Descending" : item.Enabled = mColsSelected
                    Case "Group && Sort Ascending", "Group && Sort Descending" : item.Enabled = mColsSelected AndAlso Selection.c1 = FirstDataCol
                    Case "Show All Columns" : item.Enabled = anyHidden
                    Case "Total Column"
                        item.Enabled = numeric AndAlso mGroupCols = 0
                        item.Checked = numeric AndAlso (mGroupCols > 0 OrElse mTotalCols.Contains(Cols(Col)))
                    Case "Turn Filtering Off" : item.Enabled = mFiltered
                    Case "Paste" : item.Enabled = loaded AndAlso AllowEditing
                    Case "-"
                    Case Else : item.Enabled = loaded
                End Select
            Next
        End Sub
#End Region

    End Class

End Namespace

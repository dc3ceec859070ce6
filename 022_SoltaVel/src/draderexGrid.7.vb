Imports Draderex
Imports Draderex.Utils
Imports Draderex.Utils.Common
Imports C1.Win.C1FlexGrid
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports SoltaVel.DraderexGridColumn

Partial Public Class draderexGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid
    Implements iDraderexBufferControl

#Region "Declarations"

#Region "Fonts"

    Private mMinColWidth As Integer    'min column width (not including pads) for any column, no matter how small the data.

    '  For changing the row size to be larger than the default row size given by the font style.

    Private mHyperlinkCellstyleVisited As CellStyle     'Hyperlink styles
    Private mHyperlinkCellstyleUnvisited As CellStyle

#End Region

#End Region

    '*******************************************************************************************************************
    ' Sets the new width for this column. It calculates the width of the largest item in the 
    ' column and sets the column width to be ColWidthPadInPix pixels wider.
    '
    'In:   Int               - Column index (for scrollable cols) not including number col
    'Out:  Boolean           - True if column width was changed
    '*******************************************************************************************************************
    Private Function AutoSetColumnWidth(ByVal Column As Integer) As Boolean
        Try
            Dim C As Column = Me.Cols(Column)
            Dim CurrentsWidth As Integer = C.Width

            Dim PadRowNo As Integer = Me.TopRow - 100
            If PadRowNo < Me.Rows.Fixed Then PadRowNo = Me.Rows.Fixed
            Dim BottomRowNo As Integer = Me.BottomRow + 100
            If BottomRowNo > Me.Rows.Count - 1 Then BottomRowNo = Me.Rows.Count - 1

            Dim ProposedWidth As Integer
            Using GrObj As Graphics = Me.CreateGraphics()
                Dim FreeSpace As FreeSpaceInfo = FindColFreeSpace(Column, GrObj, Me.Font, -1)
                ProposedWidth = FreeSpace.LongestDataLengthInPix + ColWidthPadInPix
                If ProposedWidth < mMinColWidth Then ProposedWidth = mMinColWidth
            End Using
            If Me.Rows.Fixed > 0 Then  'If there is a row at row zero, set column to be no smaller than the width of the fixed row based on mFixedRowLines
                'This is trying to do two things: Make the columns wider to fit the fixed row widths and, assuming rows with data in them are taken care
                'of above (and handle row heights as well), seting the width should prevent a CellOwnerDraw or AfterDataRefresh events to be raised, 
                'which seem to cause crashes and may require some tuning to alleviate those crashes.
                Dim HeadingSize As Integer = FindMinWidthForColHeading(Column, mFixedRowLines)
                ' The sorted column gets the larger pad so its heading leaves room for the sort
                ' glyph. Example: a heading width of 85 becomes 105 when sorted and 95 otherwise.
                If Me.SortColumn IsNot Nothing AndAlso Column = Me.SortColumn.Index Then
                    HeadingSize += SortGlifPad
                Else
                    HeadingSize += ColWidthPadInPix
                End If
                If HeadingSize > ProposedWidth Then
                    ProposedWidth = HeadingSize
                End If
            End If
            ' False tells the caller that nothing changed. False is also returned after an
            ' exception, once the error is shown.
            If ProposedWidth = CurrentsWidth Then
                Return False
            Else
                C.Width = ProposedWidth
                Return True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AutoSetColumnWidth.", ex)
        End Try
    End Function


    '*******************************************************************************************************************
    ' Gets the free space in the widest line in the column.
    '
    'In:   Int         - Column index (for scrollable cols) not including number col
    '      Graphics    - Graphics object to use for measuring string size
    '      Font        - Font that the graphics object will use to draw string.
    '      Int         - Index into VisableColumnInfo. (-1 = use the column widths.)
    'Out:  FreeSpaceInfo - Object with all info set.
    '*******************************************************************************************************************
    Private Function FindColFreeSpace(ByVal Column As Integer, ByVal g As Graphics, ByVal FontToUse As Font, ByVal ColumnSizeInfoIndex As Integer) As FreeSpaceInfo
        Try
            Dim FreeSpace As New FreeSpaceInfo
            'Rows before and after the visible rows are considered when finding max data length
            Dim PadRowNo As Integer = Me.TopRow - 100
            ' Example: TopRow 30 and BottomRow 60 in a 1000-row grid scan rows Rows.Fixed to 160.
            ' The window is clamped to the data rows.
            If PadRowNo < Me.Rows.Fixed Then PadRowNo = Me.Rows.Fixed
            Dim BottomRowNo As Integer = Me.BottomRow + 100
            If BottomRowNo > Me.Rows.Count - 1 Then BottomRowNo = Me.Rows.Count - 1
            Dim LongestDataLimit As Integer = Me.Cols.Count - 1
            If Me.AllowMerging = AllowMergingEnum.Spill AndAlso _
               Me.Cols(Column).Style.Trimming = StringTrimming.None AndAlso _
               Me.Cols(Column).TextAlign = TextAlignEnum.LeftCenter Then
                LongestDataLimit = Me.Cols.Count - 1
            Else
                LongestDataLimit = Column
            End If
            ' If no cell in the window has text, MinFreeSpace stays 99999.
            Dim MinFreeSpaceInPix As Integer = 99999
            Dim LongestDataInChars As Integer
            Dim LongestDataPix As Integer
            Dim NumRows As Integer = 0
            Dim TotalDataPix As Integer = 0
            For RowNo As Integer = PadRowNo To BottomRowNo
                If Me(RowNo, Column) IsNot Nothing Then
                    Dim CellData As String = Me(RowNo, Column).ToString
                    If CellData.Length > 0 Then
                        If CellData.Length > LongestDataInChars Then LongestDataInChars = CellData.Length
                        Dim sz As SizeF = g.MeasureString(CellData, FontToUse)
                        Dim CurrentWidth As Integer = CInt(sz.Width)
                        Dim VisableCol As Integer
                        Dim CurrentColumnWidth As Integer

                        If ColumnSizeInfoIndex <> -1 Then   'Are we using Width.Proposed (instead of the COlumn.Width).
                            CurrentColumnWidth = VisableColumnInfo(ColumnSizeInfoIndex).ProposedColWidth   'If we are using width.Proposed, then less safe to touch it.
                            VisableCol = ColumnSizeInfoIndex
                        Else
                            CurrentColumnWidth = Me.Cols(Column).Width
                        End If
                        ' When text can spill (Spill merging, no trimming, left aligned), the
                        ' empty cells to the right add their widths to the room available. The
                        ' first cell with text stops the run. Hidden columns add nothing.
                        If Column < LongestDataLimit Then
                            For N As Integer = Column + 1 To LongestDataLimit
                                If Me(RowNo, N) IsNot Nothing AndAlso Me(RowNo, N).ToString.Length <> 0 Then
                                    Exit For    'Have column with data. Current column ends here.
                                End If
                                If Me.Cols(N).Visible Then
                                    If ColumnSizeInfoIndex <> -1 Then   'Using Width.Proposed.
                                        VisableCol -= 1
                                        CurrentColumnWidth += VisableColumnInfo(VisableCol).ProposedColWidth
                                    Else
                                        CurrentColumnWidth += Me.Cols(N).Width
                                    End If
                                End If
                            Next N
                        End If

                        Dim ThisRowFreeSpace As Integer = CurrentColumnWidth - CurrentWidth
                        If ThisRowFreeSpace < MinFreeSpaceInPix Then MinFreeSpaceInPix = ThisRowFreeSpace
                        If CurrentWidth > LongestDataPix Then LongestDataPix = CurrentWidth
                        TotalDataPix += CurrentWidth
                        NumRows += 1
                    End If
                End If
            Next
            ' Empty and Nothing cells are left out of the average. With no such rows, the average
            ' is 0.
            If NumRows = 0 Then FreeSpace.AverageDataLenghInPix = 0 Else FreeSpace.AverageDataLenghInPix = CInt(TotalDataPix / NumRows)
            FreeSpace.LongestDataLengthInPix = LongestDataPix
            FreeSpace.MinFreeSpace = MinFreeSpaceInPix
            FreeSpace.LongestDataInChars = LongestDataInChars
            Return FreeSpace
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindColFreeSpace.", ex)
        End Try
    End Function

    '*******************************************************************************************************************
    ' Used to calculate ClientArea removing scroll bar widths.
    '*******************************************************************************************************************
    Private Function CalcClientAreaWidth() As Integer
        Dim w As Integer = Me.ClientRectangle.Width
        If Not Me.ScrollBarsVisible.HasFlag(ScrollBars.Vertical) Then w -= SystemInformation.VerticalScrollBarWidth
        Return w
    End Function

    '*******************************************************************************************************************
    'Checks the width of the column headings and sets the height of the fixed row (row 0) from the number of lines
    'the headings need. Note height is set based on the maximum number of lines (no more than 3).
    '*******************************************************************************************************************
    Public Sub SetFixedRowHeight()
        Try
            ' With no fixed row there is no heading, and AutoSetColumnWidth skips the heading
            ' check.
            If Me.Rows.Fixed = 0 Then
                mFixedRowLines = 0
                Exit Sub
            End If

            Dim MaxLines As Integer = 1
            For Each col As Column In Me.Cols
                If col.Visible Then
                    ' The line count comes from each column's current width, so this must run
                    ' after the widths are set.
                    Dim LinesNeededForThisColumn As Integer = FindMinLinesForColHeading(col.Index)
                    ' The heading row never grows past three lines, however narrow the column.
                    If LinesNeededForThisColumn >= 3 Then LinesNeededForThisColumn = 3
                    If LinesNeededForThisColumn > MaxLines Then MaxLines = LinesNeededForThisColumn
                End If
            Next
            If MaxLines < 1 Then MaxLines = 1
            mFixedRowLines = MaxLines
            ' The height is the line count times the character height, plus 20% of one line.
            ' Example: character height 15 and 2 lines give 30 + 3 = 33.
            Me.Rows(0).Height = CInt((MaxLines * CrntFontInfo.CharSize.Height) + (CrntFontInfo.CharSize.Height * 0.2))

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SetFixedRowHeight.", ex)
            Exit Sub
        End Try

    End Sub

    '*******************************************************************************************************************
    ' Finds the minimum number of lines that can be used to display this column header at the current column width.
    '
    'In:   Int         - Column index
    'Out:  Int         - Returns the number of lines required to display this col heading. Returns 3 if the column
    '                    is too narrow to display any data.
    '
    'Algorithm:
    '   1. Split the name into an array based on spaces.
    '   2. Measure the width of a space and of each word. Convert to ints and take out the space to the right of the word.
    '   3. Go through the word widths, filling lines:
    '       a. A word wider than the column at the start of a line takes a line and the rest of it is tried again.
    '       b. If the word (with the space before it) doesn't fit on the current line, start a new line and try it again.
    '       c. Otherwise add it to the current line.
    '*******************************************************************************************************************
    Public Function FindMinLinesForColHeading(ByVal Col As Integer) As Integer
        Dim g As Graphics
        Try
            Dim ColWidth As Integer = Me.Cols(Col).Width
            ' Below the minimum width the maximum of 3 lines is reported without measuring.
            If ColWidth < mMinColWidth Then Return 3    'To narrow to display any data.
            Dim ColHeading As String = CStr(Me(0, Col))
            If ColHeading Is Nothing Then Return 0    'No name, don't need any lines
            Dim Words() As String = ColHeading.Split(New Char() {" "c})
            If Words.Length = 0 Then Return 0   'No words. (Not sure when this could happen. Perhaps all spaces.)
            Dim WordLen(Words.Length - 1) As Integer
            g = Me.CreateGraphics
            Dim SpaceHasWidth As Integer = 2
            Dim SpaceWidth As Integer = CInt(g.MeasureString(" ", Me.Font).Width - 1)  'MeasureString().Width adds some width for whitespaces at the end.
            For N As Integer = 0 To Words.Length - 1
                'Using MeasureString is allowed since it's the width of just one word and if I truncate trailing spaces, I'll be fine as I'm just subtracting out "unneeded" space.
                Dim wd As Integer = CInt(g.MeasureString(Words(N), Me.Font).Width - SpaceHasWidth)
                WordLen(N) = wd
            Next
            Dim LineWidth As Integer = 0
            Dim NumLines As Integer = 1
            For Z As Integer = 0 To WordLen.Length - 1
                Dim CurrentWd As Integer = WordLen(Z)
                ' A word is split across lines only when it starts a line; otherwise it moves to a
                ' new line first.
                If LineWidth = 0 AndAlso CurrentWd > ColWidth Then
                    WordLen(Z) = CurrentWd - ColWidth      'More than one line is required, Reduce the word length by the col width.
                    ' The For counter is stepped back, so the same index is examined again on the
                    ' next pass, now holding the rest of the word. Example: ColWidth 50 and a word
                    ' of 120 leaves 70, then 20, and gives 3 lines.
                    Z -= 1
                    NumLines += 1
                    LineWidth = 0
                Else
                    If LineWidth > 0 Then LineWidth += SpaceWidth 'If not first word on line, add in width of space before word.
                    If LineWidth + CurrentWd > ColWidth Then
                        Z -= 1
                        NumLines += 1
                        LineWidth = 0
                    Else
                        LineWidth += CurrentWd
                    End If
                End If
            Next
            Return NumLines
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindMinWidthForColHeading.", ex)
            Exit Function
        Finally
            If g IsNot Nothing Then g.Dispose()
        End Try
    End Function

    '*******************************************************************************************************************
    ' Finds the minimum width that can be used to display this column header in as many lines as specified. 
    '
    'In:   Int         - Column index
    '      Int         - Number of lines. Don't let the width of this column be less than would require more than this number
    '                    of lines.
    '      Font        - Font to use. (Default = Me.Font)
    'Out:  Int         - Returns the smallest width required to display this col heading in MaxNumLines or less.
    '
    'Algorithm:
    '   1. Split the name into an array based on spaces.
    '   2. Measure the width of a space and of each word. Convert to ints and take out the space to the right of the word.
    '   3. Start with the width of the widest word.
    '   4. Fill lines with the words. If more than MaxNumLines lines are needed, raise the width by one and start again.
    '*******************************************************************************************************************
    Public Function FindMinWidthForColHeading(ByVal Col As Integer, ByVal MaxNumLines As Integer, Optional ByVal FontToUse As Font = Nothing) As Integer
        Dim g As Graphics
        Dim ColWidth As Integer
        Try
            Dim ColHeading As String = CStr(Me(0, Col))
            If ColHeading Is Nothing Then Return 0    'No name, don't need any lines
            Dim Words() As String = ColHeading.Split(New Char() {" "c})
            If Words.Length = 0 Then Return 0   'No words. (Not sure when this could happen. Perhaps all spaces.)
            Dim WordLen(Words.Length - 1) As Integer
            Dim MaxWordLen As Integer = -1
            g = Me.CreateGraphics
            Dim SpaceHasWidth As Integer = 2
            If FontToUse Is Nothing Then FontToUse = Me.Font
            Dim SpaceWidth As Integer = CInt(g.MeasureString(" ", FontToUse).Width - 1)  'MeasureString().Width adds some width for whitespaces at the end.
            For N As Integer = 0 To Words.Length - 1
                'Using MeasureString is allowed since it's the width of just one word and if I truncate trailing spaces, I'll be fine as I'm just subtracting out "unneeded" space.
                Dim wd As Integer = CInt(g.MeasureString(Words(N), FontToUse).Width - SpaceHasWidth)
                WordLen(N) = wd
                If wd > MaxWordLen Then MaxWordLen = wd
            Next
            ' No width can be smaller than the widest word, so the search starts there.
            ColWidth = MaxWordLen

            ' Use the array of word widths and update as we go through them, removing lines. 
            Dim DoingLastLine As Boolean = False
            Dim LineWidth As Integer
            Dim NumLines As Integer 'Start off with room for one line.
            ' Each pass packs the words greedily at ColWidth. If a line overflows once MaxNumLines
            ' lines are in use, the width grows by one pixel and the pass starts again. The loop
            ' ends only when the last word is placed. Example: words 40 and 30, space 3,
            ' MaxNumLines 1. The start width is 40 and grows pixel by pixel until 40+3+30 = 73
            ' fits, so 73 is returned.
            Do
                DoingLastLine = False
                LineWidth = 0
                NumLines = 1
                For Z As Integer = 0 To WordLen.Length - 1
                    If Z = WordLen.Length - 1 Then DoingLastLine = True
                    Dim CurrentWd As Integer = WordLen(Z)
                    If LineWidth = 0 Then   'First word on the line
                        ' A last word that starts a line always fits, because ColWidth is at least
                        ' the widest word. A one-word heading therefore returns the widest word's
                        ' width.
                        If DoingLastLine Then Exit Do 'We won't get smaller than width of the last word.
                        LineWidth = CurrentWd
                        Continue For
                    End If

                    If LineWidth + SpaceWidth + CurrentWd > ColWidth Then
                        ' With MaxNumLines of 0 or 1, any overflow widens the column.
                        If NumLines >= MaxNumLines Then
                            ColWidth = ColWidth + 1
                            Exit For
                        End If
                        ' With lines to spare, an overflowing last word takes a line of its own
                        ' and fits.
                        If DoingLastLine Then Exit Do
                        NumLines = NumLines + 1
                        LineWidth = CurrentWd
                    Else
                        If DoingLastLine Then Exit Do 'We won't get smaller than width of the last word.
                        LineWidth = LineWidth + SpaceWidth + CurrentWd
                    End If
                Next
            Loop
            Return ColWidth
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindMinWidthForColHeading.", ex)
            Exit Function
        Finally
            If g IsNot Nothing Then g.Dispose()
        End Try
    End Function


    '*******************************************************************************************************************
    ' Changes the font size of the grid.
    '
    'In:   Boolean - True = make larger, False = make smaller
    '*******************************************************************************************************************
    Private Sub ChangeGridFontSize(ByVal Larger As Boolean)
        Try
            Dim NewFontInd As Integer
            If Larger Then
                ' FontList runs from largest to smallest, so a lower index means a larger font. At
                ' either end nothing changes and the layout is not saved.
                NewFontInd = CrntFontInfo.Index - 1
                If NewFontInd < 0 Then Exit Sub
            Else
                NewFontInd = CrntFontInfo.Index + 1
                If NewFontInd > FontList.Count - 1 Then Exit Sub
            End If
            ChangeGridFontSize(NewFontInd)
            mGridLayoutChanged = True
            SaveGridLayout("", True)

        Catch ex As Exception
            GarreFenDlg.ShowError("Error in draderexGrid:ChangeGridFontSize-1", ex)
        End Try
    End Sub

    '*******************************************************************************************************************
    ' Changes the font size of the grid.
    '
    'In:   Int     - index of new font size
    '*******************************************************************************************************************
    Private Sub ChangeGridFontSize(ByVal ChangeToFontIndex As Integer, Optional ByVal WithoutChangingColumnSize As Boolean = False)
        Try
            Dim OldFontSize As SizeF = CrntFontInfo.CharSize
            ' When the size does not change, the position, widths and layout are left untouched.
            If FontList(ChangeToFontIndex).RegFont.Size = CrntFontInfo.RegFont.Size Then Exit Sub

            ' The position must be captured before the font changes, because the new row height
            ' changes TopRow and BottomRow.
            Dim UsersPosition As UsersPositionInGrid = SaveUsersPositionInGrid()
            ApplyNewFontSize(ChangeToFontIndex)
            RestoreUsersPositionInGrid(UsersPosition)

            If Not WithoutChangingColumnSize Then
                ' Columns scale by the ratio of character widths. Example: a character width of 7
                ' going to 8 turns a 140-pixel column into 160.
                Dim WidthRatio As Single = CrntFontInfo.CharSize.Width / OldFontSize.Width
                If draderexRowNumbers Then Me.Cols(0).Width = CInt(Me.Cols(0).Width * WidthRatio)
                For N As Integer = Me.Cols.Fixed To Me.Cols.Count - 1
                    ' Only columns carrying an DraderexGridColumn are scaled; other columns keep
                    ' their width.
                    If Me.Cols(N).UserData IsNot Nothing AndAlso TypeOf Me.Cols(N).UserData Is DraderexGridColumn Then
                        With Me.Cols(N)
                            .Width = CInt(.Width * WidthRatio)
                        End With
                    End If
                Next
                ' This runs after the widths are scaled, because the number of heading lines
                ' depends on them.
                SetFixedRowHeight()
            End If

            ' The editor is moved last so it lines up with the final row height and column widths.
            If mActiveCellEditor IsNot Nothing Then mActiveCellEditor.UpdatePosition()

            Exit Sub
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in DraderexGrid:ChangeGridFontSize-2.", ex)
            Exit Sub

        End Try
    End Sub

    '*******************************************************************************************************************
    ' Saves row to target and location of target. 
    '
    'Out:  UsersPositionInGrid - the target row and it's location
    '*******************************************************************************************************************
    Private Function SaveUsersPositionInGrid() As UsersPositionInGrid
        Try
            Dim pos As New UsersPositionInGrid
            Dim NumRowsInView As Integer = Me.BottomRow - Me.TopRow + 1
            If Me.Row >= Me.TopRow AndAlso Me.Row <= Me.BottomRow Then
                pos.SelectedRowIsInView = True
                pos.TargetRow = Me.Row
            Else
                pos.SelectedRowIsInView = False
                ' The "/" operator divides as floating point, so the view's midpoint can be
                ' fractional. Example: TopRow 10 with 20 rows in view gives 20.
                pos.TargetRow = CSng(Me.TopRow + NumRowsInView / 2)
            End If
            ' This is the fraction of the view above and including the target row. Example: TopRow
            ' 10 and BottomRow 29 give 20 rows in view, so row 15 gives (15-10+1)/20 = 0.3.
            pos.TargetRowLoc = (pos.TargetRow - Me.TopRow + 1) / NumRowsInView
            Dim r As CellRange
            r.r1 = Me.TopRow
            r.r2 = Me.BottomRow
            pos.OldRange = r
            Return pos
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in DraderexGrid:SaveUsersPositionInGrid.", ex)
            Exit Function
        End Try
    End Function

    '*******************************************************************************************************************
    ' Restores rows to near location user saved them from.
    '
    'In:   UsersPositionInGrid - the target row and it's location
    '*******************************************************************************************************************
    Private Sub RestoreUsersPositionInGrid(ByVal UP As UsersPositionInGrid)
        Try
            Dim NumRowsInView As Integer = Me.BottomRow - Me.TopRow + 1
            ' The target row is put back at the same fraction of the view. Example: target row 15
            ' at fraction 0.3, with 15 rows now in view, gives 15 - 4.5 + 1 = 11.5, which CInt
            ' rounds to 12.
            Dim NewTopRow As Single = UP.TargetRow - ((NumRowsInView) * UP.TargetRowLoc) + 1
            If NewTopRow < Me.Rows.Fixed Then NewTopRow = Me.Rows.Fixed Else If NewTopRow > Me.Rows.Count - 1 Then NewTopRow = Me.Rows.Count - 1
            ' A view that started at row 0 stays at row 0.
            If UP.OldRange.r1 = 0 Then NewTopRow = 0
            Me.TopRow = CInt(NewTopRow)
            If UP.SelectedRowIsInView Then
                ' A selected row above the view becomes the top row.
                If Me.Row < Me.TopRow Then
                    Me.TopRow = Me.Row
                ElseIf Me.Row >= Me.BottomRow Then
                    ' When the selected row is at or below the last visible row, the view scrolls
                    ' down by the difference. Example: TopRow 12, BottomRow 26 and Row 28 give a
                    ' TopRow of 14.
                    NewTopRow = Me.TopRow - (Me.BottomRow - Me.Row)
                    If NewTopRow < Me.Rows.Fixed Then NewTopRow = Me.Rows.Fixed
                    Me.TopRow = CInt(NewTopRow)
                End If

            End If
            Dim BuffUpdat As New CellRange
            BuffUpdat.r1 = Me.TopRow
            BuffUpdat.r2 = Me.BottomRow

            Dim re As New RangeEventArgs(UP.OldRange, BuffUpdat)
            ' Comparing the old and new visible ranges lets rows that are not yet loaded be
            ' requested for the new view.
            RequestRowsIfNeeded(re)
            Exit Sub
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in DraderexGrid:RestoreUsersPositionInGrid.", ex)
            Exit Sub
        End Try

    End Sub

    '*******************************************************************************************************************
    ' Changes the font size and related values for entire grid.
    '
    'In:   Int         - index within the FontList of the font to use
    '*******************************************************************************************************************
    Private Sub ApplyNewFontSize(ByVal NewFontIndex As Integer)
        Try
            CrntFontInfo = FontList(NewFontIndex)
            ' CrntFontInfo is updated even when the grid font already has this size.
            If CrntFontInfo.RegFont.Size = Me.Font.Size Then Exit Sub

            Dim PrevRowDefaultSize As Integer = Me.Rows.DefaultSize
            Me.Font = CrntFontInfo.RegFont
            Dim sec As Integer
            While Me.Rows.DefaultSize = PrevRowDefaultSize AndAlso sec < 4
                Threading.Thread.Sleep(draderexGrid.DefaultNumberOfRowsToGetPerRequest)
                sec += 1
            End While

            'Set the cell styles for all our custom styles
            CreateOurStyles()

            Dim ChangeFromSize As Single = Me.Font.Size
            For Each cs As CellStyle In Me.Styles
                ' ChangeFromSize is read after the new font is set. Any style with its own font at
                ' another size is rebuilt at the grid size, keeping its family and style.
                If cs.DefinedElements.HasFlag(StyleElementFlags.Font) AndAlso cs.Font.Size <> ChangeFromSize Then
                    cs.Font = New Font(cs.Font.FontFamily, Me.Font.Size, cs.Font.Style)
                    Me.Styles.Add(cs.Name, cs)
                End If
            Next

            'checks for our changes to mOverrideRowHeightFactor
            If mOverrideRowHeightFactor <> 1 Then Me.Rows.DefaultSize = CInt(Me.Rows.DefaultSize * mOverrideRowHeightFactor)
            ' Example: a default height of 20 lets rows grow to 55.
            Me.Rows.MaxSize = CInt(Me.Rows.DefaultSize * 2.75)

            ' Example: a character width of 8 gives a minimum column width of 7.
            mMinColWidth = CInt(CrntFontInfo.CharSize.Width * 0.9)

            Exit Sub
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in DraderexGrid:ApplyNewFontSize.", ex)
            Exit Sub
        End Try
    End Sub

    '*******************************************************************************************************************
    ' Creates our cellstyle objects.
    '*******************************************************************************************************************
    Private Sub CreateOurStyles()
        'Set the hyperlink cellstyles
        mHyperlinkCellstyleUnvisited = GetDraderexStyle(False, True, False, "Blue", "")
        mHyperlinkCellstyleVisited = GetDraderexStyle(False, True, False, "Purple", "")
        mNegativeNumberStyle = GetDraderexStyle(False, False, False, "Red", "")
    End Sub


    '*********************************************************************************************************
    'Finds and sets the minimum size for column 0 based on the value of NumberOfRows. Considers if rownumbers visible.
    'In:    Int - NumberOfRows - maximum number of rows the grid will have due to data changes.
    '*********************************************************************************************************
    Public Sub SetMinimumWidthForNumberCol(ByVal NumberOfRows As Integer)
        Try
            If draderexRowNumbers AndAlso Me.Cols.Fixed > 0 Then
                Dim NewWidth As Integer = FindMinimumWidthForNumberCol(NumberOfRows)
                If mAllowsDataChanges Then NewWidth += 16                'Don't know exactly where cell focus rectange draws.
                ' The number column only ever widens here; it is never narrowed.
                If NewWidth > Me.Cols(0).Width Then Me.Cols(0).Width = NewWidth
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:SetMinimumWidthForNumberCol", ex)
        End Try
    End Sub


    '*********************************************************************************************************
    'Finds the minimum size for column 0 based on the value of NumberOfRows.
    'In:    Int - NumberOfRows - maximum number of rows the grid will have due to data changes.
    'Out:   Int - new with of the row numbers column
    '*********************************************************************************************************
    Public Function FindMinimumWidthForNumberCol(ByVal NumberOfRows As Integer) As Integer
        Dim NumberSample As String = ""
        Try
            ' With no fixed column, the function returns 0.
            If Me.Cols.Fixed <= 0 Then Exit Function

            If draderexRowNumbers Then
                ' Fewer than 99 rows are sized for two digits. Example: 1500 rows measures
                ' "1500a".
                If NumberOfRows < 99 Then
                    NumberSample = "99"
                Else
                    NumberSample = NumberOfRows.ToString
                End If
            End If

            ' This also applies when row numbers are off, since the sample is then empty.
            If mDraderexAllowAddNewRows AndAlso NumberSample.Length < 3 Then NumberSample = "Add"

            'Get the width of the sample text
            Dim g As Graphics = Me.CreateGraphics()
            Using g
                Dim sz As SizeF = g.MeasureString(NumberSample & "a", Me.Font)  'Throwing an extra letter on so we are sure we have room  (included "a" since was coming up "...")
                Return CInt(sz.Width)
            End Using
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:FindMinimumWidthForNumberCol", ex)
        End Try
    End Function

    Public Function GetFieldNumberByColServerSequence(ByVal ColSeqNo As Integer) As Integer
        Try
            For X As Integer = 0 To Me.Cols.Count - 1
                If Me.Cols(X).UserData IsNot Nothing AndAlso TypeOf Me.Cols(X).UserData Is DraderexGridColumn Then
                    Dim c As DraderexGridColumn = CType(Me.Cols(X).UserData, DraderexGridColumn)
                    If c.ColServerSequence = ColSeqNo Then Return c.draderexNumber
                End If
            Next
            ' Columns without an DraderexGridColumn are skipped. The first match wins, and -1 means
            ' no match.
            Return -1
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:GetFieldNumberByColSequence", ex)
        End Try
    End Function

    Public Function GetColumnNumberByColServerSequence(ByVal ColSeqNo As Integer) As Integer
        Try
            For X As Integer = 0 To Me.Cols.Count - 1
                If Me.Cols(X).UserData IsNot Nothing AndAlso TypeOf Me.Cols(X).UserData Is DraderexGridColumn Then
                    Dim c As DraderexGridColumn = CType(Me.Cols(X).UserData, DraderexGridColumn)
                    ' The returned value is the grid column index, counting fixed columns.
                    If c.ColServerSequence = ColSeqNo Then Return X
                End If
            Next
            Return -1
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:GetColumnNumberByColSequence", ex)
        End Try
    End Function

    Friend Function GetColumnByDraderexName(ByVal draderexName As String) As Column
        Try
            For Each col As Column In Me.Cols
                ' The first column with this name is returned, or Nothing if none has it.
                If col.Name = draderexName Then Return col
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in GetColumnByDraderexName.", ex)
        End Try
    End Function

#Region "Support Classes"

#Region "Save Position in grid before and after changing sizes"

    Private Class UsersPositionInGrid

        'For saving and restoring the user's place in the grid when the font gets larger or smaller.
        Public SelectedRowIsInView As Boolean   'If True, place on this one. False, then place on target row.
        ''' <summary>
        ''' TargetRow is a Single because the midpoint of the view can be fractional.
        ''' </summary>
        Public TargetRow As Single
        Public TargetRowLoc As Single         'Where the target row is, (TargetRow - Topmostrowinview) / NumRowsInView
        Public OldRange As CellRange
    End Class

#End Region
#End Region

End Class

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports Draderex.Utils
Imports DevExpress.XtraEditors


Partial Public Class draderexGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid

    Public Const SortGlifPad As Integer = 20
    Public mFormFileNameForSavingLayout As String
    Public mScreenNameForSavingLayout As String
    Private mGridSettingsFound As Boolean

    Sub LoadGridLayoutSettings(Optional ByVal Description As String = "")
        Try
            Dim GS As modGridSettingsManager.GridSettings
            GS = modGridSettingsManager.LoadGridSettings(mFormFileNameForSavingLayout, mScreenNameForSavingLayout, draderexGridNumber, Description)
            If GS Is Nothing Then 'the setting were not found
                mGridSettingsFound = False
                Return
            Else
                mGridSettingsFound = True
                mCurrentGridSettingsDesc = Description

                'figure out max font info
                Dim GFI As Draderex.Utils.Common.GridFontInfo
                Dim FontSizeCount As Integer

                ' Scanning from the last entry toward 0 picks the first entry whose size is at
                ' least the saved size. If none qualifies, the loop leaves -1, which is clamped to
                ' entry 0.
                For FontSizeCount = Me.FontList.Count - 1 To 0 Step -1
                    GFI = FontList(FontSizeCount)
                    If GFI.RegFont.Size >= GS.FontSize Then Exit For
                Next
                If FontSizeCount < 0 Then FontSizeCount = 0

                ' When auto adjust is required, both the saved auto adjust flag and the saved
                ' truncation flag are ignored.
                If mAutoAdjustOption = AutoAjustOptionEnum.Required Then
                    mAutoAdjustGrid = True
                Else
                    mAutoAdjustGrid = GS.AutoAdjustGrid
                    mAllowLongTextToBeTruncated = GS.AllowLongTextToBeTruncated
                End If
                ' With auto adjust on, the saved font is not applied, because AutoSizeGridColumns
                ' picks the font.
                If Not mAutoAdjustGrid Then
                    Me.ApplyNewFontSize(FontSizeCount)
                    If Me.CrntFontInfo.Index <> Draderex.Utils.Common.StdGridFontIndex Then mGridLayoutChanged = True
                End If
                Me.Cols.Frozen = GS.FrozenColumns
                Me.Rows.Frozen = 0 'remove the headings frozen
                Me.RowsFrozenSave = Me.Rows.Frozen

                'now do the columns
                If GS.ColInfo IsNot Nothing OrElse GS.ColInfo.Count = 0 Then
                    Dim HashNameList As List(Of String) = New List(Of String)
                    Dim C1C As C1.Win.C1FlexGrid.Column
                    For c As Integer = 0 To GS.ColInfo.Count - 1
                        Dim CI As modGridSettingsManager.GridSettings.ColumnInfo
                        CI = GS.ColInfo(c)
                        C1C = Me.GetColumnByDraderexName(CI.ColumnName)
                        If Not C1C Is Nothing Then
                            ' The name is recorded even when the column has no UserData, so the
                            ' next loop never repositions it as a new column.
                            HashNameList.Add(CI.ColumnName)
                            Try
                                If C1C.UserData IsNot Nothing Then 'only include columns that are actually on the screen
                                    C1C.Move(CI.UserColumnPosition)
                                    C1C.Width = CI.Width
                                End If
                            Catch Ex As System.IndexOutOfRangeException
                            Catch Ex As Exception
                                Throw Ex
                            End Try
                        End If
                    Next

                    'if an draderexGridcolumn is specified on the screen, but is not in the GridSettings vis a vis if 
                    '  the column is new added to the screen at a later time, make sure its position is in ColServerSequence order.
                    For i As Integer = 1 To Me.Cols.Count
                        Dim AGC As DraderexGridColumn
                        AGC = Me.GetGridColumnByColServerSequence(i)
                        ' The loop stops at the first missing sequence number, so columns with
                        ' higher sequences are not repositioned.
                        If AGC Is Nothing Then
                            Exit For
                        End If
                        If Not HashNameList.Contains(AGC.draderexName) Then
                            C1C = AGC.C1GridCol
                            If AGC.ColServerSequence = 1 Then
                                C1C.Move(Me.Cols.Fixed)
                            Else
                                Dim CSG As DraderexGridColumn = Me.GetGridColumnByColServerSequence(AGC.ColServerSequence - 1)
                                ' If the predecessor is to the left, the column goes to its index
                                ' + 1. If the predecessor is to the right, taking this column out
                                ' shifts the predecessor left by one, so its old index puts the
                                ' column just after it. For example, with the column at 2 and the
                                ' predecessor at 5, Move(5) leaves the predecessor at 4 and the
                                ' column at 5.
                                If CSG.C1GridCol.Index < AGC.C1GridCol.Index Then
                                    C1C.Move(CSG.C1GridCol.Index + 1)
                                Else
                                    C1C.Move(CSG.C1GridCol.Index)
                                End If

                            End If
                        End If
                    Next

                    If Me.mActiveCellEditor IsNot Nothing Then 'this updates the font in the cell editor if needed
                        mActiveCellEditor.UpdatePosition()
                    End If

                    'check for the special case where a column was added to the Menu Option's screen after the settings were saved
                    'if this occurs, the ProcessGridInfoQuery proc may have put the new column according to ColumnDefaultServerSequence and not ColServerSequence
                    ' which may not be the correct place. To detect this condition, each col that is visable
                    ' then check if the column before it has a higher servers sequence. If it does,set the mGridLayoutChanged flag so the new layout is saved

                    Dim PreviousColServerSequence As Integer = -1

                    For Each VisibleC1C As C1.Win.C1FlexGrid.Column In Me.Cols
                        If Not VisibleC1C.Visible Then Continue For
                        If TypeOf VisibleC1C.UserData Is DraderexGridColumn Then
                            Dim AGC As DraderexGridColumn
                            AGC = CType(VisibleC1C.UserData, DraderexGridColumn)
                            ' Visible columns should appear in ascending ColServerSequence order.
                            ' Any step down marks the layout changed so it gets saved again.
                            If AGC.ColServerSequence < PreviousColServerSequence Then
                                mGridLayoutChanged = True
                                Exit For
                            Else
                                PreviousColServerSequence = AGC.ColServerSequence
                            End If
                        End If
                    Next
                End If
                'make sure that the description string is empty (it should be unless
                ' the user has exited frmFlexSizeMessage with the X instead of voting yes
                ' to save a settings with a name.
                If GS.Description.Length > 0 Then
                    GS.Description = ""
                    modGridSettingsManager.SaveGridSettings(GS)
                End If
            End If
        Catch Ex As Exception
            GarreFenDlg.ShowError("An exception occurred in LoadGridLayoutSettings.", Ex)
        End Try
    End Sub

    Private Function GetAllGridLayoutDescriptions() As List(Of String)
        Try
            Me.Cursor = Cursors.WaitCursor
            GetAllGridLayoutDescriptions = modGridSettingsManager.GetAllGridLayoutDescriptions(mFormFileNameForSavingLayout, mScreenNameForSavingLayout, draderexGridNumber)
        Catch Ex As Exception
            GarreFenDlg.ShowError("An exception occurred in LoadGridLayoutDescriptions.", Ex)
        Finally
            ' The cursor is restored even on failure, when the function returns Nothing.
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Sub ResetGridLayoutToDefault()
        Try
            If DevExpress.XtraEditors.XtraMessageBox.Show("This will override any changes you made to the grid's Font Size, Frozen Columns, Column Widths, and Column Order." & vbCrLf &
                                   "Are you sure you want to reset the Grid's layout to the default settings?",
                                   "Reset Grid Layout?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then Exit Sub
            mGridLayoutChanged = False
            Me.Cols.Frozen = draderexFreezeCols
            Me.Rows.Frozen = draderexFreezeRows
            RowsFrozenSave = Me.Rows.Frozen

            Me.ApplyNewFontSize(Common.StdGridFontIndex)
            If draderexRowNumbers Then
                ' With no rows, the number column is sized as if there were 99.
                Me.SetMinimumWidthForNumberCol(If(mTotalRows > 0, mTotalRows, 99))
            End If

            ' Sequence i goes to index i - 1 when there is no fixed column and to index i
            ' otherwise.
            For i As Integer = 1 To Me.Cols.Count - Me.Cols.Fixed
                Dim C1C As C1.Win.C1FlexGrid.Column = Me.Cols(GetColumnNumberByColServerSequence(i))
                If Me.Cols.Fixed = 0 Then 'no fixed column do this:
                    C1C.Move(i - 1)
                Else 'account for fixed columns
                    C1C.Move(i)
                End If
                If TypeOf C1C.UserData Is DraderexGridColumn Then
                    Dim GC As DraderexGridColumn
                    GC = CType(C1C.UserData, DraderexGridColumn)
                    ' For example, 12 characters at a 7px character width gives 84px. The width is
                    ' then widened if the heading needs more space at the current heading line
                    ' count.
                    C1C.Width = GC.ColWidthInMServer * CrntFontInfo.CharSize.Width
                    If Me.Rows.Fixed > 0 Then
                        Dim WidthAt3Lines As Integer = FindMinWidthForColHeading(C1C.Index, mFixedRowLines, Nothing)
                        If WidthAt3Lines > C1C.Width Then C1C.Width = WidthAt3Lines
                    End If
                End If

            Next
            ' Both branches force a resize. With auto adjust on, the layout is saved without
            ' column info.
            If mAutoAdjustGrid Then
                Me.AutoSizeGridColumns(True)
                Me.SaveGridLayout(String.Empty, False)
            Else
                Me.AutoSizeGridColumns(True)
                Me.SaveGridLayout("")
            End If
            If Me.mActiveCellEditor IsNot Nothing Then 'this updates the font in the cell editor if needed
                mActiveCellEditor.UpdatePosition()
            End If
        Catch Ex As Exception
            GarreFenDlg.ShowError("An exception occurred in SetGridLayoutToDefault.", Ex)
        End Try
    End Sub

    Private Sub DeleteGridSetting(ByVal GridSettingToDelete As String)
        Try
            modGridSettingsManager.RemoveGridLayoutSettings(mFormFileNameForSavingLayout, mScreenNameForSavingLayout, draderexGridNumber, GridSettingToDelete)
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in DeleteGridSetting.", Ex)
        Finally
        End Try
    End Sub

    Private Sub SaveGridLayout(Optional ByVal SaveAsName As String = "", Optional ByVal SaveColumnInformation As Boolean = True)
        Try
            'Save the column index and size information for the .cfg file.
            If Me.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill Then Return

            Dim GS As New modGridSettingsManager.GridSettings
            GS = New modGridSettingsManager.GridSettings
            GS.MenuOption = mFormFileNameForSavingLayout
            GS.Screen = mScreenNameForSavingLayout
            GS.GridNumber = draderexGridNumber

            GS.Description = SaveAsName
            GS.FontSize = Me.Font.Size
            GS.AutoAdjustGrid = mAutoAdjustGrid
            GS.AllowLongTextToBeTruncated = mAllowLongTextToBeTruncated
            GS.FrozenColumns = Me.Cols.Frozen

            If SaveColumnInformation Then
                'set gridLayoutChanged flag
                Dim MaxColServerSequence As Integer = -1
                Dim GridLayoutChanged As Boolean
                ' In auto adjust mode, column info is saved only when the columns are out of
                ' ColServerSequence order. Hidden columns are counted here too. Without auto
                ' adjust, column info is always saved.
                If mAutoAdjustGrid Then
                    For Each C1C As C1.Win.C1FlexGrid.Column In Me.Cols
                        If TypeOf C1C.UserData Is DraderexGridColumn Then
                            Dim AGC As DraderexGridColumn
                            AGC = CType(C1C.UserData, DraderexGridColumn)
                            If AGC.ColServerSequence < MaxColServerSequence Then
                                GridLayoutChanged = True
                                Exit For
                            Else
                                MaxColServerSequence = AGC.ColServerSequence
                            End If
                        End If
                    Next
                Else
                    GridLayoutChanged = True
                End If
                If GridLayoutChanged Then
                    For i As Integer = 0 To Me.Cols.Count - 1
                        If TypeOf Me.Cols(i).UserData Is DraderexGridColumn Then
                            Dim AGC As DraderexGridColumn = CType(Me.Cols(i).UserData, DraderexGridColumn)
                            ' Only columns with DraderexGridColumn UserData are saved, and each is
                            ' saved under its current index.
                            GS.ColInfo.AddColumn(AGC.draderexName, Me.Cols(i).Index, Me.Cols(i).Width)
                        End If
                    Next
                End If
            End If
            modGridSettingsManager.SaveGridSettings(GS)
        Catch Ex As Exception
            GarreFenDlg.ShowError("An exception occurred in SaveGridLayout", Ex)
        End Try
    End Sub

    Private Sub AdjustAutoFontSize(ByVal ChangeBy As Integer) Handles oCommon.StdGridFontIndexChanged
        Try
            ' Heading widths are kept at the standard font, so they are measured again before a
            ' forced resize.
            If Me.mAutoAdjustGrid AndAlso Not Me.IsDisposed AndAlso Me.Cols IsNot Nothing AndAlso Me.Cols.Count > 0 Then
                Me.InitializeGridColInfoForSizeing()
                Me.AutoSizeGridColumns(True)
            End If
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in AdjustAutoFontSize.", Ex)
        End Try
    End Sub

    Sub AdjustHeadingsForEmptyGrid()

        If mAutoAdjustGrid Then
            SetFixedRowHeight()
            AutoSizeGridColumns()
        ElseIf Not mGridSettingsFound Then
            SetFixedRowHeight()
            For Each C1C As C1.Win.C1FlexGrid.Column In Me.Cols
                If C1C.Visible AndAlso C1C.Caption.Length > 0 Then
                    Dim MinWidth As Integer = FindMinWidthForColHeading(C1C.Index, mFixedRowLines, Nothing) + ColWidthPadInPix
                    If MinWidth > C1C.Width Then C1C.Width = MinWidth
                End If
            Next
        Else
            'do nothing since we have custom settings
        End If
    End Sub

    Private Sub draderexGrid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible AndAlso mAutoSizePending AndAlso mAutoAdjustGrid Then
            AutoSizeGridColumns()
        End If
    End Sub

    Public Sub InitializeGridColInfoForSizeing()
        'Overview: When the number of the fixed rows change, we need to condense or expand
        'the heading so they look nice and so the autoajuster will work. 
        Try
            VisableColumnInfo.Clear()

            '--------------------------------------------
            'get the heading width info for all the columns
            For i As Integer = Me.Cols.Count - 1 To 0 Step -1
                Dim C1C As C1.Win.C1FlexGrid.Column = Me.Cols(i)
                If C1C.Visible Then
                    Dim CCI As New ColumnSizeInfo(C1C)
                    If Me.Rows.Fixed > 0 Then
                        ' Heading widths at 1, 2 and 3 lines are stored at positions 0 to 2 using
                        ' the standard font. The sizing loop reads them as fixedColCount - 1.
                        For Lines As Integer = 1 To 3
                            CCI.HeadingWidthAtAHeightAtStdFont.Add(FindMinWidthForColHeading(i, Lines, Common.GridFontList(Common.StdGridFontIndex).RegFont))
                        Next
                    End If
                    VisableColumnInfo.Add(CCI)
                End If
            Next
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in InitializeGridColInfoForSizeing.", Ex)
        End Try
    End Sub

    Public Sub AutoSizeGridColumns(Optional ByVal ForceUpdate As Boolean = False)
        'This proc resizes the columns so they can display all their data at the current font.
        Try
            If Me.Rows.Count <= 0 OrElse Me.Cols.Count <= Me.Cols.Fixed Then
                Exit Sub
            ElseIf Not Me.Visible Then 'the client area has no width
                mAutoSizePending = True
                Exit Sub
            End If

            '--------------------------------------------------
            'get any cols that have text that can be truncated
            Dim ColsWithTruncateableText As New List(Of ColumnSizeInfo)
            Dim TotalPixelsOfTruncatableText As Integer = 0
            Dim InititalColWidthChangeNeeded As Boolean
            For Each ColInfo As ColumnSizeInfo In VisableColumnInfo
                'determine the free space on each col
                Using G As Graphics = Me.CreateGraphics
                    If ColInfo.C1Col.Index = 0 AndAlso Me.Cols.Fixed = 1 Then 'fixed column handling for numbers column
                        ColInfo.Fsi = New FreeSpaceInfo
                        If draderexRowNumbers Then
                            ColInfo.Fsi.LongestDataLengthInPix = FindMinimumWidthForNumberCol(mTotalRows)
                            ColInfo.Fsi.MinFreeSpace = ColInfo.C1Col.Width - ColInfo.Fsi.LongestDataLengthInPix
                        Else
                            ColInfo.Fsi.LongestDataLengthInPix = CrntFontInfo.CharSize.Width * 2 'rowNumbers
                            ColInfo.Fsi.MinFreeSpace = ColInfo.C1Col.Width - ColInfo.Fsi.LongestDataLengthInPix
                        End If
                    Else
                        ColInfo.Fsi = FindColFreeSpace(ColInfo.C1Col.Index, G, Me.Font, -1)
                    End If
                    If ColInfo.Fsi.MinFreeSpace < 0 Then InititalColWidthChangeNeeded = True 'if any cols have min free space<0
                    If mAllowLongTextToBeTruncated AndAlso ColInfo.C1Col.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter AndAlso ColInfo.Fsi.LongestDataInChars > 19 Then
                        ' Only the part beyond 120% of the average length can be given up. For
                        ' example, a longest value of 300px with a 150px average gives 300 - 180 =
                        ' 120px.
                        ColInfo.TruncatablePix = CInt(ColInfo.Fsi.LongestDataLengthInPix - (ColInfo.Fsi.AverageDataLenghInPix * 1.2))
                        If ColInfo.TruncatablePix > 0 Then
                            TotalPixelsOfTruncatableText += ColInfo.TruncatablePix
                            ColsWithTruncateableText.Add(ColInfo)
                        End If
                    End If
                End Using
            Next
            ' Entries in VisableColumnInfo run right to left, so entry 0 is the rightmost visible
            ' column and its Right edge marks where the columns end. Unless forced or pending,
            ' nothing is resized when every column already fits its data and that edge is inside
            ' the client area.
            If Not ForceUpdate AndAlso Not mAutoSizePending AndAlso Not InititalColWidthChangeNeeded AndAlso VisableColumnInfo(0).C1Col.Right <= CalcClientAreaWidth() Then Exit Sub

            'if you got this far, the client area of the grid has been comuted and 
            'you can resize the columns now
            If Me.Rows.Count > Me.Rows.Fixed Then mAutoSizePending = False
            Dim ClientAreaWidth As Integer = CalcClientAreaWidth()
            Dim LastNeedsToBeCompressed As Boolean

            '--------------------------
            'figure out the proper font 
            Dim HighestPossibleFont As Integer
            Dim LowestPossibleFont As Integer
            If mAutoAdjustGrid Then
                HighestPossibleFont = Common.StdGridFontIndex
                LowestPossibleFont = Common.MinAutoFontIndex
            Else
                HighestPossibleFont = CrntFontInfo.Index
                LowestPossibleFont = HighestPossibleFont
            End If
            Dim NewFontIndex As Integer

            '---------------------------
            'loop to get the highest possible font
            'that will support the auto size feature so you only have to do this loop once
            Dim SizeRatio As Single 'use to shrink width of column so there will be no scroll bars
            Dim StdFontSizeRatio As Single 'use for SortGlifPad and ColWidthPad
            Dim MinSortGlifPadPix As Integer
            Dim AggNewColWidth As Integer

            ' A higher index means a smaller font. Each font is tried with 1, 2 and 3 heading
            ' lines, and the first combination whose total width fits the client area is used.
            For NewFontIndex = HighestPossibleFont To LowestPossibleFont
                ' For example, a 6px candidate character width against 8px now gives 0.75, so a
                ' 200px longest value becomes 150px.
                SizeRatio = (FontList(NewFontIndex).CharSize.Width / CrntFontInfo.CharSize.Width)
                StdFontSizeRatio = (FontList(NewFontIndex).CharSize.Width / FontList(Common.StdGridFontIndex).CharSize.Width)
                'to make the grid easier to fit the sort glif. 8.25 just works 
                MinSortGlifPadPix = CInt(FontList(NewFontIndex).CharSize.Width * 1.3)
                For fixedColCount As Integer = 1 To 3
                    AggNewColWidth = 0
                    Dim SpillColCount As Integer = 0
                    For Each C As ColumnSizeInfo In VisableColumnInfo
                        Dim HeadingWidthAt1Line As Integer
                        If Me.Rows.Fixed = 0 Then
                            HeadingWidthAt1Line = -1
                        Else
                            ' Heading widths were measured at the standard font and are scaled to
                            ' the candidate font.
                            HeadingWidthAt1Line = CInt(C.HeadingWidthAtAHeightAtStdFont(fixedColCount - 1) * StdFontSizeRatio)
                            If Me.SortColumn IsNot Nothing AndAlso C.C1Col.Index = Me.SortColumn.Index Then
                                HeadingWidthAt1Line += SortGlifPad
                            Else
                                HeadingWidthAt1Line += ColWidthPadInPix
                            End If
                        End If

                        Dim ValueWidthAt1Line As Integer
                        ' Spill columns are measured again with the candidate font. SpillColCount
                        ' tells FindColFreeSpace how many spill columns came before this one.
                        If AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill AndAlso C.C1Col.Style IsNot Nothing AndAlso C.C1Col.Style.Trimming = StringTrimming.None Then
                            C.ProposedColWidth = 0
                            Using G As Graphics = Me.CreateGraphics
                                C.Fsi = FindColFreeSpace(C.C1Col.Index, G, FontList(NewFontIndex).RegFont, SpillColCount)
                                SpillColCount += 1
                            End Using
                            ValueWidthAt1Line = -C.Fsi.MinFreeSpace
                        Else
                            ValueWidthAt1Line = CInt(C.Fsi.LongestDataLengthInPix * SizeRatio)
                        End If

                        If ValueWidthAt1Line < MinSortGlifPadPix Then ValueWidthAt1Line = MinSortGlifPadPix

                        ' The row number column gets 16px only when data can be changed, and gets
                        ' no standard padding.
                        If C.C1Col.Index = 0 AndAlso draderexRowNumbers AndAlso Me.Cols.Fixed > 0 Then
                            If mAllowsDataChanges Then
                                ValueWidthAt1Line += 16 'this allows room for the row selector
                            End If
                        Else
                            ValueWidthAt1Line += ColWidthPadInPix
                        End If
                        Dim ProposedColWidthAt1Line As Integer
                        If HeadingWidthAt1Line > ValueWidthAt1Line Then
                            ProposedColWidthAt1Line = HeadingWidthAt1Line
                        Else
                            ProposedColWidthAt1Line = ValueWidthAt1Line
                        End If
                        C.ProposedColWidth = ProposedColWidthAt1Line
                        AggNewColWidth += ProposedColWidthAt1Line
                    Next
                    If AggNewColWidth <= ClientAreaWidth Then
                        LastNeedsToBeCompressed = True
                        Exit For
                    ElseIf Me.Rows.Fixed = 0 Then
                        ' With no fixed rows the heading line count changes nothing, so only one
                        ' pass is made per font.
                        Exit For
                    End If
                Next
                If LastNeedsToBeCompressed Then Exit For
            Next
            ' When no font and line count fits, the For loop leaves the index one past its limit.
            ' For example, with a range of 3 to 6 it ends at 7, so it is clamped back to 6. The
            ' proposed widths kept are the ones from the last combination tried.
            If NewFontIndex > LowestPossibleFont Then NewFontIndex = LowestPossibleFont 'reset this to the lowest font if appropriate.
            If FontList(NewFontIndex).Index <> CrntFontInfo.Index Then Me.ChangeGridFontSize(NewFontIndex, True)
            'Idicates how much of a white space gap (+) or scroll bar (-) will exist after the last column if all col widths are set at optimum wdth
            Dim RemainingGridPixels As Integer = ClientAreaWidth - AggNewColWidth

            'if the grid requires a scrool bar, try to compress the colmns that can shrink (just long text) by the amount needed, if possible
            If RemainingGridPixels < 0 AndAlso ColsWithTruncateableText.Count > 0 Then
                Dim PixelsNeededToAvoidAnHScrollBar As Integer = -RemainingGridPixels
                ' The truncatable pixels were measured at the font in use before any change, so
                ' they are scaled by SizeRatio.
                Dim TotolPixelsTheTruncatableColumnsCanBeShrunkBy As Integer = CInt(TotalPixelsOfTruncatableText * SizeRatio)
                Dim NumerOfPixelsCanBeShrunkBy As Integer
                If TotolPixelsTheTruncatableColumnsCanBeShrunkBy > PixelsNeededToAvoidAnHScrollBar Then
                    NumerOfPixelsCanBeShrunkBy = PixelsNeededToAvoidAnHScrollBar
                Else
                    NumerOfPixelsCanBeShrunkBy = TotolPixelsTheTruncatableColumnsCanBeShrunkBy
                End If
                ' For example, needing 50px when 200px can be given up gives 0.25, so each column
                ' loses a quarter of its own truncatable pixels.
                Dim PercentToShrinkeColumnsThatCanBeShrunkBy As Single = NumerOfPixelsCanBeShrunkBy / TotolPixelsTheTruncatableColumnsCanBeShrunkBy
                For Each C As ColumnSizeInfo In ColsWithTruncateableText
                    Dim PixelsThisColumnCanBeShrunkBy As Single = C.TruncatablePix * SizeRatio
                    Dim ColShrinkingAmount As Single = PixelsThisColumnCanBeShrunkBy * PercentToShrinkeColumnsThatCanBeShrunkBy

                    C.ProposedColWidth = CInt(C.ProposedColWidth - ColShrinkingAmount)
                    AggNewColWidth -= ColShrinkingAmount
                Next
                RemainingGridPixels = ClientAreaWidth - AggNewColWidth
            End If

            'Now distribute the white space on the grid if any is remaining between all the columns. Put the largest piece of white space on the last viable column
            Dim VerticalScrollbarPaddingArea As Integer = CInt(CrntFontInfo.CharSize.Width * 0.3)
            Dim WhiteSpaceAreaLessVScrollbar As Integer = RemainingGridPixels - VerticalScrollbarPaddingArea
            If WhiteSpaceAreaLessVScrollbar > 0 Then
                Dim NumberOfColsToSpreadWhiteSpaceThrough As Integer
                Dim PixelsPerColumn As Integer
                Dim AddRemainingWhiteSpace As Boolean
                'is the last column a sort col?
                If Me.Cols.Fixed = 1 Then
                    ' The list runs right to left, so Count - 2 leaves out the last entry, which
                    ' is the leftmost visible column.
                    NumberOfColsToSpreadWhiteSpaceThrough = VisableColumnInfo.Count - 2 'don't spread through the sort col
                Else
                    NumberOfColsToSpreadWhiteSpaceThrough = VisableColumnInfo.Count - 1
                End If
                ' The loop covers entries 0 through N, so the white space is divided by N + 1.
                ' Each share is capped at 10 character widths.
                PixelsPerColumn = WhiteSpaceAreaLessVScrollbar \ (NumberOfColsToSpreadWhiteSpaceThrough + 1)
                Dim MaxPixelsPerColumn As Integer = CInt(CrntFontInfo.CharSize.Width * 10)
                If PixelsPerColumn > MaxPixelsPerColumn Then
                    PixelsPerColumn = MaxPixelsPerColumn
                Else
                    AddRemainingWhiteSpace = True
                End If
                For i As Integer = NumberOfColsToSpreadWhiteSpaceThrough To 0 Step -1
                    Dim CI As ColumnSizeInfo = VisableColumnInfo(i)
                    ' When there are fewer spare pixels than columns, one pixel at a time is
                    ' handed out, starting from the right.
                    If PixelsPerColumn = 0 Then 'there are more whitespace remaing than cols to spread them though
                        CI.ProposedColWidth += 1 'spread out spaces one proposed column width at a time
                        WhiteSpaceAreaLessVScrollbar -= 1

                    Else
                        CI.ProposedColWidth += PixelsPerColumn
                        WhiteSpaceAreaLessVScrollbar -= PixelsPerColumn
                    End If
                    If WhiteSpaceAreaLessVScrollbar <= 0 Then Exit For
                Next
                ' Entry 0 is the rightmost visible column, so the leftover pixels go to the last
                ' column on screen. For example, 130 spare pixels over 4 entries gives 32 each,
                ' and the remaining 2 go to entry 0. When the per-column amount was capped, the
                ' leftover is not added and stays as a gap.
                If AddRemainingWhiteSpace Then VisableColumnInfo(0).ProposedColWidth += WhiteSpaceAreaLessVScrollbar 'just add it to the first column with the number (or any other col)
            End If

            Dim DidAColumnChangeSize As Boolean
            For Each ColInfo As ColumnSizeInfo In VisableColumnInfo
                If ColInfo.C1Col.Width <> ColInfo.ProposedColWidth Then
                    ColInfo.C1Col.Width = ColInfo.ProposedColWidth
                    DidAColumnChangeSize = True

                End If
            Next

            If Me.mActiveCellEditor IsNot Nothing Then
                mActiveCellEditor.UpdatePosition()
            End If

            ' Row heights are recalculated only when a width actually changed.
            If DidAColumnChangeSize Then
                SetFixedRowHeight()
            End If

        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:AutoSizeGridColumns", Ex)
        Finally
        End Try
    End Sub

End Class

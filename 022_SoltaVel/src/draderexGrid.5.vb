Option Explicit On

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Draderex.Utils
Imports System.ComponentModel
Imports SoltaVel.DraderexGridColumn

Partial Public Class draderexGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid

    Private mFixedRowLines As Integer
    Private mNegativeNumberStyle As CellStyle
    Private mEmptyCellStyle As CellStyle
    Public Const ColWidthPadInPix As Integer = 10
    Public gotoMakeActiveRow As Boolean
    Public gotoVisible As Boolean

#Region "Server Communication Functions"

    ''' <summary>
    ''' Grid data from the server is processed by this procedure.
    ''' </summary>
    ''' <param name="pCommandParams">Index position 
    ''' - 0 = DRADEREX Command Name (GridPutRows)
    ''' - 1 = DRADEREX Grid Name (Control Path)
    ''' - 2 = Flag to clear the grid (Y, N)
    ''' - 3 = Starting Server Row Number (1, 21, 41, etc - Always 1 based)
    ''' - 4 = Ending Server Row Number (1, 21, 41, etc - Always 1 based)
    ''' - 5 = Total Number of Server Rows returned by the server
    ''' - 6 = Sort order: the first character is the sort order, the rest is the primary grid column number
    ''' - 7 = Concatenated list of data rows, each ending in a row delimiter, each row contains a list of server columns
    '''       each ending in a column delimiter
    ''' - 8 = optional parameter. This will tell draderexGrid whether to go to a row, jump to the top or bottom of a grid, or whether to
    '''       make the row visible or active.
    ''' - 9 = optional parameter. Go to row request flag.
    ''' </param>
    ''' <remarks></remarks>
    Public Sub AddServerDataToGrid(ByVal pCommandParams() As String, ByVal oUtils As Draderex.Utils.cUtils)

        Dim ColCnt As Integer
        Dim CurColServerSeq, Row, ServerRowNum, EndServerRowNum, StartServerRowNum As Integer
        Dim ThisChar As Char
        Dim cDraderexColumn As DraderexGridColumn
        Dim ColNum As Integer
        Dim GridColNum As Integer
        Dim TypeBoolean As Type = Type.GetType("System.Boolean")
        Dim ColMapToServer() As Integer
        Dim ColumnItem() As String
        Dim Fields() As String
        Dim LinkParts() As String
        Dim ClearAllDataRows As Boolean = False
        Dim PrimaryGridColumn As Integer = -1
        Dim PrimarySortOrder As String
        Dim CellText As String
        Dim Filter As String = Nothing
        Dim GotoRowRequest As String = "N"
        Dim NewGridRowsCount As Integer
        Dim ColType As DraderexGridColumn.ColumnType
        Dim IsBold, IsUnderline, IsItalic, CheckedValue As Boolean
        Dim ColorName As String
        Dim CharPos As Integer
        Dim PosIndex As Integer
        Dim PosChar As String

        Try
            LoadingData = True
            ' Default the column and row sent to blank
            StartServerRowNum = -1
            EndServerRowNum = -1
            TotalRows = -1

            If Not (pCommandParams.Length >= 3 AndAlso pCommandParams(2) IsNot Nothing) Then
                Throw New System.Exception("The Clear All Rows parameter is missing")
            ElseIf pCommandParams(2).ToUpper = "Y" Then
                ClearAllDataRows = True
            End If
            If pCommandParams.Length < 6 Then
                Throw New System.Exception("The parameter for TotalRows is missing!")
            End If

            StartServerRowNum = pCommandParams(3)
            EndServerRowNum = pCommandParams(4)
            TotalRows = pCommandParams(5)

            If pCommandParams.Length >= 9 Then
                Filter = pCommandParams(8)
            End If

            ' Grid rows include the fixed rows, e.g. 250 server rows with one fixed header row
            ' give 251 grid rows, indexes 0 to 250.
            NewGridRowsCount = TotalRows + Rows.Fixed

            If mTraceEnabled Then
                GarreFenDlg.LogMessage("GridPutRows: " & draderexName & ", Start=" & StartServerRowNum & ", End=" & EndServerRowNum & ", Count=" & TotalRows & " , Pos=" & Filter)
            End If

            If ClearAllDataRows Then
                ClearAllGridData(NewGridRowsCount)
            Else
                Rows.Count = NewGridRowsCount
            End If

            ' If clearing data then make a new array of loaded flags for the rows, otherwise keep what is
            ' already filled and resize it to the new row count.
            If ClearAllDataRows Then
                ' A clear starts fresh flags, sized to the grid row count so they can be indexed
                ' directly by grid row.
                ReDim mRowLoaded(NewGridRowsCount - 1)
                If mGridRowSelectionOption = GridRowSelectionOptions.MultiRowSelectViaCheckBox Then
                    ReDim ServersCheckState(NewGridRowsCount - 1)
                End If
            Else
                If mRowLoaded.Length <> NewGridRowsCount Then
                    ' ReDim Preserve keeps the flags of rows already loaded, so later batches do
                    ' not mark earlier rows as unloaded. Growing adds zeroed entries and shrinking
                    ' drops trailing ones.
                    ReDim Preserve mRowLoaded(NewGridRowsCount - 1)
                End If
                If mGridRowSelectionOption = GridRowSelectionOptions.MultiRowSelectViaCheckBox Then
                    If ServersCheckState.Length <> NewGridRowsCount Then
                        ReDim Preserve ServersCheckState(NewGridRowsCount - 1)
                    End If
                End If
            End If

            Rows.Frozen = RowsFrozenSave
            ' Set the width of the number column
            SetMinimumWidthForNumberCol(TotalRows)

            ' Check for a valid sort order before converting the column into an integer.
            If pCommandParams(6) IsNot Nothing AndAlso pCommandParams(6).Length > 1 Then
                PrimarySortOrder = pCommandParams(6).Substring(0, 1)
                ' The text after the first character is converted to Integer; a non-numeric rest
                ' throws and is reported by the Catch below. E.g. "A3" gives order "A" and column
                ' 3.
                PrimaryGridColumn = pCommandParams(6).Substring(1)
            End If
            ' When parameter 6 is missing or one character long, SortOrderStr becomes Nothing and
            ' the primary sort column keeps its old value.
            SortOrderStr = PrimarySortOrder

            If PrimaryGridColumn > -1 Then
                draderexPrimarySortCol = PrimaryGridColumn
            End If

            ' With no rows nothing is parsed, but the add row is still appended and the next batch
            ' counts as the first since the clear.
            If TotalRows = 0 Then
                mFirstDataSinceGridCleared = True
                If mDraderexAllowAddNewRows Then
                    AppendAddRow()
                End If
                Exit Sub
            End If

            ' Server row numbers are turned into local grid row indexes here, before the loop
            ' computes Row from StartServerRowNum. mLocalRowToServerRowAdj does the reverse when
            ' filling the row number column.
            StartServerRowNum += mServerRowToLocalRowAdj
            EndServerRowNum += mServerRowToLocalRowAdj
            ' Only data ending in ROW_SEP is parsed; otherwise ColumnItem stays Nothing and no
            ' cells are written, though the row count, sort and go-to settings from this call
            ' still apply. The trailing delimiter is cut before Split so no empty last row
            ' appears, e.g. "r1" & ROW_SEP & "r2" & ROW_SEP gives two items, not three.
            If pCommandParams(7) IsNot Nothing AndAlso pCommandParams(7).EndsWith(cUtils.ROW_SEP) Then
                ' Pick up the data, seperate it into delimited rows based on the ending delimiter and place into a string array
                Dim ListOfEncodedRows As String = pCommandParams(7).Substring(0, pCommandParams(7).Length - 1)
                ColumnItem = ListOfEncodedRows.Split(cUtils.ROW_SEP)
            End If

            If pCommandParams.Length >= 10 AndAlso pCommandParams(9) IsNot Nothing Then
                GotoRowRequest = pCommandParams(9)
            End If

            If ColumnItem IsNot Nothing Then
                ' Show that a bulk loading is happening
                SetBeginUpdate(UpdaterListEnum.AddServerDataToGrid)

                ' matching up server sequence position to the grid client's column setup for mapping. Remember that adding
                ' to the server and web pages the new columns in the grid all come at the End. Therefore the Service Client columns
                ' could be at position 3,4,8,9,12,20 ,were 1,2,5,6,7,13,14,15,16,17,18,19 do not exist and are not part of this
                ' grid definition.
                Dim ControlCol As Integer = -1
                ColCnt = Cols.Count - Cols.Fixed
                ' Map index is the zero-based server field position and the value is the grid
                ' column number, so Fields(i) lands in Cols(ColMapToServer(i)).
                ReDim ColMapToServer(ColCnt - 1)
                For ColNum = 1 To ColCnt
                    GridColNum = GetColumnNumberByColServerSequence(ColNum)
                    ColMapToServer(ColNum - 1) = GridColNum
                    If Cols(GridColNum).UserData IsNot Nothing Then
                        cDraderexColumn = CType(Cols(GridColNum).UserData, DraderexGridColumn)
                        If cDraderexColumn.draderexRowControlColumn Then
                            ' ControlCol is a zero-based field position, not a grid column. If
                            ' several columns are flagged, the last one wins.
                            ControlCol = ColNum - 1
                        End If
                    End If
                Next

                ' For each row coming back from the server
                For ServerRowNum = 0 To ColumnItem.Length - 1
                    Row = StartServerRowNum + ServerRowNum
                    If ColumnItem(ServerRowNum).EndsWith(cUtils.FIELD_SEP) Then
                        Fields = ColumnItem(ServerRowNum).Substring(0, ColumnItem(ServerRowNum).Length - 1).Split(cUtils.FIELD_SEP)
                    End If

                    ' Cols can not exceed the Cols specified at design time on the form since
                    ' they control the movement of the grid.
                    If Fields.Length > Cols.Count Then
                        Throw New draderexGrid.GridException.DataTableColsExceedGridDef()
                    End If

                    ' Server data for the row awaiting approval clears the pending marker; -1
                    ' means no row is waiting.
                    If Row = mRowNeedingServersApproval Then
                        mRowNeedingServersApproval = -1
                    End If

                    ' Each row must carry exactly one field per non-fixed column. The looser check
                    ' above compares against the total including fixed columns.
                    If Fields.Length <> ColCnt Then
                        Throw New System.Exception("Column mismatch - The grid is defined with '" & Cols.Count - Cols.Fixed & "' and there are '" & Fields.Length & "' being passed in from the application program.")
                    End If

                    'Clear the old value and assign a new value
                    If mAllowsDataChanges Then
                        ' Stored user data for every column, fixed ones included, is cleared so
                        ' values from an earlier load of this row do not survive the reload.
                        For ColNum = 0 To Cols.Count - 1
                            SetUserData(Row, ColNum, Nothing)
                        Next
                    End If

                    If ControlCol <> -1 Then
                        ' Control field positions: 0 is the foreground color letter (blank keeps
                        ' the default), 1 bold, 2 italic, 3 underline, 4 "C" makes the row
                        ' read-only, 5 is unused. Letters are upper-cased first, so "y" counts as
                        ' "Y". This method never sets AllowEditing back to True.
                        CellText = Fields(ControlCol)
                        If CellText.Trim.Length > 0 Then
                            IsBold = False
                            IsItalic = False
                            IsUnderline = False
                            ColorName = ""
                            For CharPos = 0 To CellText.Length - 1
                                ThisChar = CellText.Substring(CharPos, 1).ToUpper
                                Select Case CharPos
                                    Case Is = 0     ' Foreground color letter
                                        If ThisChar <> " " Then
                                            ColorName = ConvertColorLetterToColorName(ThisChar)
                                        End If
                                    Case Is = 1     ' Bold
                                        If ThisChar = "Y" Then
                                            IsBold = True
                                        End If
                                    Case Is = 2     ' Italic
                                        If ThisChar = "Y" Then
                                            IsItalic = True
                                        End If
                                    Case Is = 3     ' Underline
                                        If ThisChar = "Y" Then
                                            IsUnderline = True
                                        End If
                                    Case Is = 4     ' Row can not be edited
                                        If ThisChar = "C" Then
                                            Rows(Row).AllowEditing = False
                                        End If
                                    Case Is = 5
                                        ' Not used at the present time.
                                End Select
                            Next

                            ' Rows with the same flags share one named style, e.g. control text
                            ' "BY" gives Red and bold, style name "B__^RED".
                            Rows(Row).Style = GetDraderexStyle(IsBold, IsUnderline, IsItalic, ColorName, "")
                        End If
                    End If

                    ' Populate the new data, get rid of the trailing blanks first
                    For ColNum = 0 To Fields.Length - 1
                        ' Only trailing blanks are removed; leading blanks are kept. The date
                        ' branch trims both sides for its empty check.
                        CellText = Fields(ColNum).TrimEnd()
                        CurColServerSeq = ColMapToServer(ColNum)
                        If ColNum <> ControlCol Then
                            cDraderexColumn = CType(Cols(CurColServerSeq).UserData, DraderexGridColumn)
                            ColType = cDraderexColumn.ColType
                            Select Case True
                                Case ColType = DraderexGridColumn.ColumnType.Text

                                    If CellText.Length = 0 Then
                                        Me(Row, CurColServerSeq) = Nothing
                                    Else
                                        Me(Row, CurColServerSeq) = CellText
                                        ' --Check for negative numbers if needed
                                        If IsNegativeNumber(CellText) Then
                                            ' The style is set on every load, so a cell that was
                                            ' negative before loses the negative style once its
                                            ' value changes.
                                            SetCellStyle(Row, CurColServerSeq, mNegativeNumberStyle)
                                        Else
                                            SetCellStyle(Row, CurColServerSeq, mEmptyCellStyle)
                                        End If
                                    End If

                                Case ColType = DraderexGridColumn.ColumnType.DateControl
                                    If CellText.Trim.Length = 0 Then
                                        Me(Row, CurColServerSeq) = Nothing
                                    ElseIf CellText.Length = 8 Then
                                        Me(Row, CurColServerSeq) = oUtils.ConvertDateFromServer(CellText)
                                    Else
                                        Me(Row, CurColServerSeq) = CellText
                                    End If

                                Case ColType = DraderexGridColumn.ColumnType.NumericControl
                                    If CellText.Length = 0 Then
                                        Me(Row, CurColServerSeq) = Nothing
                                    Else
                                        ' The sign test runs on the raw server text, not on the
                                        ' formatted value.
                                        Me(Row, CurColServerSeq) = cDraderexColumn.FormatNumber(CellText)
                                        ' --Check for negative numbers if needed
                                        If IsNegativeNumber(CellText) Then
                                            SetCellStyle(Row, CurColServerSeq, mNegativeNumberStyle)
                                        Else
                                            SetCellStyle(Row, CurColServerSeq, mEmptyCellStyle)
                                        End If
                                    End If

                                Case ColType = DraderexGridColumn.ColumnType.CheckBoxControl
                                    ' Only an exact "Y" is checked. In the hidden-check
                                    ' multi-select mode the selection column drives row selection
                                    ' instead of a cell value.
                                    CheckedValue = CellText = "Y"
                                    If mMutiSelectMode = MutiSelectModes.MultiSelectHidenCheck AndAlso CurColServerSeq = mRowSelCtlColNum Then
                                        SetRowSelection(Row, CheckedValue)
                                    Else
                                        Me(Row, CurColServerSeq) = CheckedValue
                                    End If

                                Case ColType = DraderexGridColumn.ColumnType.HyperLink
                                    If CellText.Length = 0 Then
                                        Me(Row, CurColServerSeq) = Nothing
                                    Else
                                        LinkParts = CellText.Split(Hyperlink.Delimiter)
                                        ' A link must split into exactly two non-empty parts;
                                        ' anything else is stored as an empty string rather than
                                        ' Nothing.
                                        If LinkParts.Length = 2 AndAlso LinkParts(0).Length > 0 AndAlso LinkParts(1).Length > 0 Then
                                            Me(Row, CurColServerSeq) = New Hyperlink(LinkParts(0), LinkParts(1))
                                        Else
                                            Me(Row, CurColServerSeq) = ""
                                        End If
                                    End If

                                ' Select Case True tests in order, so this Boolean data type check
                                ' is reached only for column types not matched above.
                                Case Cols(CurColServerSeq).DataType Is TypeBoolean
                                    Me(Row, CurColServerSeq) = CellText = "Y"

                                Case Else
                                    If CellText.Length = 0 Then
                                        Me(Row, CurColServerSeq) = Nothing
                                    Else
                                        Me(Row, CurColServerSeq) = CellText
                                    End If

                            End Select

                            ' The cell is written first so the open editor picks up the new value,
                            ' and the same value is stored as user data.
                            If mActiveCellEditor IsNot Nothing AndAlso Row = mActiveCellEditor.Row AndAlso CurColServerSeq = mActiveCellEditor.Col Then
                                mActiveCellEditor.CopyGridDataToGridControl(Row, CurColServerSeq)
                                SetUserData(Row, CurColServerSeq, Me(Row, CurColServerSeq))
                            End If
                        End If  ' If ColNum <> ControlCol Then
                    Next ' For ColNum = 0 To Fields.Length - 1

                    ' Row has been loaded
                    If Cols.Fixed = 1 Then
                        If draderexRowNumbers Then
                            ' Shows the server row number, i.e. grid row plus
                            ' mLocalRowToServerRowAdj.
                            Me(Row, 0) = Row + mLocalRowToServerRowAdj
                        Else
                            Me(Row, 0) = Nothing
                        End If
                    End If

                    ' This method only ever stores 2 in these flags.
                    mRowLoaded(Row) = 2
                    If mGridRowSelectionOption = GridRowSelectionOptions.MultiRowSelectViaCheckBox Then
                        ServersCheckState(Row) = Fields(0) = "Y"
                    End If

                Next ' For ServerRowNum = 0 To ColumnItem.Length - 1

            End If

            ' Go-to flags are reset on every call that gets past the empty-result exit, so an old
            ' request is not repeated. A zero-row call leaves them as they were.
            gotoVisible = False
            gotoMakeActiveRow = False
            gotoPosition = ""

            'Determine if any row(s) are requested to go to.
            If Filter IsNot Nothing Then
                ' Letters are read left to right: M, T or B set the position (last one wins), V
                ' and A set flags, and the first position whose remaining text is numeric becomes
                ' the go-to row and ends the scan. E.g. "VA25" sets visible, active and row 25.
                For PosIndex = 0 To Filter.Length - 1
                    PosChar = Filter.Substring(PosIndex, 1)
                    If PosChar = "M" OrElse PosChar = "T" OrElse PosChar = "B" Then
                        gotoPosition = Filter.Substring(PosIndex, 1)
                    ElseIf PosChar = "V" Then
                        gotoVisible = True
                    ElseIf PosChar = "A" Then
                        gotoMakeActiveRow = True
                    ElseIf IsNumeric(Filter.Substring(PosIndex)) Then
                        ' This needs to be reworked if in the future a multirow select is asked to be set may need to make it so have a delimiter can send
                        ' more that two locations.
                        If Rows.Fixed = 0 Then
                            ' With no fixed rows the 1-based number is moved down by one, e.g. 25
                            ' becomes grid row 24. With fixed rows it is used as is.
                            gotoRow = Filter.Substring(PosIndex) - 1
                        Else
                            gotoRow = Filter.Substring(PosIndex)
                        End If
                        Exit For
                    End If
                Next
            End If

            ' Size the fixed rows when the first rows arrive
            If StartServerRowNum = 1 Then
                ' StartServerRowNum has already been shifted by the row adjustment, so this tests
                ' the local start.
                SetFixedRowHeight()
            End If

            ' Update the progress bar
            If pf IsNot Nothing AndAlso ColumnItem IsNot Nothing Then
                ' Maximum is raised before Value is added because a ProgressBar throws when Value
                ' exceeds Maximum.
                If pf.pb1.Value + ColumnItem.Length > pf.pb1.Maximum Then
                    pf.pb1.Maximum = pf.pb1.Value + ColumnItem.Length
                End If
                pf.pb1.Value += ColumnItem.Length
                pf.BringToFront()
                pf.Refresh()
                ' Once the last requested row has arrived, the next batch is requested from the
                ' row after it. This only happens while a progress form is set.
                If EndServerRowNum = LastRowRequested Then
                    RequestNextBatchOfMissingGridRows(EndServerRowNum + 1)
                End If
            End If

            ' Show the sort flag at the top once the columns have been loaded.
            If draderexSortOrder <> SortFlags.None AndAlso AllowSorting <> AllowSortingEnum.None Then
                ShowSortPosition = ShowSortPositionEnum.Flat
                ' draderexPrimarySortCol holds a server sequence, so it is mapped to a grid column
                ' before showing the sort flag.
                ShowSortAt(draderexSortOrder, GetColumnNumberByColServerSequence(draderexPrimarySortCol))
            Else
                ShowSortPosition = ShowSortPositionEnum.None
            End If

            If SortingGrid Then
                ' Set the minimum widths based on the sort column header.
                Dim PadForSort As Integer = FindMinWidthForColHeading(SortColumn.Index, mFixedRowLines, Nothing)
                ' The sorted column is only widened to fit its heading, never narrowed.
                If Cols(SortColumn.Index).Width < PadForSort Then
                    Cols(SortColumn.Index).Width = PadForSort
                End If
                SetFixedRowHeight()
            Else

                ' Adjust to the largest field displayed
                If mAutoAdjustGrid AndAlso mFirstDataSinceGridCleared Then
                    ' Auto-sizing runs only on the first batch after a clear, so later batches do
                    ' not resize columns while the user scrolls.
                    AutoSizeGridColumns(False)
                End If
            End If
            mFirstDataSinceGridCleared = False

            ' Grid is loaded and ready to process user input
            GridValidated = True

            If mDraderexAllowAddNewRows Then
                AppendAddRow()
            End If

        Catch ex As System.Exception
            ' Errors are shown, not rethrown. Row Processing gives the grid row being filled when
            ' the error happened.
            GarreFenDlg.ShowError("GridPutRows Error in draderexGrid:AddServerDataToGrid. " & Name & " - StartRow: " & StartServerRowNum & ", EndRow: " & EndServerRowNum & ", TotalRows: " & TotalRows & ", Row Processing: " & StartServerRowNum + ServerRowNum & ", Rows Fixed: " & Rows.Fixed, ex)
        Finally
            ' Finally also runs after the early exit for zero rows.
            LoadingData = False
            SetEndUpdate(UpdaterListEnum.AddServerDataToGrid)
        End Try
    End Sub


    ''' <summary>
    ''' Clear any data currently loaded in the grid. This happens when the search is changed or invalid and a new group
    ''' of data has to be loaded.
    ''' </summary>
    ''' <param name="NewGridRowsCount">Number of rows to set. This includes the header row.</param>
    ''' <remarks></remarks>
    Public Sub ClearAllGridData(ByVal NewGridRowsCount As Integer)

        Try
            '--Close the active cell editor if it's opened.
            If mActiveCellEditor IsNot Nothing Then
                ' The editor is closed before the rows it may point at are removed.
                mActiveCellEditor.EndEditing()
            End If

            LastRowRequested = 0
            RowsNeededCnt = -1

            ' Recreate the Add New row if being used
            If mDraderexAllowAddNewRows Then
                AppendAddRow()
            End If

            ' TotalRows is the count of rows from the server. NewGridRowsCount also
            ' includes the fixed rows.
            TotalRows = NewGridRowsCount - Rows.Fixed

            ' Remove all rows but the fixed rows. This makes the grid release
            ' the rows that are being held from the Add New Record row.
            Rows.Count = Rows.Fixed

            ' Now reset the row count
            Rows.Count = NewGridRowsCount

            ' Makes the next AddServerDataToGrid call auto-size the columns.
            mFirstDataSinceGridCleared = True
            TopRow = 0
            ' While re-sorting with a current row, focus moves to the first data row; otherwise
            ' position, focus and selection are all cleared.
            If SortingGrid AndAlso Rows.Count > Rows.Fixed AndAlso Row <> -1 Then
                If mMutiSelectMode = MutiSelectModes.MutliSelectVisableCheck Then
                    Rows(Rows.Fixed).Selected = True
                End If
                Row = Rows.Fixed
                mRowNumberOfUserFocus = Row
            Else
                mRowNumberOfUserFocus = -1
                mRowNeedingServersApproval = -1
                Row = -1
                Col = -1
                Rows.Selected.Count = 0
            End If

        Catch ex As System.Exception
            GarreFenDlg.ShowError("Error in draderexGrid:ClearAllGridData", ex)

        End Try
    End Sub

#End Region

#Region "New Grid Format & Display Functions"

    Private Function IsNegativeNumber(ByVal Value As String) As Boolean
        Dim ThisChar As Char
        Dim HyphenCnt, SlashCnt As Integer
        Dim CheckValue As String

        ' Negative means: at least 2 characters, starts with "-", does not end with "-", holds
        ' only digits, ".", ",", at most one "/" and exactly one "-". E.g. "-1,234.50" is
        ' negative, "12-", "-" and "--5" are not.
        CheckValue = Value.Trim
        ' A value is negative only if it starts with a hyphen and does not end with one
        If CheckValue.Length < 2 Then
            Return False
        ElseIf Not (CheckValue.StartsWith("-") AndAlso Not CheckValue.EndsWith("-")) Then
            Return False
        Else
            For Each ThisChar In CheckValue
                If ThisChar = "-" Then
                    HyphenCnt += 1
                ElseIf ThisChar = "/" Then
                    SlashCnt += 1

                ElseIf Not (ThisChar >= "0" _
                        AndAlso ThisChar <= "9" OrElse ThisChar = "." OrElse
                            ThisChar = ",") Then
                    Return False
                End If
            Next
            If SlashCnt > 1 OrElse HyphenCnt > 1 Then
                Return False
            Else
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Build a style of cells that can be reused. The style name tells what to expect in the grid cells:
    ''' should they be bold, underlined, italic, have a specific foreground color or a special back color.
    ''' </summary>
    ''' <param name="Bold">Cell is bold</param>
    ''' <param name="Underline">Cell Is underlined.</param>
    ''' <param name="Italic">Cell is italicized.</param>
    ''' <param name="ForgroundColorName">The color name of the text.</param>
    ''' <param name="BackgroundColorName">The color name of the background.</param>
    ''' <returns>Returns the cellstyle that was built or an existing style with the same name</returns>
    ''' <remarks>The style name holds B, U and I (or _ when not set), then ^ and the foreground color name,
    ''' and ^ and the background color name when one is given.
    ''' No format is given to cause the style to become Normal, non bold, not underline and not italic format.
    ''' </remarks>
    Private Function GetDraderexStyle(ByVal Bold As Boolean, ByVal Underline As Boolean, ByVal Italic As Boolean, ByVal ForgroundColorName As String, Optional ByVal BackgroundColorName As String = "") As CellStyle

        Dim StyleColor As Color
        Dim Styl As CellStyle
        Dim NewFont As Font
        Dim StyleBuilder As System.Text.StringBuilder
        Dim StyleName As String
        '--There is a ^ before the Forecolor and Backcolor so that the style name is also an identifier of what's inside of it.
        Try
            StyleBuilder = New System.Text.StringBuilder

            If Bold Then
                StyleBuilder.Append("B")
            Else
                StyleBuilder.Append("_")
            End If

            If Underline Then
                StyleBuilder.Append("U")
            Else
                StyleBuilder.Append("_")
            End If

            If Italic Then
                StyleBuilder.Append("I")
            Else
                StyleBuilder.Append("_")
            End If

            StyleBuilder.Append("^")
            StyleBuilder.Append(ForgroundColorName.ToUpper)

            If BackgroundColorName.Length > 0 Then
                StyleBuilder.Append("^")
                StyleBuilder.Append(BackgroundColorName.ToUpper)
            End If
            StyleName = StyleBuilder.ToString

            ' Styles are cached by name; the first call fixes their colors and font, and later
            ' calls with the same flags return the same style.
            If Styles.Contains(StyleName) Then
                Return (Styles.Item(StyleName))
            Else
                Styl = Styles.Add(StyleName)
                If ForgroundColorName.Length > 0 Then
                    StyleColor = Color.FromName(ForgroundColorName)
                    ' An unknown foreground name falls back to the grid's current ForeColor. An
                    ' unknown background name leaves the back color unset.
                    If Not StyleColor.IsKnownColor Then
                        StyleColor = ForeColor
                    End If
                    Styl.ForeColor = StyleColor
                End If

                If BackgroundColorName.Length > 0 Then
                    StyleColor = Color.FromName(BackgroundColorName)
                    If StyleColor.IsKnownColor Then
                        Styl.BackColor = StyleColor
                    End If
                End If

                ' Nothing means no flag is set, so the style keeps the inherited font.
                NewFont = BuildNewFont(Bold, Underline, Italic)
                If Not NewFont Is Nothing Then
                    Styl.Font = NewFont
                End If

                Return (Styl)
            End If

        Catch ex As System.Exception
            GarreFenDlg.ShowError("Error in draderexGrid:GetStyle. ", ex)
            ' On error the function returns Nothing.
            Exit Function
        End Try

    End Function

    Private Function BuildNewFont(ByVal Bold As Boolean, ByVal Underline As Boolean, ByVal Italic As Boolean) As Font
        Dim FontStyl As FontStyle = FontStyle.Regular

        If Bold Then
            ' Each flag is added at most once and the FontStyle values are distinct bits, so
            ' adding equals combining them.
            FontStyl += FontStyle.Bold
        End If

        If Underline Then
            FontStyl += FontStyle.Underline
        End If

        If Italic Then
            FontStyl += FontStyle.Italic
        End If

        If FontStyl = FontStyle.Regular Then
            Return Nothing
        Else
            ' Keeps the grid's font family and size and changes only the style.
            Return (New Font(Me.Font.FontFamily, Font.Size, FontStyl))
        End If
    End Function

    Private Function ConvertColorLetterToColorName(ByVal ColorLetter As Char) As String
        ' Letters A to X map to color names; any other character gives Black. The caller
        ' upper-cases the letter and skips blanks.
        Select Case ColorLetter
            Case "A"c
                Return ("RosyBrown")
            Case "B"c
                Return ("Red")
            Case "C"c
                Return ("Brown")
            Case "D"c
                Return ("LightYellow")
            Case "E"c
                Return ("Tan")
            Case "F"c
                Return ("Sienna")
            Case "G"c
                Return ("LemonChiffon")
            Case "H"c
                Return ("Yellow")
            Case "I"c
                Return ("Gold")
            Case "J"c
                Return ("NavajoWhite")
            Case "K"c
                Return ("Orange")
            Case "L"c
                Return ("Chocolate")
            Case "M"c
                Return ("DarkSeaGreen")
            Case "N"c
                Return ("Green")
            Case "O"c
                Return ("DarkGreen")
            Case "P"c
                Return ("LightBlue")
            Case "Q"c
                Return ("Blue")
            Case "R"c
                Return ("MidnightBlue")
            Case "S"c
                Return ("LightCyan")
            Case "T"c
                Return ("Teal")
            Case "U"c
                Return ("DarkSlateGray")
            Case "V"c
                Return ("LightGray")
            Case "W"c
                Return ("LightSlateGray")
            Case "X"c
                Return ("Gray")
            Case Else
                Return ("Black")
        End Select

    End Function
#End Region

End Class

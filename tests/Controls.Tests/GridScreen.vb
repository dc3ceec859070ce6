Imports SoltaVel

''' <summary>
''' What the host (026 DefineGrid / GridPutRows) does with a screen's grid: define its columns from
''' the server's column list, then add the rows the server sends with PUTROWS.
''' </summary>
Friend Module GridScreen

    ''' <summary>A display grid with a row-number column and one text column per caption, as DefineGrid makes it.</summary>
    Friend Sub DefineGrid(ByVal grid As draderexGrid, ByVal names() As String, ByVal captions() As String, Optional ByVal loadLayout As Boolean = False)
        grid.SetBeginUpdate(draderexGrid.UpdaterListEnum.DefineGrid)
        grid.InitializeGridToCleanState()
        grid.draderexGridNumber = 1
        grid.mGridRowSelectionOption = draderexGrid.GridRowSelectionOptions.SingleRowSelect
        grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.Free
        grid.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
        grid.Rows.Count = 1
        grid.Rows.Fixed = 1
        grid.Cols.Count = 1
        grid.Cols.Fixed = 1
        grid.Cols.Count = grid.Cols.Fixed + names.Length
        For i As Integer = 0 To names.Length - 1
            Dim col = grid.Cols(i + grid.Cols.Fixed)
            Dim gc As New DraderexGridColumn(DraderexGridColumn.ColumnType.Text, grid, col)
            gc.ColServerSequence = i + 1
            gc.draderexNumber = i + 1
            gc.draderexFieldType = Main.draderexFieldTypes.ftDisplay
            col.Name = names(i)
            col.Caption = captions(i)
            col.UserData = gc
        Next
        grid.InitializeGridColInfoForSizeing()
        ' The user's saved layout (modGridSettingsManager, in the company database).
        If loadLayout Then grid.LoadGridLayoutSettings("")
        grid.AdjustHeadingsForEmptyGrid()
        grid.SetEndUpdate(draderexGrid.UpdaterListEnum.DefineGrid)
        grid.Enabled = True
    End Sub

    ''' <summary>The PUTROWS parameters for all rows at once: clear, rows 1 to n of n, the sort ("A2" = ascending on server column 2).</summary>
    Friend Function PutRows(ByVal sort As String, ByVal ParamArray rows()() As String) As String()
        Dim data As New Text.StringBuilder
        For Each r In rows
            data.Append(String.Join(ChrW(28), r)).Append(ChrW(28)).Append(ChrW(30))
        Next
        Return {"PUTROWS", "1", "Y", "1", rows.Length.ToString(), rows.Length.ToString(), sort, data.ToString(), "", "N"}
    End Function

    Friend Function Column(ByVal grid As draderexGrid, ByVal col As Integer) As String()
        Return Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).Select(Function(r) CStr(grid(r, col))).ToArray()
    End Function
End Module

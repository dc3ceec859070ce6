' Builds the text commands that report a screen's state back to the server: a ScreenRet buffer
' with one separator-delimited slot per input field, and a GridRet for each grid that has a usable
' row selection. CollectInfoOnEnabledGridsThatHaveARowSelected first fills a GridsEnabled
' collection with a GridEnabledInfo for each visible, row-selectable grid whose selection is on a
' data row. SendGridRetAndGridRetEx then walks that collection. For single-select grids it calls
' BuildGrdRet, which stores its command on the info object; multi-select grids go to
' BuildAndSendGridRetEx instead. It then queues the stored GridRet commands, putting the grid that
' has an active cell editor after the others. Errors in each step are shown through GarreFenDlg
' and are not rethrown.
Imports System.Text
Imports System.Windows.Forms
Imports Draderex.Utils

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

    ''' <summary>
    ''' Returns the header plus field slots, so the caller can append more before sending; if an
    ''' exception is caught the function falls through and returns Nothing.
    ''' </summary>
    Private Function BuildFirstPartOfScreenRetWithFieldByFieldInfo() As StringBuilder

        Dim sScreenRet As New StringBuilder(2048)


        Try

            ' Chr(255) ends the command name; the field slots that follow are delimited by
            ' FIELD_SEP.
            sScreenRet.Append("ScreenRet" & Chr(255))

            ' Stays 0 when no field is marked changed, so the second loop then looks only at
            ' position 0.
            Dim lastChangedFieldIdx As Integer
            For fieldIdx As Integer = 0 To Me.DraderexFormPropertyExtention.LastFieldIdx - 1
                If Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(fieldIdx) Is Nothing Then Continue For
                If Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(fieldIdx).draderexFieldChanged Then
                    ' Holds one past the last changed position, so the second loop's inclusive
                    ' bound reaches one position beyond the last changed field; e.g. a last change
                    ' at index 3 gives a bound of 4 and slots 0 to 4.
                    lastChangedFieldIdx = fieldIdx + 1
                End If
            Next

            Dim fld As SoltaVel.iDraderexBufferControl
            ' Fields after the last changed one are left out entirely, which keeps the buffer
            ' short while earlier slots keep their positions.
            For fieldIdx As Integer = 0 To lastChangedFieldIdx
                fld = Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(fieldIdx)

                If fld Is Nothing Then Continue For
                ' Grids are reported through GridRet commands, and fields not in the buffer get no
                ' slot, so neither shifts the slot count.
                If Not fld.draderexInBuffer OrElse TypeOf (fld) Is SoltaVel.draderexGrid Then Continue For

                If Not fld.draderexTextBuffer Is Nothing AndAlso fld.draderexFieldChanged Then
                    ' A changed field that is all blanks is sent as a single space, so the server
                    ' can tell it apart from the empty slot used for an unchanged field.
                    If fld.draderexTextBuffer.Trim.Length = 0 Then
                        sScreenRet.Append(" " & FIELD_SEP)
                    Else
                        sScreenRet.Append(fld.draderexTextBuffer.TrimEnd & FIELD_SEP)
                    End If
                Else
                    ' Unchanged fields, and fields with no text buffer, still emit a separator so
                    ' later slots stay at their positions.
                    sScreenRet.Append(FIELD_SEP)
                End If


            Next fieldIdx

            Return sScreenRet

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in BuildScreenBuffer.", ex)
        Finally

        End Try


    End Function

    ''' <summary>
    ''' Adds to colGrids in field-position order; that order is the order in which
    ''' SendGridRetAndGridRetEx later builds and queues the commands.
    ''' </summary>
    Private Sub CollectInfoOnEnabledGridsThatHaveARowSelected(ByVal colGrids As GridsEnabled)

        Try
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                For fieldIdx As Integer = 0 To Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                    If TypeOf (Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(fieldIdx)) Is SoltaVel.draderexGrid Then
                        Dim grd As SoltaVel.draderexGrid = CType(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(fieldIdx), SoltaVel.draderexGrid)
                        ' Set on every grid found, including invisible or non-selectable ones,
                        ' before any selection checks.
                        grd.mDoingRoundTrip = True
                        If grd.Visible AndAlso Not grd.mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.NoRowSelect Then
                            Dim currentRow As Integer
                            ' A RowSel read that throws is treated as "no row selected" rather
                            ' than aborting the whole scan.
                            Try
                                currentRow = grd.RowSel
                            Catch ex As Exception
                                currentRow = -1
                            End Try
                            ' Rows below Rows.Fixed are header rows, so only a selection at or
                            ' past the first data row counts.
                            If currentRow >= grd.Rows.Fixed Then
                                If grd.mDraderexAllowAddNewRows Then
                                    ' Cleans up any pending add row before the row count is tested
                                    ' below, because that cleanup can change Rows.Count.
                                    grd.RemoveAnyAbandonAddRow()
                                    grd.MoveUserOffStarAddRow()
                                    ' If the only data row left is the selected first one, the
                                    ' grid is treated as having no selection; e.g. Fixed=1,
                                    ' Count=2, currentRow=1 gives -1.
                                    If currentRow = grd.Rows.Fixed AndAlso grd.Rows.Count = grd.Rows.Fixed + 1 Then
                                        currentRow = -1
                                    End If
                                End If
                                If currentRow >= grd.Rows.Fixed Then
                                    Dim gridRowSelectionInfo As New GridEnabledInfo
                                    With gridRowSelectionInfo
                                        .Grid = grd
                                        ' EditMode marks the grid whose cell editor is open;
                                        ' SendGridRetAndGridRetEx uses it to queue that grid's
                                        ' command last.
                                        If Not grd.mActiveCellEditor Is Nothing Then
                                            .EditMode = True
                                        End If
                                        .GridName = grd.draderexName
                                        .FieldPosition = grd.draderexFieldPosition
                                        .GridNumber = grd.draderexNumber
                                        ' True only for checkbox multi-select;
                                        ' SendGridRetAndGridRetEx uses this to skip queueing a
                                        ' GridRet for such grids.
                                        .MultiSelectMode = grd.mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.MultiRowSelectViaCheckBox
                                        colGrids.Add(gridRowSelectionInfo)

                                    End With
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' Adds the menu option and screen name to the error report when the form extension
            ' exists.
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error getting number of grids with a valid selection", ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error getting number of grids with a valid selection", ex)
            End If

        Finally

        End Try


    End Sub                                            'CollectInfoOnEnabledGridsThatHaveARowSelected
    Private Sub SendGridRetAndGridRetEx(ByVal bufferControl As Control, _
                                        ByVal colGrids As GridsEnabled)

        Try

            ' Build pass: a grid whose option is neither single nor checkbox multi-select gets no
            ' command built here.
            For Each gridRowSelectionInfo As GridEnabledInfo In colGrids

                'Build one grdret for each enabled grid

                Select Case gridRowSelectionInfo.Grid.mGridRowSelectionOption

                    Case SoltaVel.draderexGrid.GridRowSelectionOptions.SingleRowSelect

                        ' BuildGrdRet only stores the command in GridRetCommand; it is queued in
                        ' the loop below.
                        BuildGrdRet(gridRowSelectionInfo)

                    Case SoltaVel.draderexGrid.GridRowSelectionOptions.MultiRowSelectViaCheckBox

                        BuildAndSendGridRetEx(gridRowSelectionInfo.Grid)

                End Select

            Next

            ' Position of the grid with an active cell editor; stays -1 if there is none. When
            ' several are in edit mode, only the last one found is kept.
            Dim ccCurrent As Integer = -1
            ' Counts the position of the current item so the collection can be indexed alongside
            ' the For Each.
            Dim currentIndex As Integer = 0
            For Each gridRowSelectionInfo As GridEnabledInfo In colGrids
                If Not gridRowSelectionInfo.EditMode Then
                    If Not colGrids(currentIndex).GridRetCommand Is Nothing AndAlso Not colGrids(currentIndex).MultiSelectMode Then
                        ' Commands for grids not in edit mode are queued in collection order, each
                        ' with the "N" argument.
                        ConvertCmdStringToBytesThenAccumulateBytesToSendLater(colGrids(currentIndex).GridRetCommand, "N")
                    End If
                Else
                    ccCurrent = currentIndex
                End If
                currentIndex += 1
            Next
            ' The deferred edit-mode grid's command is queued after all other grids' commands.
            If ccCurrent > -1 Then
                If Not colGrids(ccCurrent).GridRetCommand Is Nothing Then
                    ConvertCmdStringToBytesThenAccumulateBytesToSendLater(colGrids(ccCurrent).GridRetCommand, "N")
                End If
            End If

        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error in SendGridRetAndGridRetEx", ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error in SendGridRetAndGridRetEx", ex)
            End If

        Finally

        End Try


    End Sub
    ''' <summary>
    ''' Fills grdInfo.GridRetCommand with a GridRet for the grid's focused row. It holds the grid
    ''' number, the server row and field number, and, for editable grids, the edit mode and any
    ''' changed column values.
    ''' </summary>
    Private Sub BuildGrdRet(ByVal grdInfo As GridEnabledInfo)

        Dim grd As SoltaVel.draderexGrid = grdInfo.Grid

        Dim fld As SoltaVel.DraderexGridColumn

        Dim sGridRet As StringBuilder
        Dim sGridFieldData As StringBuilder
        Dim sGridRowChanges As StringBuilder

        Dim intFieldNum As Integer
        Dim intColServerSeq As Integer
        Dim intColServerSeqThatHadChange As Integer

        Dim cdt As New cUtils

        Dim flagGridContainsAtLeastOneChange As Boolean

        Dim servCurrentRow As Integer
        Dim editModeAtRoundTrip As SoltaVel.draderexGrid.draderexGridEditMode

        Try

            ' Cleared first so the Finally block can tell whether the build finished.
            grdInfo.GridRetCommand = Nothing

            flagGridContainsAtLeastOneChange = False

            With grd

                .mServerHasEnabledGrid = False


                ' If the cursor sits in a fixed header row or column, focus is moved to a data
                ' column first so .Col yields a real field.
                If .Col < .Cols.Fixed OrElse .Row < .Rows.Fixed Then
                    grd.SetFocusToFirstOpenColumn()
                End If

                ' The current column's UserData gives the field number; if it is not a
                ' DraderexGridColumn an error with a stack trace is shown and intFieldNum stays 0.
                If TypeOf CType(.Cols(.Col), C1.Win.C1FlexGrid.RowCol).UserData Is SoltaVel.DraderexGridColumn Then
                    intFieldNum = CType((CType(.Cols(.Col), C1.Win.C1FlexGrid.RowCol).UserData), SoltaVel.DraderexGridColumn).draderexNumber
                Else
                    Dim st As New System.Diagnostics.StackTrace(True)
                    GarreFenDlg.ShowError("The Field Number could not be found for the current grid's column. Col#=" & .Col & _
                                          " Grid=" & grd.Name & vbCrLf & vbCrLf & st.ToString)
                End If
                sGridRet = New StringBuilder(4096)
                sGridRet.Append("GridRet" & Chr(255))
                ' Header: command name, Chr(255), the grid number, then Chr(0) before the row
                ' data.
                sGridRet.Append(CInt(grd.draderexGridNumber) & Chr(0))

                sGridFieldData = New StringBuilder(2048)
                sGridRowChanges = New StringBuilder(2048)


                'Compute Edit Mode for GridRet
                If .mAllowsDataChanges Then
                    ' An N mode is kept exactly as is, with no change scan, so the server gets
                    ' only the row reference and mode.
                    If grd.DraderexEditMode = SoltaVel.draderexGrid.draderexGridEditMode.N Then
                        'the user intervened with the server to stop
                        'the add row proc just for a view row
                        editModeAtRoundTrip = grd.DraderexEditMode
                    Else
                        ' The mode is read after this call on the focused row, then used for the
                        ' rest of the build.
                        .UserChangedRowData(.mRowNumberOfUserFocus)
                        editModeAtRoundTrip = grd.DraderexEditMode
                        ' In mode E no change scan is done, so no field data is sent.
                        If Not (editModeAtRoundTrip = SoltaVel.draderexGrid.draderexGridEditMode.E) Then

                            For Col As Integer = .Cols.Fixed To .Cols.Count - 1
                                If Not (CType(.Cols(Col), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing) Then
                                    ' With no fixed columns the server sequence is shifted by one
                                    ' (Col 0 maps to sequence 1); with one fixed column Col 1 maps
                                    ' to sequence 1.
                                    If .Cols.Fixed < 1 Then
                                        fld = grd.GetGridColumnByColServerSequence(Col + 1)
                                    Else
                                        fld = grd.GetGridColumnByColServerSequence(Col)
                                    End If

                                    If Not fld Is Nothing AndAlso fld.draderexFieldChanged Then
                                        ' Keeps the highest changed column, which becomes the end
                                        ' of the field-data loop.
                                        intColServerSeqThatHadChange = Col
                                        flagGridContainsAtLeastOneChange = True
                                    End If
                                End If
                            Next
                        End If

                    End If
                Else
                    ' Read-only grids are always reported in mode E.
                    editModeAtRoundTrip = SoltaVel.draderexGrid.draderexGridEditMode.E
                    ' The focus row must lie from Rows.Fixed to TotalRows+1; otherwise the grid's
                    ' current row is used.
                    If .mRowNumberOfUserFocus < .Rows.Fixed Or .mRowNumberOfUserFocus > .TotalRows + 1 Then
                        '                if current row is out of range then just grab the current row from the row selection in the grid
                        .mRowNumberOfUserFocus = .Row
                    End If

                End If

            End With

            servCurrentRow = grd.mRowNumberOfUserFocus

            With grd

                Dim servRowAdjust As Integer
                ' Converts the local row to the server's numbering; e.g. focus row 3 with an
                ' adjustment of -1 gives server row 2.
                servRowAdjust = servCurrentRow + .mLocalRowToServerRowAdj

                ' Row reference: server row, field number, then a row separator.
                sGridRowChanges.Append(servRowAdjust & FIELD_SEP & intFieldNum & FIELD_SEP & ROW_SEP)
                If flagGridContainsAtLeastOneChange Then
                    ' Walks columns only up to the last changed one, so trailing unchanged columns
                    ' are left out.
                    For intColServerSeq = .Cols.Fixed To intColServerSeqThatHadChange

                        If Not (CType(.Cols(intColServerSeq), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing) Then
                            Dim colIdx As Integer

                            If .Cols.Fixed < 1 Then
                                colIdx = grd.GetColumnNumberByColServerSequence(intColServerSeq + 1)
                            Else
                                colIdx = grd.GetColumnNumberByColServerSequence(intColServerSeq)

                            End If

                            fld = CType(CType(grd.Cols(colIdx), C1.Win.C1FlexGrid.RowCol).UserData, SoltaVel.DraderexGridColumn)

                            ' Read-only or unchanged columns keep their position with an empty
                            ' slot.
                            If fld.draderexReadonly OrElse Not fld.draderexFieldChanged Then
                                sGridFieldData.Append(FIELD_SEP)
                            Else
                                Select Case fld.ColType

                                    Case SoltaVel.DraderexGridColumn.ColumnType.DateControl
                                        ' Values are read at the local row servCurrentRow, not the
                                        ' adjusted server row; non-date text in a date column is
                                        ' sent empty.
                                        If IsDate(grd.Item(servCurrentRow, colIdx)) Then
                                            sGridFieldData.Append(cdt.ConvertDateToServer(CType(grd.Item(servCurrentRow, colIdx), Date)) & FIELD_SEP)
                                        Else
                                            sGridFieldData.Append(FIELD_SEP)
                                        End If
                                    Case SoltaVel.DraderexGridColumn.ColumnType.NumericControl

                                        If grd.Item(servCurrentRow, colIdx) Is Nothing OrElse grd.Item(servCurrentRow, colIdx).trim.length = 0 Then
                                            sGridFieldData.Append(" " & FIELD_SEP)
                                        Else
                                            ' Currency, thousands and percent marks are stripped,
                                            ' so "$1,234.50 " is sent as "1234.50".
                                            sGridFieldData.Append(grd.Item(servCurrentRow, colIdx).replace("$", "").Replace(",", "").Replace("%", "").TrimEnd & FIELD_SEP)
                                        End If

                                    Case SoltaVel.DraderexGridColumn.ColumnType.LookupControl
                                        ' Lookup and checkbox columns emit the value followed by
                                        ' an extra empty slot, two separators in all.
                                        sGridFieldData.Append(grd.Item(servCurrentRow, colIdx) & FIELD_SEP)
                                        sGridFieldData.Append(FIELD_SEP)

                                    Case SoltaVel.DraderexGridColumn.ColumnType.CheckBoxControl
                                        sGridFieldData.Append(grd.Item(servCurrentRow, colIdx) & FIELD_SEP)
                                        sGridFieldData.Append(FIELD_SEP)

                                    Case SoltaVel.DraderexGridColumn.ColumnType.CheckBoxControl
                                        If grd.Item(servCurrentRow, colIdx) = True Then
                                            sGridFieldData.Append("Y" & FIELD_SEP)
                                        Else
                                            sGridFieldData.Append("N" & FIELD_SEP)
                                        End If

                                    Case Else
                                        ' A blank value becomes a single space so the server can
                                        ' tell a cleared field from an unchanged one.
                                        If grd.Item(servCurrentRow, colIdx) Is Nothing OrElse grd.Item(servCurrentRow, colIdx).trim.length = 0 Then
                                            sGridFieldData.Append(" " & FIELD_SEP)
                                        Else
                                            sGridFieldData.Append(grd.Item(servCurrentRow, colIdx).TrimEnd & FIELD_SEP)
                                        End If
                                End Select
                            End If


                        End If

                    Next


                End If

            End With

            ' Closes the field-data row even when no columns were written.
            sGridFieldData.Append(ROW_SEP)

            If grd.mAllowsDataChanges Then
                Select Case editModeAtRoundTrip

                    Case SoltaVel.draderexGrid.draderexGridEditMode.N, _
                         SoltaVel.draderexGrid.draderexGridEditMode.D
                        ' N and D send the row reference and the enum member name as the mode,
                        ' with no field data.
                        sGridRet.Append(sGridRowChanges.ToString & Chr(0) & editModeAtRoundTrip.ToString)

                    Case SoltaVel.draderexGrid.draderexGridEditMode.A
                        If flagGridContainsAtLeastOneChange Then
                            ' Add mode sends row 0 instead of the focused row, plus field data
                            ' only when a change was found.
                            sGridRet.Append("0" & FIELD_SEP & ROW_SEP & Chr(0) & editModeAtRoundTrip.ToString & Chr(0) & sGridFieldData.ToString)
                        Else
                            sGridRet.Append("0" & FIELD_SEP & ROW_SEP & Chr(0) & editModeAtRoundTrip.ToString)
                        End If

                    ' Change mode sends the real row reference, plus field data only when a change
                    ' was found.
                    Case SoltaVel.draderexGrid.draderexGridEditMode.C
                        If flagGridContainsAtLeastOneChange Then
                            sGridRet.Append(sGridRowChanges.ToString & Chr(0) & editModeAtRoundTrip.ToString & Chr(0) & sGridFieldData.ToString)
                        Else
                            sGridRet.Append(sGridRowChanges.ToString & Chr(0) & editModeAtRoundTrip.ToString)
                        End If

                    ' Other modes, including E, send just the row reference with no mode text.
                    Case Else
                        sGridRet.Append(sGridRowChanges.ToString)
                End Select
            Else
                sGridRet.Append(sGridRowChanges.ToString)
            End If

            grdInfo.GridRetCommand = sGridRet.ToString

            sGridRet = Nothing
            sGridFieldData = Nothing
            sGridRowChanges = Nothing

        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error in BuildGrdRet", ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error in BuildGrdRet", ex)
            End If
        Finally

            ' After a caught exception a header-only GridRet is still stored, so the grid always
            ' has a command to queue.
            If grdInfo.GridRetCommand Is Nothing Then
                sGridRet = New StringBuilder(4096)
                sGridRet.Append("GridRet" & Chr(255))
                sGridRet.Append(CInt(grd.draderexGridNumber) & Chr(0))
                sGridRet.Append("")
                grdInfo.GridRetCommand = sGridRet.ToString
            End If

        End Try


    End Sub
    
End Class

' Clears the fields after the caret, raises a text-viewer event, asks the server for grid rows
' with "NeedRowsRet" command strings, records grid focus, and moves focus between controls by tab
' order or upward on the screen. A grid sort is never done locally. It locks the screen, marks the
' grid busy and sends a sort request, and the Catch undoes that lock only if the request failed
' after locking. The navigation methods read the form extension's control lists (by position, by
' tab index, by top). They skip read-only, disabled or hidden controls and fall back to the first
' or last keyable field. Shared class state includes mBlockNeedRows,
' mControlThatCausedSendToServer, mDoingRoundTrip and mSavedField.
#Region "Option Statements"

Option Explicit On

#End Region

#Region "Imports"

Imports C1.Win.C1FlexGrid
Imports Draderex
Imports SoltaVel
Imports TelvaRen
Imports SyyTunlc

#End Region

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region "Events"

#End Region

#Region "Class Level Variables"

#End Region

#Region "Properties"

#End Region

#Region "Clear Field(s)"

    ''' <summary>
    ''' Cuts the current text box at the caret, then blanks the buffer of every later editable text
    ''' box in position order and flags each one as changed.
    ''' </summary>
    Public Sub ClearAllFieldsFromCurrent(ByVal crntField As draderexTextBox)
        Try
            If TraceEnabled Then
                Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:ClearAllFieldsFromCurrent")
            End If
            Dim cFld As iDraderexBufferControl
            Dim ii As Integer
            Dim cnt As Integer
            Dim iStart As Integer
            Dim sData As String
            ' SelectionStart counts the characters before the caret, so text "ABCDEF" with the
            ' caret at 3 becomes "ABC".
            iStart = crntField.SelectionStart
            sData = crntField.Text.Substring(0, iStart)
            crntField.Text = sData
            cnt = DraderexFormPropertyExtention.FieldAndGridsByPosition.Count
            ' The loop starts at the current field's own position, so the test further down is
            ' what stops the current field from being blanked as well.
            For ii = crntField.draderexFieldPosition To cnt
                If TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition.Item(ii) Is draderexTextBox Then
                    cFld = DraderexFormPropertyExtention.FieldAndGridsByPosition.Item(ii)
                    If cFld IsNot Nothing Then
                        ' Only fields held in the buffer and not read-only are cleared; because
                        ' And does not short-circuit, ReadonlyOf is evaluated even when the field
                        ' is not in the buffer.
                        If cFld.draderexInBuffer = True And ReadonlyOf(cFld) = False Then
                            If cFld.draderexFieldPosition > crntField.draderexFieldPosition Then
                                cFld.draderexTextBuffer = ""
                                cFld.draderexFieldChanged = True
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' The screen name is added to the error report only when the form extension exists.
            If DraderexFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("Error clearing all fields from current", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("Error clearing all fields from current", ex)
            End If
        Finally
            If TraceEnabled Then
                Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:ClearAllFieldsFromCurrent")
            End If
        End Try

    End Sub

#End Region

#Region "Text Viewer"

    ''' <summary>
    ''' RaiseEvent runs the handlers synchronously, so an exception thrown by a handler is caught
    ''' here and shown instead of propagating to the caller.
    ''' </summary>
    Private Sub OpenLanviLio(ByVal FileName As String)
        Try
            RaiseEvent OpenTextViewer(FileName)
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in OpenTextViewer.", ex)
        Finally
        End Try
    End Sub

#End Region

#Region "Grid Events"

    ''' <summary>
    ''' Replaces the grid's local sort with a server request for the first page of rows in the new
    ''' order. Nothing is sent while row requests are blocked, when the grid is empty, when the
    ''' screen is locked, or when another control already started a send.
    ''' </summary>
    Private Sub draderexGridBeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs)
        Dim gc As DraderexGridColumn
        Try
            Dim iSt As Int32
            ' This is set before any early return, so every exit path still leaves the local sort
            ' cancelled.
            e.Cancel = True
            If mBlockNeedRows Then Return
            Dim ctl As draderexGrid = DirectCast(sender, draderexGrid)
            If ctl.TotalRows >= 1 AndAlso mAmsFormPropertyExtention.ScreenIsLocked = False Then
                If mControlThatCausedSendToServer Is Nothing Then
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            ' The grid is marked busy and the screen locked before sending. The server's reply
            ' (ScreenRead) resets them, or the Catch below when the request cannot be built.
            ctl.SortingGrid = True
            ctl.mDoingRoundTrip = True
            LockOrUnlockFormsControls(LockScreen.LockTheFields)

            ' A click inside the fixed columns, such as a row header, uses the first scrollable
            ' column: with Cols.Fixed = 1 and e.Col = 0, column 1's UserData supplies the column
            ' number.
            If e.Col < ctl.Cols.Fixed Then
                gc = DirectCast(ctl.Cols(ctl.Cols.Fixed).UserData, DraderexGridColumn)
            Else
                gc = DirectCast(ctl.Cols(e.Col).UserData, DraderexGridColumn)
            End If
            Dim mysOrder As String = ""
            ' The sort order becomes a single letter, with R for SortFlags.None; any other flag
            ' value leaves the letter empty.
            Select Case e.Order
                Case SortFlags.Ascending
                    mysOrder = "A"
                Case SortFlags.Descending
                    mysOrder = "D"
                Case SortFlags.None
                    mysOrder = "R"
            End Select
            ' The page size is forced to 50, so the request asks for min(TotalRows, 50) rows: 120
            ' rows gives 50, and 30 rows gives 30.
            ctl.mNumberOfRowsToGetPerRequest = 50
            If ctl.TotalRows > ctl.mNumberOfRowsToGetPerRequest Then
                iSt = ctl.mNumberOfRowsToGetPerRequest
            Else
                iSt = ctl.TotalRows
            End If
            Utils.GarreFenDlg.LogMessage("NeedRowsRet " + ctl.draderexName + " (GridBeforeSort) - Rows to get: " + CStr(iSt) + ", sort flag: " + mysOrder + ", Screen: " + mAmsFormPropertyExtention.ScreenName.ToUpper)
            Dim CmdStr As String
            ' The command name is followed by Chr(255), then by Chr(0)-separated fields: grid
            ' name, start row 1, end row, column number, sort letter and screen name, with both
            ' names upper-cased.
            CmdStr = "NeedRowsRet" + CStr(Chr(255))
            CmdStr = CmdStr + ctl.draderexName.ToUpper + Chr(0) + "1" + Chr(0) + CStr(iSt) + Chr(0) + CStr(gc.draderexNumber) + Chr(0) + mysOrder + Chr(0) + mAmsFormPropertyExtention.ScreenName.ToUpper
            ' The grid is made the form's current active control before the command goes out.
            mAmsFormPropertyExtention.Form.CrntActiveControl = ctl
            ConvertCmdStringToBytesThenSendBytesToChannel(CmdStr, "N")
            ' The sort order and column are stored only after the send returns without error, so a
            ' failure keeps the previous values.
            ctl.draderexSortOrder = e.Order
            ctl.draderexPrimarySortCol = e.Col
        Catch ex As Exception
            ' TryCast is used because the failure may have come from a sender that is not a grid.
            ' The unlock runs only when SortingGrid shows that the lock was already applied.
            Dim ctl As draderexGrid = TryCast(sender, draderexGrid)
            If ctl IsNot Nothing AndAlso ctl.SortingGrid Then
                ctl.SortingGrid = False
                ctl.mDoingRoundTrip = False
                LockOrUnlockFormsControls(LockScreen.UnlockTheFields)
            End If
            If mAmsFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("An error occurred in GridBeforeSort", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("An error occurred in GridBeforeSort", ex, MenuOption)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Sends a "NeedRowsRet" request for rows startRow through endrow with no sort column or order.
    ''' When row requests are blocked, it still sends if the main form's tag is SYVMOVIEW (compared
    ''' upper-cased).
    ''' </summary>
    Private Sub RequestGridRowsFromServer(ByVal sender As Object, ByVal startRow As Integer, ByVal endrow As Integer)
        Try
            If mBlockNeedRows AndAlso mMainForm.Tag.ToUpper <> "SYVMOVIEW" Then Return
            ' A row number below 1 is ignored silently, while an out-of-range pair further down is
            ' thrown and shown as an error.
            If startRow < 1 Or endrow < 1 Then Return
            Dim ctl As draderexGrid = DirectCast(sender, draderexGrid)
            Dim CmdStr As String
            CmdStr = "NeedRowsRet" + CStr(Chr(255))
            ' The request is logged before validation, so a bad range also appears in the log.
            Utils.GarreFenDlg.LogMessage("NeedRowsRet " + ctl.draderexName + " (GridGetRows) - Start row: " + CStr(startRow) + ", End row: " + CStr(endrow) + ", TotalRows: " + CStr(ctl.TotalRows) + ", Screen: " + mAmsFormPropertyExtention.ScreenName.ToUpper)
            ' The range must lie within 1..TotalRows and be in order: with TotalRows 100, a
            ' request for 51 to 120 throws.
            If startRow < 1 OrElse endrow < startRow OrElse endrow > ctl.TotalRows Then
                Dim msg As String = "Problem retrieving grid rows for Grid: " & ctl.draderexName & ". StartRow or EndRow is out of sync. StartRow: " & CStr(startRow) & ", EndRow: " & CStr(endrow)
                Throw New Exception(msg)
            End If
            ' The column and sort fields are left empty, so the command keeps the same six
            ' Chr(0)-separated fields as the sort request.
            CmdStr = CmdStr + ctl.draderexName.ToUpper + Chr(0) + CStr(startRow) + Chr(0) + CStr(endrow) + Chr(0) + Chr(0) + Chr(0) + mAmsFormPropertyExtention.ScreenName.ToUpper
            ConvertCmdStringToBytesThenSendBytesToChannel(CmdStr, "N")
        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("An error occurred in GridGetRows", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("An error occurred in GridGetRows", ex, MenuOption)
            End If
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' The check uses this class's own mDoingRoundTrip, not the grid's, so focus is not recorded
    ''' while the screen is locking or waiting on a reply.
    ''' </summary>
    Private Sub draderexGridEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If mAmsFormPropertyExtention.Form.LockingFormControls OrElse mDoingRoundTrip Then
            Else
                Dim ctl As draderexGrid = DirectCast(CType(sender, iDraderexBufferControl), draderexGrid)
                mAmsFormPropertyExtention.Form.CrntActiveControl = ctl
            End If
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in ClientForServerProcess.draderexGridEnter.", ex)
        Finally
        End Try
    End Sub

#End Region

#Region "Navigational Enhancements"

    ''' <summary>
    ''' Makes three passes over FieldsAndGridsByTabIndex and focuses the first control that is not
    ''' read-only, is enabled and is visible. If none qualifies, it goes to the first keyable field.
    ''' It returns Nothing when an error is shown.
    ''' </summary>
    Private Function ScrnTabToNextByTabIndex(ByVal crntfield As Control) As iDraderexBufferControl
        Try
            If DraderexFormPropertyExtention Is Nothing Then
                ' The throw goes to the Catch below, which shows the error and returns Nothing.
                Throw New ScrnHndlrExceptions.FormNotFound
            End If
            If crntfield Is Nothing Then
                Return ScrnGotoFirstKeyableField()
            End If
            Dim i As Integer
            Dim bc As iDraderexBufferControl
            Dim bcControl As Control
            Dim crntFieldIndex As Integer = -1
            ' The first pass stops on reaching the current control; before that, it accepts an
            ' entry listed earlier but with a higher TabIndex. For tab indexes [1, 5, 3 (current),
            ' 7], the control with 5 is chosen if keyable.
            For i = 0 To DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Count - 1
                bc = DirectCast(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Item(i), iDraderexBufferControl)
                If bc Is crntfield Then
                    crntFieldIndex = i
                    Exit For
                End If
                If DraderexFormPropertyExtention.FieldsAndGridsByTabIndex(i).TabIndex > crntfield.TabIndex Then
                    If Not ReadonlyOf(bc) Then
                        bcControl = bc
                        If bcControl.Enabled AndAlso bcControl.Visible Then
                            bcControl.Focus()
                            Return bc
                        End If
                    End If
                End If
            Next
            ' Second pass: controls after the current one in list order. crntFieldIndex stays -1 when the
            ' current control was not found, so this pass then starts at 0.
            For i = crntFieldIndex + 1 To DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Count - 1
                bc = DirectCast(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Item(i), iDraderexBufferControl)
                If Not ReadonlyOf(bc) Then
                    bcControl = bc
                    If bcControl.Enabled AndAlso bcControl.Visible Then
                        bcControl.Focus()
                        Return bc
                    End If
                End If
            Next
            ' The third pass wraps to the start of the list and can select the current control
            ' itself.
            For i = 0 To DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Count - 1
                bc = DirectCast(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Item(i), iDraderexBufferControl)
                If Not ReadonlyOf(bc) Then
                    bcControl = bc
                    If bcControl.Enabled = True AndAlso bcControl.Visible Then
                        bcControl.Focus()
                        Return bc
                    End If
                End If
            Next
            Return ScrnGotoFirstKeyableField()
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("Error tabbing to next by tab index", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("Error tabbing to next by tab index", ex)
            End If
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Mirrors tab-next but scans the list from the end. It takes a control with a lower TabIndex
    ''' found before the current control, then the controls before the current one, and then wraps
    ''' from the end.
    ''' </summary>
    Private Function ScrnTabToPriorByTabIndex(ByVal crntfield As Control) As iDraderexBufferControl
        Try
            If DraderexFormPropertyExtention Is Nothing Then
                Throw New ScrnHndlrExceptions.FormNotFound
            End If
            If crntfield Is Nothing Then
                Return ScrnGotoFirstKeyableField()
            End If
            Dim bc As iDraderexBufferControl
            Dim crntFieldIndex As Integer = -1
            For i As Integer = DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Count - 1 To 0 Step -1
                bc = DirectCast(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Item(i), iDraderexBufferControl)
                If bc Is crntfield Then
                    crntFieldIndex = i
                    Exit For
                End If
                If DraderexFormPropertyExtention.FieldsAndGridsByTabIndex(i).TabIndex < crntfield.TabIndex Then
                    If Not ReadonlyOf(bc) Then
                        Dim fld = DirectCast(bc, Control)
                        If fld.Enabled AndAlso fld.Visible Then
                            fld.Focus()
                            Return bc
                        End If
                    End If
                End If
            Next

            ' If the current control was not found, crntFieldIndex is -1 and this loop does not run.
            For i As Integer = crntFieldIndex - 1 To 0 Step -1
                bc = DirectCast(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Item(i), iDraderexBufferControl)
                If Not ReadonlyOf(bc) Then
                    Dim fld = DirectCast(bc, Control)
                    If fld.Enabled AndAlso fld.Visible Then
                        fld.Focus()
                        Return bc
                    End If
                End If
            Next
            ' The wrap pass starts again from the last list entry, so the current control can be
            ' chosen if nothing else qualifies.
            For i As Integer = DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Count - 1 To 0 Step -1
                bc = DirectCast(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Item(i), iDraderexBufferControl)
                If Not ReadonlyOf(bc) Then
                    Dim fld = DirectCast(bc, Control)
                    If fld.Enabled AndAlso fld.Visible Then
                        fld.Focus()
                        Return bc
                    End If
                End If
            Next
            Return ScrnGotoFirstKeyableField()
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("Error tabbing to prior by tab index", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("Error tabbing to prior by tab index", ex)
            End If
        End Try


    End Function

    ''' <summary>
    ''' Moves focus to the nearest control above the current one. If none is found and the field is
    ''' at or above the first keyable field, it wraps to the last keyable field. The trace messages
    ''' use the name ScrnTabToPriorByCol.
    ''' </summary>
    Private Sub ScrnNavigateUpbecauseOfUpArrowKey(ByVal crntfield As iDraderexBufferControl)
        If TraceEnabled Then
            Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:ScrnTabToPriorByCol")
        End If
        Dim controLToTransferTo As iDraderexBufferControl

        Try

            If DraderexFormPropertyExtention Is Nothing _
                   Or DraderexFormPropertyExtention Is Nothing Then
                Throw New ScrnHndlrExceptions.FormNotFound
            End If

            ' mSavedField is set only while it is Nothing, so repeated up-arrows measure
            ' horizontal distance from that saved field, not from each new field.
            If mSavedField Is Nothing Then
                mSavedField = crntfield
            End If

            ' Legacy forms use the live Top and Left values with the position list. Other forms
            ' use draderexOriginalDimensions with the BuffCtlsTops array.
            If DirectCast(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then

                Const ColOffset As Integer = 0
                Const ffld As Integer = 1
                ' Row 0..80 holds up to 81 candidates: column 0 is the horizontal distance from
                ' the saved field and column 1 is the position index.
                Dim aryDiffAndField(0 To 80, 0 To 1) As Integer
                Dim Idx As Integer
                Dim thefld As Integer

                Dim i As Integer
                ' Walks the positions downward from the current field to position 0.
                For i = crntfield.draderexFieldPosition To 0 Step -1
                    If TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(i) Is iDraderexBufferControl Then
                        controLToTransferTo = DraderexFormPropertyExtention.FieldAndGridsByPosition(i)
                        If Not ReadonlyOf(controLToTransferTo) AndAlso DirectCast(controLToTransferTo, System.Windows.Forms.Control).Visible Then
                            ' A local declared inside a VB loop without an initializer keeps its
                            ' value across iterations. minTop therefore latches the Top of the
                            ' first control found above the current one, and only controls on that
                            ' row are collected. While minTop is still 0, a control whose Top is 0
                            ' also qualifies.
                            Dim minTop As Integer
                            If minTop = 0 Then
                                If DirectCast(controLToTransferTo, System.Windows.Forms.Control).Top < DirectCast(crntfield, System.Windows.Forms.Control).Top Then
                                    minTop = DirectCast(controLToTransferTo, System.Windows.Forms.Control).Top
                                End If
                            End If
                            If minTop >= 0 Then
                                If DirectCast(controLToTransferTo, System.Windows.Forms.Control).Top = minTop Then
                                    If DirectCast(controLToTransferTo, System.Windows.Forms.Control).Left <= DirectCast(mSavedField, System.Windows.Forms.Control).Left Then

                                        ' Both branches store the absolute distance: with the
                                        ' saved Left at 120, candidates at Left 100 and 150 store
                                        ' 20 and 30.
                                        aryDiffAndField(Idx, ffld) = i
                                        aryDiffAndField(Idx, ColOffset) = DirectCast(mSavedField, System.Windows.Forms.Control).Left - DirectCast(controLToTransferTo, System.Windows.Forms.Control).Left
                                        Idx += 1
                                    Else
                                        aryDiffAndField(Idx, ffld) = i
                                        aryDiffAndField(Idx, ColOffset) = DirectCast(controLToTransferTo, System.Windows.Forms.Control).Left - DirectCast(mSavedField, System.Windows.Forms.Control).Left
                                        Idx += 1
                                    End If

                                End If
                            End If

                        End If
                    End If
                Next
                ' The strict < keeps the first entry on a tie, which is the candidate at the
                ' highest position, because collection ran downward.
                Dim minValue As Integer = -1
                For i = 0 To Idx - 1
                    If minValue = -1 Then
                        minValue = aryDiffAndField(i, ColOffset)
                        thefld = aryDiffAndField(i, ffld)
                    ElseIf aryDiffAndField(i, ColOffset) < minValue Then
                        minValue = aryDiffAndField(i, ColOffset)
                        thefld = aryDiffAndField(i, ffld)
                    End If
                Next
                ' Within this branch the legacy test is already true, so with no candidate the
                ' position list's LastKeyableField entry is used.
                If Idx = 0 Then
                    If DirectCast(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                        controLToTransferTo = DraderexFormPropertyExtention.FieldAndGridsByPosition(DraderexFormPropertyExtention.LastKeyableField)
                    Else
                        controLToTransferTo = ScrnGotoLastKeyableField()
                    End If
                Else
                    controLToTransferTo = DraderexFormPropertyExtention.FieldAndGridsByPosition(thefld)
                End If


            Else

                Dim curTabIndex As Integer
                Dim minValue As Integer = 10000
                Dim thecurfld As iDraderexBufferControl = crntfield
                Dim thetgtFld As Integer = -1

                ' If the current field is missing from BuffCtlsTops, IndexOf returns -1 and the
                ' loop is skipped. This leaves no target and falls through to the wrap check
                ' below.
                For curTabIndex = Array.IndexOf(DraderexFormPropertyExtention.BuffCtlsTops, crntfield) To 0 Step -1
                    If DraderexFormPropertyExtention.BuffCtlsTops(curTabIndex).draderexOriginalDimensions.Top < thecurfld.draderexOriginalDimensions.Top Then
                        Dim fld As iDraderexBufferControl = DraderexFormPropertyExtention.BuffCtlsTops(curTabIndex)
                        If IsBufferControlValid(fld) Then
                            Dim maxTopY As Integer = 0
                            ' Scans downward from the first valid control above, tracking the
                            ' largest vertical gap (maxTopY) and the smallest horizontal distance
                            ' (minValue). Only the first such control starts this scan, because of
                            ' the Exit For after it.
                            For ii As Integer = curTabIndex To 0 Step -1
                                Dim fld1 As iDraderexBufferControl = DraderexFormPropertyExtention.BuffCtlsTops(ii)
                                If IsBufferControlValid(fld1) Then
                                    If thecurfld.draderexOriginalDimensions.Top - fld1.draderexOriginalDimensions.Top > maxTopY Then
                                        maxTopY = thecurfld.draderexOriginalDimensions.Top - fld1.draderexOriginalDimensions.Top
                                    End If
                                    If fld1.draderexOriginalDimensions.Left >= thecurfld.draderexOriginalDimensions.Left Then
                                        If fld1.draderexOriginalDimensions.Left - thecurfld.draderexOriginalDimensions.Left < minValue Then

                                            minValue = fld1.draderexOriginalDimensions.Left - thecurfld.draderexOriginalDimensions.Left
                                            thetgtFld = ii
                                        End If
                                    ElseIf thecurfld.draderexOriginalDimensions.Left - fld1.draderexOriginalDimensions.Left < minValue Then
                                        minValue = thecurfld.draderexOriginalDimensions.Left - fld1.draderexOriginalDimensions.Left
                                        thetgtFld = ii
                                    End If
                                    ' Stops once the vertical gap exceeds the best horizontal
                                    ' distance. With the current field at Top 200 and Left 100, a
                                    ' field at (180, 130) gives gap 20 and distance 30, so the
                                    ' scan continues. A field at (150, 90) then gives gap 50 and
                                    ' distance 10, so the scan stops and picks it.
                                    If maxTopY > minValue Then
                                        Exit For
                                    End If
                                End If
                            Next
                            If thetgtFld > -1 Then
                                controLToTransferTo = DraderexFormPropertyExtention.BuffCtlsTops(thetgtFld)
                            End If
                            Exit For
                        End If
                    End If
                Next
            End If
            ' Grids also move to their first open cell, and choice controls focus their selected
            ' item without setting ActiveControl.
            If controLToTransferTo IsNot Nothing Then
                If TypeOf controLToTransferTo Is draderexGrid Then
                    ActiveForm.ActiveControl = DirectCast(controLToTransferTo, Control)
                    DirectCast(controLToTransferTo, draderexGrid).FocusToFirstOpenRowCol()
                ElseIf TypeOf controLToTransferTo Is DRADEREXChoice Then
                    DirectCast(controLToTransferTo, DRADEREXChoice).SetFocusToSelected()
                Else
                    ActiveForm.ActiveControl = DirectCast(controLToTransferTo, Control)
                End If
                Return
            End If
            ' The wrap to the last keyable field happens only when the current field is at or
            ' above the first keyable field's Top; otherwise focus stays where it is.
            If DirectCast(crntfield, Control).Top <= DraderexFormPropertyExtention.FieldsAndGridsByTabIndex(DraderexFormPropertyExtention.FirstKeyableField).Top Then
                ScrnGotoLastKeyableField()
                Exit Sub
            End If
            controLToTransferTo = crntfield

        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("Error tabing to prior by col", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("Error tabing to prior by col", ex)
            End If
        Finally
            ' The leave message is written in Finally, so it pairs with the entry trace even after
            ' an error.
            If TraceEnabled Then
                Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:ScrnTabToPriorByCol")
            End If
        End Try

    End Sub


#End Region

End Class

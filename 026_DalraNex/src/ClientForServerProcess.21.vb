' Moves keyboard focus between the buffer controls of the form held by
' DraderexFormPropertyExtention, in response to arrow keys and to row-start, row-end and
' previous-field requests. Down-arrow handling depends on the form's draderexLegacy flag. In
' legacy mode it walks FieldAndGridsByPosition and uses live control coordinates measured against
' mSavedField. Otherwise it walks BuffCtlsTops using draderexOriginalDimensions. Left and right
' arrows scan BuffCtlsLefts for controls on the current original Top, while the row methods scan
' the 1-based FieldsAndGridsByAmsFieldNumber collection. Every method traps its own exceptions and
' reports them through ShowError, and wraps its work in LogMessage tracing when TraceEnabled is
' set.
Imports System.Windows.Forms
Imports Draderex.Utils.GarreFenDlg
Imports TelvaRen
Imports MileVan.ObjectSubscriber
Imports System.Drawing
Imports IMainInterface
Imports Draderex.Utils.AmsBaseCollections
Imports SoltaVel
Imports BusObj

Partial Public NotInheritable Class ClientForServerProcess
    Implements iDisposable

    ''' <summary>
    ''' Finds the control one row below crntField that lies closest horizontally, and focuses it. If
    ''' nothing is found, focus wraps to the first keyable field when the current field is at or
    ''' below the last keyable field's row.
    ''' </summary>
    Private Sub ScrnNavigateDownBecauseOfDownArrowKey(ByVal crntField As iDraderexBufferControl)
        If TraceEnabled Then LogMessage("In ClientForServerProcess:ScrnTabToNextByCol")
        ' Counts the next-row candidates stored in closestSnapLeft. A value of zero after the scan
        ' means no candidate was found.
        Dim curFieldRow As Integer = 0
        Try
            If DraderexFormPropertyExtention Is Nothing Or _
                                        DraderexFormPropertyExtention Is Nothing Then
                Throw New ScrnHndlrExceptions.FormNotFound
            End If
            ' mSavedField is set only when it is Nothing, so repeated down presses keep measuring
            ' horizontal distance against the field where the descent started, not against each
            ' intermediate stop.
            If mSavedField Is Nothing Then
                mSavedField = crntField
            End If
            Dim poskey As Integer
            Dim i As Integer
            Dim j As Integer
            Dim FieldCtl As iDraderexBufferControl = Nothing
            Dim TopOfNextRow As Integer = 0
            Dim lowestNumberForSmallestXDistance As Integer
            Dim closestSnapLeft(,) As Integer
            ' The legacy path works on live Control.Top and Control.Left values. The other path
            ' uses each control's draderexOriginalDimensions.
            If DirectCast(Me.DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).draderexLegacy Then
                ' Each row holds a candidate pair: column 0 is the absolute horizontal distance to
                ' mSavedField and column 1 is the candidate's position index.
                ReDim closestSnapLeft(80, 1)
                Dim crntIndex As Integer = crntField.draderexFieldPosition
                ' draderexFieldPosition doubles as the index into FieldAndGridsByPosition, so the
                ' scan starts at the current field and only looks forward in position order.
                For i = crntIndex To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                    FieldCtl = Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(i)
                    ' Only editable, visible controls can define or belong to the next row.
                    If ReadonlyOf(FieldCtl) = False And DirectCast(FieldCtl, Control).Visible Then
                        ' The first qualifying control whose Top is greater than the current
                        ' field's Top fixes TopOfNextRow. After that, only controls with exactly
                        ' that Top are collected, so rows further down are ignored.
                        If TopOfNextRow = 0 Then
                            If DirectCast(FieldCtl, Control).Top > DirectCast(crntField, Control).Top Then
                                TopOfNextRow = DirectCast(FieldCtl, Control).Top
                            End If
                        End If
                        If TopOfNextRow > 0 Then
                            If DirectCast(FieldCtl, Control).Top = TopOfNextRow Then
                                ' Both branches store an absolute distance, so fields left and
                                ' right of the saved column compete equally. Example: with the
                                ' saved Left at 120 and next-row fields at 100, 150 and 130, the
                                ' stored distances are 20, 30 and 10.
                                If DirectCast(FieldCtl, Control).Left <= DirectCast(mSavedField, Control).Left Then
                                    closestSnapLeft(curFieldRow, 1) = i
                                    closestSnapLeft(curFieldRow, 0) = DirectCast(mSavedField, Control).Left - DirectCast(FieldCtl, Control).Left
                                    curFieldRow += 1
                                Else
                                    closestSnapLeft(curFieldRow, 1) = i
                                    closestSnapLeft(curFieldRow, 0) = DirectCast(FieldCtl, Control).Left - DirectCast(mSavedField, Control).Left
                                    curFieldRow += 1
                                End If
                            End If
                        End If
                    End If
                Next
                ' Selects the smallest stored distance. Because the comparison is strict, the
                ' candidate earliest in position order wins a tie. In the example above, index 2
                ' (distance 10) is chosen.
                lowestNumberForSmallestXDistance = -1
                For j = 0 To curFieldRow - 1
                    If lowestNumberForSmallestXDistance = -1 Then
                        lowestNumberForSmallestXDistance = closestSnapLeft(j, 0)
                        poskey = closestSnapLeft(j, 1)
                    Else
                        If closestSnapLeft(j, 0) < lowestNumberForSmallestXDistance Then
                            lowestNumberForSmallestXDistance = closestSnapLeft(j, 0)
                            poskey = closestSnapLeft(j, 1)
                        End If
                    End If
                Next
                ' When no control lies on a lower row, focus goes to the form's FirstKeyableField
                ' entry.
                If curFieldRow = 0 Then
                    If DirectCast(Me.DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).draderexLegacy Then
                        FieldCtl = DraderexFormPropertyExtention.FieldAndGridsByPosition(DraderexFormPropertyExtention.FirstKeyableField)
                    Else
                        FieldCtl = ScrnGotoFirstKeyableField()
                    End If
                Else
                    FieldCtl = DraderexFormPropertyExtention.FieldAndGridsByPosition(poskey)
                End If
            Else
                Dim givenField As iDraderexBufferControl
                Dim nextRowField As iDraderexBufferControl
                Dim candidateCtl As iDraderexBufferControl
                ' Xdistance starts at 10000, so any candidate closer than that becomes the first
                ' match.
                Dim Xdistance As Integer = 10000
                Dim FoundYDistance As Integer = 0
                Dim FoundField As Integer = -1
                givenField = crntField
                ' The scan starts at crntField's own index in BuffCtlsTops. It stops at the first
                ' later entry that is both lower on the form and valid, and that entry anchors the
                ' search.
                For i = Array.IndexOf(Me.DraderexFormPropertyExtention.BuffCtlsTops, givenField) To Me.DraderexFormPropertyExtention.BuffCtlsTops.Length - 1
                    If Me.DraderexFormPropertyExtention.BuffCtlsTops(i).draderexOriginalDimensions.Top > givenField.draderexOriginalDimensions.Top Then
                        nextRowField = Me.DraderexFormPropertyExtention.BuffCtlsTops(i)
                        If IsBufferControlValid(nextRowField) Then
                            ' The inner scan starts at that anchor and keeps the valid candidate
                            ' with the smallest horizontal distance from the given field. It also
                            ' tracks the largest vertical offset seen so far.
                            For j = i To Me.DraderexFormPropertyExtention.BuffCtlsTops.Length - 1
                                candidateCtl = Me.DraderexFormPropertyExtention.BuffCtlsTops(j)
                                If IsBufferControlValid(candidateCtl) Then
                                    If candidateCtl.draderexOriginalDimensions.Top - givenField.draderexOriginalDimensions.Top > FoundYDistance Then
                                        FoundYDistance = candidateCtl.draderexOriginalDimensions.Top - givenField.draderexOriginalDimensions.Top
                                    End If
                                    If candidateCtl.draderexOriginalDimensions.Left >= givenField.draderexOriginalDimensions.Left Then
                                        If candidateCtl.draderexOriginalDimensions.Left - givenField.draderexOriginalDimensions.Left < Xdistance Then
                                            Xdistance = candidateCtl.draderexOriginalDimensions.Left - givenField.draderexOriginalDimensions.Left
                                            FoundField = j
                                        End If
                                    Else
                                        If givenField.draderexOriginalDimensions.Left - candidateCtl.draderexOriginalDimensions.Left < Xdistance Then
                                            Xdistance = givenField.draderexOriginalDimensions.Left - candidateCtl.draderexOriginalDimensions.Left
                                            FoundField = j
                                        End If
                                    End If
                                    ' The scan ends once the farthest vertical offset exceeds the
                                    ' best horizontal distance. Example: given Top 10 Left 100, a
                                    ' candidate at Top 30 Left 40 gives Y 20, X 60 and the scan
                                    ' continues; the next at Top 30 Left 110 gives X 10, then 20 >
                                    ' 10 ends it with that field chosen.
                                    If FoundYDistance > Xdistance Then
                                        Exit For
                                    End If
                                End If
                            Next
                            If FoundField > -1 Then
                                FieldCtl = Me.DraderexFormPropertyExtention.BuffCtlsTops(FoundField)
                            End If
                            ' Only the first lower valid control anchors a search. The outer loop
                            ' ends here whether or not a match was found.
                            Exit For
                        End If
                    End If
                Next
            End If
            ' Grids and choice controls are focused through their own methods, so a grid lands on
            ' its first open cell and a choice lands on its selected item. Any other control
            ' simply becomes the form's ActiveControl.
            If Not FieldCtl Is Nothing Then
                If TypeOf FieldCtl Is draderexGrid Then
                    ActiveForm.ActiveControl = FieldCtl
                    DirectCast(FieldCtl, draderexGrid).FocusToFirstOpenRowCol()
                ElseIf TypeOf FieldCtl Is DRADEREXChoice Then
                    DirectCast(FieldCtl, DRADEREXChoice).SetFocusToSelected()
                Else
                    ActiveForm.ActiveControl = FieldCtl
                End If
            Else
                ' No control below was found. If the current field is on or below the last keyable
                ' field's row, the move wraps to the top of the form.
                If DirectCast(crntField, Control).Top >= DraderexFormPropertyExtention.FieldsAndGridsByTabIndex(DraderexFormPropertyExtention.LastKeyableField).Top Then
                    ScrnGotoFirstKeyableField()
                Else
                    ' Otherwise focus stays on the current field.
                    FieldCtl = crntField
                End If
            End If
        Catch ex As Exception
            ' The screen name is only added to the error report when the form extension exists,
            ' because reading it from Nothing would throw again inside the handler.
            If Not DraderexFormPropertyExtention Is Nothing Then
                ShowError("Error tabing to next by col", ex, _
                                MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                ShowError("Error tabing to next by col", ex)
            End If
        Finally
            If TraceEnabled Then
                LogMessage("Leave ClientForServerProcess:ScrnTabToNextByCol")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Focuses the nearest valid control to the right on the same original Top. If there is none,
    ''' it wraps to the leftmost valid control on that row.
    ''' </summary>
    Private Sub ScrnNavigateRightBecauseOfRightArrowKey(ByVal crntField As iDraderexBufferControl)
        Dim lowerLeft As iDraderexBufferControl
        Dim upperRight As iDraderexBufferControl
        Try
            Dim FieldCtl As iDraderexBufferControl
            Dim previousField As iDraderexBufferControl
            If Me.DraderexFormPropertyExtention Is Nothing Or _
                                        Me.DraderexFormPropertyExtention Is Nothing Then
                Throw New ScrnHndlrExceptions.FormNotFound
            End If
            ' previousField is reassigned to crntField on every pass, so all comparisons are
            ' against the current field's original coordinates.
            For i As Integer = 0 To Me.DraderexFormPropertyExtention.BuffCtlsLefts.Length - 1
                'Find field to the right
                previousField = crntField
                If Me.DraderexFormPropertyExtention.BuffCtlsLefts(i).draderexOriginalDimensions.Top = previousField.draderexOriginalDimensions.Top Then
                    FieldCtl = Me.DraderexFormPropertyExtention.BuffCtlsLefts(i)
                    If IsBufferControlValid(FieldCtl) Then
                        ' lowerLeft tracks the leftmost valid control on the row, which can be
                        ' crntField itself. It becomes the wrap-around target.
                        If lowerLeft Is Nothing Then
                            lowerLeft = FieldCtl
                        Else
                            If FieldCtl.draderexOriginalDimensions.Left < lowerLeft.draderexOriginalDimensions.Left Then
                                lowerLeft = FieldCtl
                            End If
                        End If
                        ' upperRight keeps the smallest Left that is still greater than the
                        ' current field's Left. Example: with row fields at Left 10, 50 and 90 and
                        ' the current field at 50, it picks 90; from 90 nothing qualifies, so
                        ' focus wraps to 10.
                        If FieldCtl.draderexOriginalDimensions.Left > previousField.draderexOriginalDimensions.Left Then
                            If upperRight Is Nothing Then
                                upperRight = FieldCtl
                            Else
                                If FieldCtl.draderexOriginalDimensions.Left < upperRight.draderexOriginalDimensions.Left Then
                                    upperRight = FieldCtl
                                End If
                            End If
                        End If
                    End If
                End If
            Next i
            ' If the row has no valid control at all, both references stay Nothing and focus is
            ' not changed.
            If upperRight Is Nothing Then
                If lowerLeft IsNot Nothing Then DirectCast(lowerLeft, Control).Focus()
            Else
                DirectCast(upperRight, Control).Focus()
            End If
        Catch ex As Exception
            ShowError("An error occurred in ScrnTabToRightByCol.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the right-arrow handler. It focuses the nearest valid control to the left on the
    ''' same original Top, or wraps to the rightmost one.
    ''' </summary>
    Private Sub ScrnNavigateLeftBecauseOfLeftArrowKey(ByVal crntField As iDraderexBufferControl)
        Dim lowerLeft As iDraderexBufferControl
        Dim UpperRight As iDraderexBufferControl
        Try
            Dim FieldCtl As iDraderexBufferControl
            Dim previousField As iDraderexBufferControl
            If Me.DraderexFormPropertyExtention Is Nothing Or _
                                        Me.DraderexFormPropertyExtention Is Nothing Then
                Throw New ScrnHndlrExceptions.FormNotFound
            End If
            For i As Integer = 0 To Me.DraderexFormPropertyExtention.BuffCtlsLefts.Length - 1
                'Find field to the left
                previousField = crntField
                If Me.DraderexFormPropertyExtention.BuffCtlsLefts(i).draderexOriginalDimensions.Top = previousField.draderexOriginalDimensions.Top Then
                    FieldCtl = Me.DraderexFormPropertyExtention.BuffCtlsLefts(i)
                    If IsBufferControlValid(FieldCtl) Then
                        ' UpperRight tracks the rightmost valid control on the row and becomes the
                        ' wrap target when nothing lies to the left.
                        If UpperRight Is Nothing Then
                            UpperRight = FieldCtl
                        Else
                            If FieldCtl.draderexOriginalDimensions.Left > UpperRight.draderexOriginalDimensions.Left Then
                                UpperRight = FieldCtl
                            End If
                        End If
                        ' lowerLeft keeps the largest Left still below the current field's Left.
                        ' Example: with fields at Left 10, 50 and 90 and the current field at 50,
                        ' it picks 10; from 10 it wraps to 90.
                        If FieldCtl.draderexOriginalDimensions.Left < previousField.draderexOriginalDimensions.Left Then
                            If lowerLeft Is Nothing Then
                                lowerLeft = FieldCtl
                            Else
                                If FieldCtl.draderexOriginalDimensions.Left > lowerLeft.draderexOriginalDimensions.Left Then
                                    lowerLeft = FieldCtl
                                End If
                            End If
                        End If
                    End If
                End If
            Next i
            If lowerLeft Is Nothing Then
                If UpperRight IsNot Nothing Then DirectCast(UpperRight, Control).Focus()
            Else
                DirectCast(lowerLeft, Control).Focus()
            End If
        Catch ex As Exception
            ShowError("An error occurred in ScrnTabToLeftByCol.", ex)
        Finally
        End Try
    End Sub

#Region " Private Functions"

    ''' <summary>
    ''' Focuses the leftmost editable control that shares crntField's Top and lies to its left. If
    ''' no such control exists, focus is unchanged. crntField is typed as Object, so its top and
    ''' left are read late-bound.
    ''' </summary>
    Private Sub ScrnGotoFirstKeyableFieldOnRow(ByVal crntField As Object)
        Try
            If TraceEnabled Then
                LogMessage("In ClientForServerProcess:ScrnGotoFirstKeyableFieldOnRow")
            End If
            Dim FieldOnRow As iDraderexBufferControl
            Dim StartField As Windows.Forms.Control = Nothing
            ' Holds the candidates in discovery order. Its indexes run from 0 to 50.
            Dim sortedField As Windows.Forms.Control() = New Windows.Forms.Control(50) {}
            Dim lastOne As Integer = 0
            If TypeOf crntField Is iDraderexBufferControl Then
                ' FieldsAndGridsByAmsFieldNumber is read with indexes 1 to Count, and empty slots
                ' are skipped. Visibility is not checked here.
                For sfnum As Integer = 1 To _
                    Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber.Count
                    FieldOnRow = Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum)
                    If Not FieldOnRow Is Nothing Then
                        If ReadonlyOf(FieldOnRow) = False Then
                            ' Matching uses live Control.Top and Left, not
                            ' draderexOriginalDimensions as the arrow-key handlers do.
                            If DirectCast(FieldOnRow, Control).Top = crntField.top Then
                                If DirectCast(FieldOnRow, Control).Left < crntField.left Then
                                    sortedField(lastOne) = FieldOnRow
                                    lastOne += 1
                                End If
                            End If
                        End If
                    End If
                Next sfnum
                ' Picks the smallest Left among the candidates. On a tie, the first candidate in
                ' field-number order is kept.
                For i As Integer = 0 To lastOne - 1
                    If StartField Is Nothing Then
                        StartField = sortedField(i)
                    End If
                    If sortedField(i).Left < StartField.Left Then
                        StartField = sortedField(i)
                    End If
                Next
                ' The chosen control is found again in the collection by reference before it is
                ' focused.
                If Not StartField Is Nothing Then
                    For sfnum As Integer = 1 To _
                                       Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber.Count
                        If Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum) Is StartField Then
                            ' When the match is the current field and is a text box, the caret is
                            ' also moved to position 0.
                            If Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum) Is crntField And _
                                     TypeOf Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum) Is draderexTextBox Then
                                DirectCast(Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum), Control).Focus()
                                DirectCast(Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum), draderexTextBox).SelectionStart = 0
                            Else
                                DirectCast(Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum), Control).Focus()
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                ShowError("Error goto first keyable field on row", _
                    ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                ShowError("Error goto first keyable field on row", ex)
            End If
        Finally
            If TraceEnabled Then
                LogMessage("Leave ClientForServerProcess:ScrnGotoFirstKeyableFieldOnRow")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Focuses the rightmost editable control that shares crntField's Top and lies to its right. If
    ''' none exists, nothing changes.
    ''' </summary>
    Private Sub ScrnGotoLastKeyableFieldOnRow(ByVal crntField As Object)
        Try
            If TraceEnabled Then
                LogMessage("In ClientForServerProcess:ScrnGotoLastKeyableFieldOnRow")
            End If
            Dim FieldOnRow As Windows.Forms.Control
            Dim StartField As Windows.Forms.Control = Nothing
            Dim sortedField As Windows.Forms.Control() = New Windows.Forms.Control(50) {}
            Dim lastOne As Integer = 0
            ' Every non-null, editable field right of the current one on the same Top is a
            ' candidate. Visibility is not checked here.
            If TypeOf crntField Is iDraderexBufferControl Then
                For sfnum As Integer = 1 To _
                    Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber.Count
                    FieldOnRow = Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum)
                    If Not FieldOnRow Is Nothing Then
                        If FieldOnRow.Top = crntField.top AndAlso Not ReadonlyOf(FieldOnRow) Then
                            If FieldOnRow.Left > crntField.left Then
                                sortedField(lastOne) = FieldOnRow
                                lastOne += 1
                            End If
                        End If
                    End If
                Next sfnum
                For idx As Integer = 0 To lastOne - 1
                    If StartField Is Nothing Then
                        StartField = sortedField(idx)
                    End If
                    ' Keeps the largest Left. A tie leaves the earlier candidate in field-number
                    ' order.
                    If sortedField(idx).Left > StartField.Left Then
                        StartField = sortedField(idx)
                    End If
                Next idx
                ' The chosen control is located again by reference in
                ' FieldsAndGridsByAmsFieldNumber and focused.
                If Not StartField Is Nothing Then
                    For sfnum As Integer = 1 To _
                                Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber.Count
                        If Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum) Is StartField Then
                            DirectCast(Me.DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(sfnum), Control).Focus()
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                ShowError("Error goto last keyable field on row", ex, _
                    MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                ShowError("Error goto last keyable field on row", ex)
            End If
        Finally
            If TraceEnabled Then
                LogMessage("Leave ClientForServerProcess:ScrnGotoLastKeyableFieldOnRow")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves focus to the nearest earlier usable control in position order. When no earlier control
    ''' qualifies, it falls back to the first editable control on the form.
    ''' </summary>
    Private Sub SetPriorAccessibleFieldFocus(ByVal field As iDraderexBufferControl)
        Try
            If TraceEnabled Then
                LogMessage("In ClientForServerProcess:SetPriorAccessibleFieldFocus")
            End If
            ' The backward search runs only when the MDI child form has a PanelCtl. Without one,
            ' only the forward fallback below is used.
            Dim PanelCtl As draderexPanel = DirectCast(Me.DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl
            If Not PanelCtl Is Nothing Then
                ' Walks down from the field's own position. The position check on the next line
                ' skips the field itself, so only strictly earlier controls qualify.
                For idx As Integer = field.draderexFieldPosition To 0 Step -1
                    If IsBufferControlValid(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx)) And _
                     (Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx).draderexFieldPosition < field.draderexFieldPosition) Then
                        ' A non-grid control ends the search as soon as it is focused.
                        If Not TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx) Is draderexGrid Then
                            DirectCast(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx), Control).Focus()
                            Exit Sub
                        Else
                            If TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx) Is draderexGrid Then
                                Dim srchGrid As draderexGrid = DirectCast(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx), draderexGrid)
                                DirectCast(srchGrid, Control).Focus()
                                ' A grid keeps its selected row when that row is above 0.
                                ' Otherwise it moves to the first non-fixed row and column.
                                ' Example: Rows.Fixed = 1 and Rows.Count = 5 gives Row 1, Col
                                ' Cols.Fixed.
                                If srchGrid.Selection.IsValid And srchGrid.Selection.r1 > 0 Then
                                    srchGrid.Row = srchGrid.Selection.r1
                                    Exit Sub
                                Else
                                    ' A grid with no data rows has still been focused, but the
                                    ' search continues to earlier positions.
                                    If srchGrid.Rows.Count > srchGrid.Rows.Fixed Then
                                        srchGrid.Row = srchGrid.Rows.Fixed
                                        srchGrid.Col = srchGrid.Cols.Fixed
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next idx
            End If
            ' Reached when there is no PanelCtl or the backward search found nothing. It scans
            ' forward from position 0 for the first control that ReadonlyOf reports as editable.
            For idx As Integer = 0 To Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                If Not ReadonlyOf(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx)) Then
                    If Not TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx) Is draderexGrid Then
                        DirectCast(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx), Control).Focus()
                        Exit For
                    Else
                        If TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx) Is draderexGrid Then
                            Dim srchGrid As draderexGrid = DirectCast(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(idx), draderexGrid)
                            DirectCast(srchGrid, Control).Focus()
                            ' Unlike the backward search, this path takes any valid selection's
                            ' r1, including 0. It falls back to the first non-fixed row and leaves
                            ' the column unchanged.
                            If srchGrid.Selection.IsValid Then
                                srchGrid.Row = srchGrid.Selection.r1
                                Exit For
                            Else
                                ' A grid without data rows does not stop the loop, so the next
                                ' editable control in position order is tried.
                                If srchGrid.Rows.Count > srchGrid.Rows.Fixed Then
                                    srchGrid.Row = srchGrid.Rows.Fixed
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next idx
        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                ShowError("Error setting prior accessible field focus", ex, _
                    MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                ShowError("Error setting prior accessible field focus", ex)
            End If
        Finally
            If TraceEnabled Then
                LogMessage("Leave ClientForServerProcess:SetPriorAccessibleFieldFocus")
            End If
        End Try
    End Sub
#End Region
#Region "Instance Variables"

#End Region

End Class

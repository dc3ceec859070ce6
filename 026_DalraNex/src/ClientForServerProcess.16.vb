Imports System.Runtime.CompilerServices
Imports Draderex.Utils
Imports System.Windows.Forms
Imports TelvaRen
Imports SoltaVel
Imports System.ComponentModel

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region " Variables and Constants "

    ''' <summary>
    ''' Performs new-style field level key validation.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetKeyableFields()
        Try
            ' Build a list of all the fields being used on this form. This is not
            ' currently used by 3270 screens. 3270 screens use the draderexLegacy to
            ' decide which field to stop on when tabbing or entering.  But this
            ' new style will code will be used soon.  When I roll out the new
            ' key screens.

            Draderex.Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:GetKeyableFields")

            Dim ctPanl As draderexPanel = (CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl)

            ' This exception and any other in this method reach the outer Catch, which ends this
            ' client process instead of showing a screen with nothing to catalog.
            If ctPanl Is Nothing Then
                Throw New Exception("The form " & DraderexFormPropertyExtention.ScreenName & " has no panel.")
            End If

            If ctPanl.Controls.Count = 0 Then
                Throw New Exception("The form " & DraderexFormPropertyExtention.ScreenName & " has no controls on its panel.")
            End If

            ' Every call rebuilds the catalogs from empty. -1 means nothing found yet, and the
            ' loops below test for it to record the first match.
            With DraderexFormPropertyExtention
                .FieldAndGridsByPosition.Clear()
                .FieldsAndGridsByAmsFieldNumber.Clear()
                .FieldsAndGridsByTabIndex.Clear()
                .FieldsAndGridColsByAmsName.Clear()
                .Grids.Clear()
                .FirstAttributeIdx = -1
                .LastAttributeIdx = -1
                .FirstKeyableField = -1
                .LastKeyableField = -1
            End With

            ' Note can you can be positioned on a grid or the scroll bars inside the grid.
            ' So, we get all the fields in this array, so if the one of the scroll bars
            ' gets the focus we can simulate it going to the grid.
            Dim keyableFields(ctPanl.Controls.Count) As iDraderexBufferControl

            For i As Integer = 0 To ctPanl.Controls.Count - 1
                If TypeOf ctPanl.Controls(i) Is SoltaVel.iDraderexBufferControl Then

                    Dim iField As iDraderexBufferControl = CType(ctPanl.Controls(i), SoltaVel.iDraderexBufferControl)

                    ' Save this for later
                    keyableFields(i) = ctPanl.Controls(i)

                    ' Put the control into the control collection by the control name (draderexName).
                    ' draderexName is not a property control must gives use the name. In a well engineered
                    ' program, the developers keep the name of the field in the UI the same as the field
                    ' name in the DB, this allows the developers to immediate figure out what is being done.
                    Try
                        ' A failed Add, usually a duplicate draderexName, is reported and the loop
                        ' goes on. That control is then absent from
                        ' FieldsAndGridColsByDraderexName, so LockOrUnlockFormsControls never locks
                        ' or unlocks it.
                        DraderexFormPropertyExtention.FieldsAndGridColsByAmsName.Add(keyableFields(i))
                    Catch ex As Exception
                        ' Falls back to the WinForms control Name when draderexName is Nothing, so
                        ' the message still identifies the control.
                        If IsNothing(keyableFields(i).draderexName) Then
                            DevExpress.XtraEditors.XtraMessageBox.Show("On form " & DraderexFormPropertyExtention.ScreenName & _
                                                                       " control '" & ctPanl.Controls(i).Name & _
                                                                       "' could not be added to the collection. " & _
                                                                       "This is usually caused by two or more controls with the same draderexName." & vbNewLine & _
                                                                       ex.Message, "Control already Added!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Else
                            DevExpress.XtraEditors.XtraMessageBox.Show("On form " & DraderexFormPropertyExtention.ScreenName & _
                                                                       " control '" & keyableFields(i).draderexName & _
                                                                       "' could not be added to the collection. " & _
                                                                       "This is usually caused by two or more controls with the same draderexName." & vbNewLine & _
                                                                       ex.Message, "Control already Added!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End Try
                    ' Put the control into the control collection by the draderexNumber. draderexNumber
                    ' is a property of the control. We get this number form the DRADEREX server.
                    ' Applcation code rarely references a draderexNumber.
                    If TypeOf iField IsNot draderexGrid Then
                        ' Grids go into Grids keyed by draderexGridNumber. Every other buffer
                        ' control goes into FieldsAndGridColsDictionary.
                        DraderexFormPropertyExtention.FieldsAndGridColsDictionary.Add(ctPanl.Controls(i))
                    Else
                        DraderexFormPropertyExtention.Grids.Add(CType(iField, draderexGrid).draderexGridNumber, iField)
                    End If
                End If
            Next

            ' The field in this array are all new-style keyable
            Dim newStyleKeyable(ctPanl.Controls.Count) As iDraderexBufferControl

            Dim keyableIndex As Integer

            For i As Integer = 0 To ctPanl.Controls.Count - 1
                ' AndAlso keeps the DirectCast from running on controls that are not buffer
                ' controls. Only controls with draderexInBuffer set get tab, number and position
                ' entries. The rest are cataloged above only.
                If TypeOf ctPanl.Controls(i) Is SoltaVel.iDraderexBufferControl AndAlso DirectCast(ctPanl.Controls(i), SoltaVel.iDraderexBufferControl).draderexInBuffer Then
                    newStyleKeyable(keyableIndex) = ctPanl.Controls(i)
                    keyableIndex += 1
                End If
            Next

            ' Trims the array to the in-buffer fields found. With none found, keyableIndex is 0
            ' and this gives an empty array, so every loop below is skipped and the four indexes
            ' stay -1.
            ReDim Preserve newStyleKeyable(keyableIndex - 1)

            Dim newStyleKeyableTabIndexes(UBound(newStyleKeyable)) As Integer
            Dim newStyleKeyableTabIndexSortedArray(UBound(newStyleKeyable)) As Object
            ' Clone makes a second array over the same controls, so sorting it by tab index leaves
            ' newStyleKeyable in panel order. The field-number and position sorts below then
            ' reorder newStyleKeyable itself. FieldsAndGridsByTabIndex is filled in tab order and
            ' FieldsAndGridsByDraderexFieldNumber in number order. The legacy loop walks
            ' newStyleKeyable in position order, so each fill must stay after its own sort.
            newStyleKeyableTabIndexSortedArray = newStyleKeyable.Clone

            ' Build array of tab indexes for this set of new-style keyable fields
            For i As Integer = 0 To newStyleKeyableTabIndexes.Length - 1
                newStyleKeyableTabIndexes(i) = CType(newStyleKeyableTabIndexSortedArray(i), Control).TabIndex
            Next

            ' Array.Sort moves the controls in step with their keys. The sort is not stable, so
            ' controls that share a TabIndex end up in no guaranteed order.
            Array.Sort(newStyleKeyableTabIndexes, newStyleKeyableTabIndexSortedArray)

            For i As Integer = 0 To newStyleKeyableTabIndexes.Length - 1
                Try
                    DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Add(newStyleKeyableTabIndexSortedArray(i))
                Catch ex As Exception
                    DevExpress.XtraEditors.XtraMessageBox.Show("Control '" & CType(newStyleKeyableTabIndexSortedArray(i), iDraderexBufferControl).draderexName & "' could not be added to the collection. " & _
                                                               "This is usually caused by two or more controls with the same TabIndex." & vbNewLine & _
                                                               ex.Message, "Field Not Added", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Next

            ' Build array of the draderexNumbers  for this set of new-style keyable fields
            Dim newStyleKeyableFieldNumbers(UBound(newStyleKeyable)) As Integer

            For i As Integer = 0 To newStyleKeyableFieldNumbers.Length - 1
                newStyleKeyableFieldNumbers(i) = CType(newStyleKeyable(i), SoltaVel.iDraderexControl).draderexNumber ' The server uses this field number to identify fields.
            Next

            ' FieldsAndGridsByDraderexFieldNumber is filled below in ascending draderexNumber order.
            Array.Sort(newStyleKeyableFieldNumbers, newStyleKeyable)

            For i As Integer = 0 To newStyleKeyableFieldNumbers.Length - 1
                Try
                    ' Save in a way we can get to by the field number -- as the server needs to send updates.
                    DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber.Add(newStyleKeyable(i))
                Catch ex As Exception
                    DevExpress.XtraEditors.XtraMessageBox.Show("Control '" & newStyleKeyable(i).draderexName & "' could not be added to the collection. " & _
                                                               "This is usually caused by two or more controls with the same draderexNumber." & vbNewLine & _
                                                               ex.Message, "Field not Added", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Next

            Dim newStyleKeyableFieldPositions(UBound(newStyleKeyable)) As Integer

            ' get all of the field positions
            For i As Integer = 0 To newStyleKeyableFieldPositions.Length - 1
                newStyleKeyableFieldPositions(i) = newStyleKeyable(i).draderexFieldPosition
            Next

            ' This overwrites the field-number order. The legacy loop needs position order so that
            ' the first and last indexes it records are the lowest and highest positions.
            Array.Sort(newStyleKeyableFieldPositions, newStyleKeyable)

            Dim iField1 As iDraderexBufferControl

            ' The two branches below store different values in FirstKeyableField,
            ' LastKeyableField, FirstAttributeIdx and LastAttributeIdx. The legacy branch stores
            ' draderexFieldPosition values and walks the fields in position order. The other branch
            ' stores the index into the tab-index-sorted array. For example, take fields at
            ' positions 120, 400 and 880 where 120 is editable, 400 is a grid and 880 is
            ' read-only, with tab order matching position. Legacy gives keyable 120..400 and
            ' attribute 120..880. The other branch gives keyable 0..1 and attribute 0..2.
            If CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then

                For i As Integer = 0 To newStyleKeyable.Length - 1
                    If newStyleKeyable(i) IsNot Nothing Then

                        Dim iField As iDraderexBufferControl = newStyleKeyable(i)

                        ' this field is attached to a 3270 screen and needs to cursor key to move to the next
                        ' text box or list or grid.
                        DraderexFormPropertyExtention.FieldAndGridsByPosition.Add(iField)

                        If TypeOf newStyleKeyable(i) Is SoltaVel.draderexTextBox Then
                            Dim txt As SoltaVel.draderexTextBox = iField

                            ' A text box is editable only when this screen is listed in its
                            ' draderexKeyableScreens. Otherwise TextBox.ReadOnly and
                            ' draderexReadonly are both set and it leaves the tab order.
                            If ShouldFieldBeEnabled_PerKeyableScreens(txt) Then
                                CType(txt, TextBox).ReadOnly = False
                                ReadonlyOf(iField) = False
                                CType(txt, Control).TabStop = True
                                If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                                    DraderexFormPropertyExtention.FirstKeyableField = iField.draderexFieldPosition
                                    DraderexFormPropertyExtention.LastKeyableField = iField.draderexFieldPosition
                                Else
                                    DraderexFormPropertyExtention.LastKeyableField = iField.draderexFieldPosition
                                End If
                            Else
                                CType(txt, TextBox).ReadOnly = True
                                ReadonlyOf(iField) = True
                                CType(txt, Control).TabStop = False
                            End If
                            ' Every in-buffer field extends the attribute range whether or not it
                            ' is editable. Only editable fields and grids extend the keyable
                            ' range.
                            If DraderexFormPropertyExtention.FirstAttributeIdx = -1 Then
                                DraderexFormPropertyExtention.FirstAttributeIdx = iField.draderexFieldPosition
                            End If
                            DraderexFormPropertyExtention.LastAttributeIdx = iField.draderexFieldPosition
                        ElseIf TypeOf newStyleKeyable(i) Is draderexGrid Then
                            ' set the att commonly used fields
                            ReadonlyOf(iField) = True
                            ' A grid is always made read-only and skipped by Tab, yet it still
                            ' counts toward the keyable range.
                            CType(iField, Control).TabStop = False
                            If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                                DraderexFormPropertyExtention.FirstKeyableField = iField.draderexFieldPosition
                                DraderexFormPropertyExtention.LastKeyableField = iField.draderexFieldPosition
                            Else
                                DraderexFormPropertyExtention.LastKeyableField = iField.draderexFieldPosition
                            End If
                            If DraderexFormPropertyExtention.FirstAttributeIdx = -1 Then
                                DraderexFormPropertyExtention.FirstAttributeIdx = iField.draderexFieldPosition
                            End If
                            DraderexFormPropertyExtention.LastAttributeIdx = iField.draderexFieldPosition
                        Else
                            ' Check if field is readonly or protected. A protected field
                            ' meas only the user can not update the data in the field, but
                            ' can still set the cursor on it and can scroll through text
                            ' that is longer than will fit on the screen. This is important
                            ' in the DraderexScreenDesign where the user wants a very wide amstextbox.

                            If ShouldFieldBeEnabled_PerKeyableScreens(iField) Then
                                ReadonlyOf(iField) = False
                                CType(iField, Control).TabStop = True
                                If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                                    DraderexFormPropertyExtention.FirstKeyableField = iField.draderexFieldPosition
                                    DraderexFormPropertyExtention.LastKeyableField = iField.draderexFieldPosition
                                Else
                                    DraderexFormPropertyExtention.LastKeyableField = iField.draderexFieldPosition
                                End If
                            Else
                                ReadonlyOf(iField) = True
                                CType(iField, Control).TabStop = False

                            End If
                            If DraderexFormPropertyExtention.FirstAttributeIdx = -1 Then
                                DraderexFormPropertyExtention.FirstAttributeIdx = iField.draderexFieldPosition
                            End If
                            DraderexFormPropertyExtention.LastAttributeIdx = iField.draderexFieldPosition
                        End If
                    End If
                Next
            Else
                For i As Integer = 0 To newStyleKeyableTabIndexSortedArray.Length - 1
                    If Not newStyleKeyableTabIndexSortedArray(i) Is Nothing Then
                        iField1 = newStyleKeyableTabIndexSortedArray(i)
                        DraderexFormPropertyExtention.FieldAndGridsByPosition.Add(iField1)
                        ' Place the fields and grids in the control collection by field number, skip nulls.

                        If TypeOf newStyleKeyableTabIndexSortedArray(i) Is SoltaVel.draderexTextBox Then
                            ' The field is a text box.

                            Dim txt As SoltaVel.draderexTextBox = iField1

                            If ShouldFieldBeEnabled_PerKeyableScreens(txt) Then
                                CType(txt, TextBox).ReadOnly = False
                                ReadonlyOf(iField1) = False
                                CType(txt, Control).TabStop = True
                                If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                                    DraderexFormPropertyExtention.FirstKeyableField = i
                                    DraderexFormPropertyExtention.LastKeyableField = i
                                Else
                                    DraderexFormPropertyExtention.LastKeyableField = i
                                End If
                                keyableIndex += 1
                            Else
                                CType(txt, TextBox).ReadOnly = True
                                ReadonlyOf(iField1) = True
                                CType(txt, Control).TabStop = False
                            End If
                            If DraderexFormPropertyExtention.FirstAttributeIdx = -1 Then
                                DraderexFormPropertyExtention.FirstAttributeIdx = i
                            End If
                            DraderexFormPropertyExtention.LastAttributeIdx = i
                        ElseIf TypeOf newStyleKeyableTabIndexSortedArray(i) Is SoltaVel.draderexGrid Then
                            ' set the att commonly used fields
                            ReadonlyOf(iField1) = True
                            CType(iField1, Control).TabStop = False
                            If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                                DraderexFormPropertyExtention.FirstKeyableField = i
                                DraderexFormPropertyExtention.LastKeyableField = i
                            Else
                                DraderexFormPropertyExtention.LastKeyableField = i
                            End If
                            keyableIndex += 1
                            If DraderexFormPropertyExtention.FirstAttributeIdx = -1 Then
                                DraderexFormPropertyExtention.FirstAttributeIdx = i
                            End If
                            DraderexFormPropertyExtention.LastAttributeIdx = i
                        Else
                            If ShouldFieldBeEnabled_PerKeyableScreens(iField1) Then
                                ' Is not an draderexTextbox, so set the AttributeIndexs assuming it is and draderexComboBox.
                                ReadonlyOf(iField1) = False
                                CType(iField1, Control).TabStop = True
                                If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                                    DraderexFormPropertyExtention.FirstKeyableField = i
                                    DraderexFormPropertyExtention.LastKeyableField = i
                                Else
                                    DraderexFormPropertyExtention.LastKeyableField = i
                                End If
                                keyableIndex += 1
                            Else
                                ReadonlyOf(iField1) = True
                                CType(iField1, Control).TabStop = False
                            End If
                            If DraderexFormPropertyExtention.FirstAttributeIdx = -1 Then
                                DraderexFormPropertyExtention.FirstAttributeIdx = i
                            End If
                            DraderexFormPropertyExtention.LastAttributeIdx = i
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure while cataloging ends this client process, with the exception text kept
            ' in ShutDownError.
            ShutDownError = "Error getting keyable fields" & ex.ToString
            TerminateThisClientForServerProcess()
        Finally
            Draderex.Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:GetKeyableFields")
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the current ScreenName appears in the control's comma-separated
    ''' draderexKeyableScreens, compared without regard to case. For example, "ORD1,ORD2" matches a
    ''' screen named ord2. Entries are not trimmed, so "ORD1, ORD2" does not match ORD2 because of
    ''' the leading space. An empty or blank list, or an error, returns False, which leaves the
    ''' field read-only.
    ''' </summary>
    Private Function ShouldFieldBeEnabled_PerKeyableScreens(ctl As SoltaVel.iDraderexBufferControl) As Boolean

        Try
            If TraceEnabled Then Draderex.Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:FieldEnabled")

            If Not String.IsNullOrWhiteSpace(ctl.draderexKeyableScreens) Then
                Dim args() As String = ctl.draderexKeyableScreens.Split(","c)
                For i As Integer = 0 To args.Length - 1
                    If args(i).ToUpper = DraderexFormPropertyExtention.ScreenName.ToUpper Then
                        Return True
                    End If
                Next

            End If
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("Error checking field enabled", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("Error checking field enabled", ex)
            End If
        Finally
            If TraceEnabled Then Draderex.Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:FieldEnabled")
        End Try

    End Function

#End Region

#Region " Field and Control Locking "

    ''' <summary>
    ''' Locks or unlocks the form's controls.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LockOrUnlockFormsControls(LockMode As LockScreen)
        Try
            Draderex.Utils.GarreFenDlg.LogMessage("LockFormControls: " & LockMode.ToString)

            ' Default the readonly value. In text boxes readonly only applies to
            ' the built in input functions of the control itself. In textboxes
            ' readonly does not make the textbox grey out when disabled.
            ' the draderex fields using draderexReadonly. draderexReadonly make is so the field
            ' can not be updated by the user, but can be set focus to and the user
            ' can view all the text even if it does not fit in the textbox.

            If DraderexFormPropertyExtention Is Nothing OrElse DraderexFormPropertyExtention.Form Is Nothing OrElse Closing Then Exit Sub

            Dim [readonly] As Boolean

            ' Nothing above this line changes anything when there is no form or the client is
            ' closing.
            If LockMode = LockScreen.LockTheFields Then

                [readonly] = True
                ' Now see if the form is lokced.
                mTypeAhead.ScreenLocked = True
                ' The control that had focus at lock time is handed to the type-ahead hook.
                ' Unlocking does not change it.
                mTypeAhead.ActiveControl = CType(ActiveForm, ContainerControl).ActiveControl
                mAmsFormPropertyExtention.ScreenIsLocked = True
                ' UpdateWriteLock is raised only when this form is the current active MDI child,
                ' so a form in the background raises nothing.
                If ActiveForm Is TelvaRenMDIChildForm.CurrentActiveForm Then
                    RaiseEvent UpdateWriteLock(True)
                End If
                CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Else

                [readonly] = False
                ' Now see if the form is lokced.
                mTypeAhead.ScreenLocked = False
                mAmsFormPropertyExtention.ScreenIsLocked = False
                If ActiveForm Is TelvaRenMDIChildForm.CurrentActiveForm Then
                    RaiseEvent UpdateWriteLock(False)
                End If
                CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl.Cursor = System.Windows.Forms.Cursors.Default
            End If
            DraderexFormPropertyExtention.Form.LockingFormControls = True
            ' Lock/unlock the contols on the form
            For Each kvp As DictionaryEntry In DraderexFormPropertyExtention.FieldsAndGridColsByAmsName
                Dim iField As iDraderexBufferControl = CType(kvp.Value, iDraderexBufferControl)
                Dim ctrlToBeLockedOrUnlocked = CType(kvp.Value, Control)

                If TypeOf iField Is draderexGrid Then
                    ' If the grid is empty, do not unlock it. This should have been
                    ' set by the server. So this is just another check.
                    If DirectCast(iField, draderexGrid).mServerHasEnabledGrid Then
                        ctrlToBeLockedOrUnlocked.Enabled = Not [readonly]
                    Else
                        ctrlToBeLockedOrUnlocked.Enabled = False
                    End If

                ElseIf TypeOf iField Is draderexButton Then

                    ' A button whose draderexControlState is form stays disabled whether the screen
                    ' is locked or unlocked.
                    If DirectCast(iField, draderexButton).draderexControlState = iDraderexBufferControl.buffCtlState.N Then
                        ctrlToBeLockedOrUnlocked.Enabled = False
                    Else
                        ctrlToBeLockedOrUnlocked.Enabled = Not [readonly]
                    End If

                ElseIf TypeOf iField Is draderexProgressBar Then
                    Dim pBar As draderexProgressBar = CType(iField, draderexProgressBar)
                    ' A visible progress bar is enabled in both modes and a hidden one is left as
                    ' it is. Locking never disables a progress bar, and message labels in the next
                    ' branch are never touched.
                    If pBar.Visible Then
                        ctrlToBeLockedOrUnlocked.Enabled = True
                    End If
                ElseIf TypeOf iField Is draderexMessageLabel Then
                ElseIf TypeOf iField Is amsCheckbox OrElse TypeOf iField Is DRADEREXChoice Then
                    ' draderexReadonly keeps a check box or choice disabled even when the screen is
                    ' unlocked.
                    If ReadonlyOf(CType(ctrlToBeLockedOrUnlocked, SoltaVel.iDraderexBufferControl)) Then
                        ctrlToBeLockedOrUnlocked.Enabled = False
                    Else
                        ctrlToBeLockedOrUnlocked.Enabled = Not [readonly]
                    End If
                ElseIf TypeOf iField Is draderexTabEx Then
                    If ReadonlyOf(CType(ctrlToBeLockedOrUnlocked, SoltaVel.iDraderexBufferControl)) Then
                        ctrlToBeLockedOrUnlocked.Enabled = False
                    Else
                        ctrlToBeLockedOrUnlocked.Enabled = Not [readonly]
                    End If
                ElseIf TypeOf iField Is draderexDropDown Or TypeOf iField Is draderexLookupTextBox Then
                    ' An draderexLookupTextbox is based on the draderexTextbox, so the DraderexFormPropertyExtention.Form.draderexLegacy
                    ' can not be used to set if the field can be update or not.  If a 
                    ' legacy field is a drop down then the readonly depends on the state of
                    ' the paranetscreen property. So, only use the Assistor.Visible to turn
                    ' on and off the lookup data base for legacy lookup fields.
                    If CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy And TypeOf iField Is draderexLookupTextBox Then
                        ' In legacy mode a read-only lookup only has its Assistor hidden, and
                        ' nothing in this method shows it again.
                        If DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).draderexReadonly Then
                            DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).Assistor.Visible = False
                        End If
                    End If
                    ' Enabled is changed here only for non-legacy forms. In legacy mode drop-downs
                    ' and lookups keep their Enabled state through both locking and unlocking.
                    If Not CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                        ' A nonzero ParentScreen length converts to True. On a screen with a
                        ' parent screen, the control then follows the lock mode and its
                        ' draderexReadonly is ignored.
                        If DraderexFormPropertyExtention.ParentScreen.Length Then
                            ctrlToBeLockedOrUnlocked.Enabled = Not [readonly]
                        Else
                            If ReadonlyOf(iField) Then
                                ctrlToBeLockedOrUnlocked.Enabled = False
                            Else
                                ctrlToBeLockedOrUnlocked.Enabled = Not [readonly]
                            End If
                        End If
                        ' If the Assistor button is in the list to be tabbed to.
                        If TypeOf iField Is draderexLookupTextBox Then
                            If ReadonlyOf(iField) Then
                                DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).Assistor.Enabled = False
                            Else
                                DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).Assistor.Enabled = Not [readonly]
                            End If
                        End If
                    End If
                    If TypeOf iField Is draderexLookupTextBox Then
                        If ReadonlyOf(iField) Then
                            DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).Assistor.BackColor = System.Drawing.SystemColors.Control
                        Else
                            ' The Assistor colour is derived from the text box BackColor with the
                            ' factor 0.93F. A read-only lookup gets the system control colour
                            ' instead.
                            DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).Assistor.BackColor = Colors.GetColorPercentage(ctrlToBeLockedOrUnlocked.BackColor, 0.93F)
                        End If
                    End If

                ElseIf TypeOf ctrlToBeLockedOrUnlocked Is AssistorTextBox Then
                    ' For these Assistor text boxes Enabled follows the lock mode even when
                    ' draderexReadonly is set. Only the Assistor button honours draderexReadonly,
                    ' and its colour is set only when the field is editable.
                    ctrlToBeLockedOrUnlocked.Enabled = Not [readonly]
                    If ReadonlyOf(CType(ctrlToBeLockedOrUnlocked, SoltaVel.iDraderexBufferControl)) Then
                        DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).Assistor.Enabled = False
                    Else
                        DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).Assistor.Enabled = Not [readonly]
                        DirectCast(ctrlToBeLockedOrUnlocked, AssistorTextBox).Assistor.BackColor = Colors.GetColorPercentage(ctrlToBeLockedOrUnlocked.BackColor, 0.93F)
                    End If
                Else
                    ctrlToBeLockedOrUnlocked.Enabled = Not [readonly]
                End If
            Next
            DraderexFormPropertyExtention.Form.LockingFormControls = False
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                If DraderexFormPropertyExtention.Form IsNot Nothing Then DraderexFormPropertyExtention.Form.LockingFormControls = False
                Draderex.Utils.GarreFenDlg.ShowError("Error locking form controls", ex, Me.MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("Error locking form controls", ex)
            End If
        Finally
            Draderex.Utils.GarreFenDlg.LogMessage("LockFormControls (Exiting): " & LockMode.ToString)
        End Try
    End Sub

#End Region

    Private Sub FKeyClicked(sender As Object, cmdKeyPressed As Integer)

        Try
            ' Presses that arrive once closing has begun are dropped without reaching the server.
            If mClosing Then Exit Sub
            If sender IsNot Nothing Then
                Me.BecauseOfUserAction_BuildMessageAndSendToServer(sender, iDraderexBufferControl.UserAction.SnglClick)
            Else
                ' With no sender, the button is looked up by name, so key 5 looks up "FKEY5". If
                ' that yields Nothing, the panel's buttons are scanned for an draderexFkeyMap equal
                ' to the key number. Only the first match is sent, and if none matches nothing is
                ' sent.
                Dim btn As draderexButton = DirectCast(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName.Item("FKEY" & cmdKeyPressed), draderexButton)
                If btn IsNot Nothing Then
                    Me.BecauseOfUserAction_BuildMessageAndSendToServer(btn, iDraderexBufferControl.UserAction.SnglClick)
                ElseIf CType(mAmsFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl IsNot Nothing Then
                    For Each ctl As Control In (CType(mAmsFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl).Controls
                        If TypeOf (ctl) Is draderexButton Then
                            If Convert.ToInt32(CType(ctl, draderexButton).draderexFkeyMap) = cmdKeyPressed Then
                                Me.BecauseOfUserAction_BuildMessageAndSendToServer(ctl, iDraderexBufferControl.UserAction.SnglClick)
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FKeyClicked", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FKeyClicked", ex, MenuOption)
            End If
        End Try

    End Sub

End Class

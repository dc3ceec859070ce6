Imports TelvaRen
Imports System.Threading
Imports SoltaVel
Imports IMainInterface
Imports Draderex.Utils
Imports Draderex.Utils.cUtils
Imports Draderex.Utils.GarreFenDlg
Imports System.Windows.Forms
Imports DevExpress

Partial NotInheritable Class ClientForServerProcess
    Implements IDisposable

    ' The amsBlockNeedRows property is
    ' TRUE when the amHelp window is active
    ' and prevents NeedRows calls from being passed to the server.

    ' This object contains form file info

    ' Procedure to call when the menu option has finished loading.


    ' This attribute is used to detect if a control has focus while we are
    ' going through a RoundTrip. This causes problems if we are moving focus
    ' on to another field, and double focus events occur. It causes the Infopac
    ' window to open, and close immediately.


    ' This attribute is used for performance improvements.

    ''' <summary>
    ''' This restores every field's and grid column's original enhancement and read-only state, then
    ''' recomputes the first and last keyable positions.
    ''' </summary>
    Private Sub ScrnResetFieldAttributes()

        Try
            If TraceEnabled Then LogMessage("In ClientForServerProcess:ScrnResetFieldAttributes")
            Dim panel As draderexPanel = DirectCast(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl

            ' -1 means no keyable field. Both values stay -1 when nothing qualifies, and the
            ' screen read relies on this when it sets FormHasKeyableFields.
            DraderexFormPropertyExtention.FirstKeyableField = -1
            DraderexFormPropertyExtention.LastKeyableField = -1

            ' The loop runs in position order, so the first qualifying control sets
            ' FirstKeyableField and the last one leaves LastKeyableField.
            For i = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count() - 1

                If Not TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(i) Is draderexGrid Then
                    Dim aField As iDraderexBufferControl = DraderexFormPropertyExtention.FieldAndGridsByPosition.Item(i)
                    With aField
                        .draderexEnhancement = .draderexOriginalEnhancement
                        ReadonlyOf(aField) = .draderexOriginalReadOnlyState
                        ' Tab stops follow the restored read-only state, so read-only fields are
                        ' skipped when tabbing.
                        DirectCast(aField, Control).TabStop = Not ReadonlyOf(aField)

                        ' Change the look if it has an underline
                        If TypeOf aField Is draderexTextBox Then
                            ' Reset the font
                            With DirectCast(aField, Control)
                                ' Only underlined text boxes get their font replaced. The regular
                                ' font is chosen by the form's legacy flag.
                                If .Font.Underline Then
                                    If DirectCast(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                        .Font = panel.FontInfo.RegFontL
                                    Else
                                        .Font = panel.FontInfo.RegFontNL
                                    End If
                                End If
                            End With
                        End If
                    End With

                    ' Calculate first and last keyable fields.
                    If ShouldFieldBeEnabled_PerKeyableScreens(aField) Then
                        If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                            DraderexFormPropertyExtention.FirstKeyableField = aField.draderexFieldPosition
                            DraderexFormPropertyExtention.LastKeyableField = aField.draderexFieldPosition
                        Else
                            DraderexFormPropertyExtention.LastKeyableField = aField.draderexFieldPosition
                        End If
                    End If

                ElseIf TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(i) Is draderexGrid Then
                    Dim aGrid As draderexGrid = DraderexFormPropertyExtention.FieldAndGridsByPosition.Item(i)
                    For Each agridColumn As C1.Win.C1FlexGrid.Column In aGrid.Cols
                        ' Columns without UserData have no AmsGridColumn attached and keep their
                        ' current attributes.
                        If agridColumn.UserData IsNot Nothing Then
                            Dim c = DirectCast(agridColumn.UserData, SoltaVel.DraderexGridColumn)
                            c.draderexEnhancement = c.draderexOriginalEnhancement
                            c.draderexReadonly = c.draderexOriginalReadOnlyState
                        End If

                    Next
                    ' Calculate first and last keyable fields.
                    If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                        DraderexFormPropertyExtention.FirstKeyableField = aGrid.draderexFieldPosition
                        DraderexFormPropertyExtention.LastKeyableField = aGrid.draderexFieldPosition
                    Else
                        DraderexFormPropertyExtention.LastKeyableField = aGrid.draderexFieldPosition
                    End If


                Else

                    Dim aField As iDraderexBufferControl = DraderexFormPropertyExtention.FieldAndGridsByPosition.Item(i)

                    ' Calculate first and last keyable fields.
                    If ShouldFieldBeEnabled_PerKeyableScreens(aField) Then
                        If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                            DraderexFormPropertyExtention.FirstKeyableField = aField.draderexFieldPosition
                            DraderexFormPropertyExtention.LastKeyableField = aField.draderexFieldPosition
                        Else
                            DraderexFormPropertyExtention.LastKeyableField = aField.draderexFieldPosition
                        End If
                    End If

                End If
            Next

        Catch eX As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                ShowError("Error resetting field attributes", eX, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                ShowError("Error resetting field attributes", eX)
            End If
        Finally
            If TraceEnabled Then LogMessage("Leave ClientForServerProcess:ScrnResetFieldAttributes")
        End Try

    End Sub

    ''' <summary>
    ''' pCommandParams(1) holds the field data separated by 1C, and pCommandParams(3) holds the
    ''' defer write flag, so both indexes must exist.
    ''' </summary>
    Private Sub ProcessServersScreenWriteCommand(pCommandParams() As String)

        Try

            If TraceEnabled Then
                LogMessage("In ClientForServerProcess:ScreenWrite " & ConvertNullsToString(pCommandParams(1)) & ", Port " & CStr(PortNumber))
            Else
                LogMessage("In ClientForServerProcess:ScreenWrite")
            End If

            ' This counts writes since the last screen read, which resets it to 0. It goes 0, 1,
            ' 2; the third write in a row without a read finds 2, stops the type ahead queue and
            ' starts counting again from 0.
            If mScreenWriteCount > 1 Then
                ' It may occur that the server is sending a screen write which does something with
                ' the screen, and the terminal puts up the Waiting On Message screen.
                ' If the screen write is fast, then it may not update the collections amsFieldsc, amsGridsc &
                ' amsGroupBoxesc in time to write the data we have for the fields etc.
                ' When this occurs, we throw away all the data accumulated.
                ' We only want to do this if more than one screen write occurs. Most servers
                ' send a type ahead screen write with no data, and a normal screen write
                ' with the fields populated.
                If TypeAhead.Active Then
                    TypeAhead.StopQueue(False, MdiMainForm.Handle, Nothing)
                End If

                mScreenWriteCount = 0
            Else
                mScreenWriteCount += 1
            End If

            Dim commandParam1 As String = pCommandParams(1)

            ' Get the "Defer Write" flag.
            mDeferWriteFlag = pCommandParams(3)

            ' "Y" defers showing the screen until the screen read. Any value other than "Y" or "N"
            ' does neither, and then the screen read will not show it either.
            Select Case mDeferWriteFlag
                Case "Y"
                Case "N"
                    ShowScreen()

                    ScrnSetDynamicEnhancements()

                    ' Determine auto full screen state
                    CheckAutoFullScreenState()

                    If Not mFinishedLoading Then
                        mMenuOptFinishedLoading(Me)
                    End If
            End Select

            ' A blank payload writes no fields, but the reload loop below still runs.
            If Not String.IsNullOrWhiteSpace(commandParam1) Then ' Is there anything on the screen?
                ' We get the terminator characters 001E & 001C.
                ' These are sent in the Screen Write AND in the Screen Read.
                ' If they are blindly added to the clipboard, they show up as E and C symbols on the screen.

                ' See if the string ends with 001E, with no need to worry about value lengths.
                If commandParam1.EndsWith(ROW_SEP) Then
                    ' The order matters. A payload ending in 1C then 1E loses both, so
                    ' "A<1C>B<1C><1E>" becomes "A<1C>B" and splits to {"A","B"}. Checking 1C first
                    ' would leave the trailing 1C in place and give an extra empty segment.
                    commandParam1 = commandParam1.Substring(0, commandParam1.Length - 1)
                End If

                ' See if the string ends with 001C, with no need to worry about value lengths.
                If commandParam1.EndsWith(FIELD_SEP) Then
                    commandParam1 = commandParam1.Substring(0, commandParam1.Length - 1)
                End If
                ' Each segment goes to the next non-grid control in position order, and grids are
                ' skipped by growing skipFebsCnt. With positions [field, grid, field] and
                ' {"A","B"}, "A" goes to position 0 and "B" goes to position 2.
                Dim servers() As String = commandParam1.Split(FIELD_SEP)

                Dim skipFebsCnt As Integer

                For index = 0 To servers.Length - 1
                    ' Get the count of grids that exist in between fields in this session range.
                    ' This is used to skip over the grids
                    Dim aField As iDraderexBufferControl = DraderexFormPropertyExtention.FieldAndGridsByPosition(index + skipFebsCnt)
                    ' If there is a field check the fields
                    If Not aField Is Nothing Then
                        ' Check to see if there is a grid in the area.
                        If TypeOf aField Is draderexGrid Then
                            ' Increment the skipFebsCnt so the grid can be skipped next time through the FEBs loop
                            While TypeOf aField Is draderexGrid
                                skipFebsCnt += 1
                                aField = DraderexFormPropertyExtention.FieldAndGridsByPosition(index + skipFebsCnt)
                            End While
                        End If

                        If Not (TypeOf aField Is draderexGrid) Then

                            If TypeOf aField Is draderexLookupTextBox Then
                                ' Set the property to map the servers text value from the data sent from server to control.
                                DirectCast(aField, draderexLookupTextBox).MapTextBuffer = True
                            End If

                            ' A single space is treated as blank. Only non-multiline, read-only
                            ' text boxes without a password character, and non-text-box controls,
                            ' are padded to amsMaxLength. Other text boxes stay empty.
                            If servers(index).Length = 1 AndAlso servers(index).Substring(0) = " " Then

                                ' When it's a single space, it gets interpreted as ZERO we need to treat
                                ' this as SPACES to prevent the field from displaying 0, and ending up at the server as 0

                                ' Get the maximum length of the field
                                Dim maxlength As Integer = aField.draderexMaxLength

                                ' Clear out the field
                                aField.draderexTextBuffer = ""

                                ' Were we sent back a single 20?
                                If TypeOf aField Is draderexTextBox Then
                                    If Not DirectCast(aField, draderexTextBox).Multiline And _
                                        ReadonlyOf(aField) Then
                                        If DirectCast(aField, draderexTextBox).PasswordChar = ControlChars.NullChar Then
                                            aField.draderexTextBuffer = aField.draderexTextBuffer.PadRight(maxlength, " "c)
                                        End If
                                    End If

                                Else
                                    aField.draderexTextBuffer = aField.draderexTextBuffer.PadRight(maxlength, " "c)
                                End If

                            ElseIf servers(index).Length <> 0 Then
                                ' Make sure we convert the NextRecImage path to first part of command.
                                If (TypeOf aField Is AMSImage) AndAlso mBlockNeedRows Then
                                    ' While amHelp is active, image segments are replaced by the
                                    ' Ams.ico path in the startup folder.
                                    servers(index) = Application.StartupPath & "\Ams.ico"
                                End If

                                ' Valid length is not zero, so we replace the field in the clipboard.
                                aField.draderexTextBuffer = servers(index)
                                DirectCast(aField, Control).Enabled = True  'used to enable all controls to get data passed from server.
                            End If
                        End If
                        ' Every mapped field is reset, including those sent an empty segment, so
                        ' values written by the server do not count as user changes.
                        aField.draderexFieldChanged = False
                    End If
                Next
            End If

            ' This runs after every write, even one with no data, so images and PDFs reload when
            ' their timestamp changed and grids return to their row.
            For index = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count() - 1

                Dim aField As iDraderexBufferControl = DraderexFormPropertyExtention.FieldAndGridsByPosition(index)
                If aField IsNot Nothing AndAlso (TypeOf aField Is AMSImage) Then
                    Dim currentAMSImage As AMSImage = CType(aField, AMSImage)
                    currentAMSImage.ReLoadImageIfTimestampChanged()
                ElseIf TypeOf aField Is AMSImageAcquisition Then
                    Dim currentAMSImage As AMSImageAcquisition = CType(aField, AMSImageAcquisition)
                    currentAMSImage.ReLoadImageIfTimestampChanged()
                ElseIf TypeOf aField Is PelveLix Then
                    Dim currentPdfViewer As PelveLix = CType(aField, PelveLix)
                    currentPdfViewer.ReLoadPDfIfTimestampChanged()
                ElseIf TypeOf aField Is SoltaVel.draderexGrid Then
                    DirectCast(aField, draderexGrid).GotoGridRow()
                End If

            Next

        Catch eX As Exception

            If MenuOption IsNot Nothing AndAlso DraderexFormPropertyExtention IsNot Nothing Then
                ShowError("Error screen write", eX, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                ShowError("An error occurred in ClientForServerProcess:ScreenWrite.", eX)
            End If
        Finally
            If pCommandParams(1) IsNot Nothing Then
                LogMessage("ScreenWrite (Exiting) - Bytes: " & CStr(pCommandParams(1).Length) & ", Port " & CStr(PortNumber))
            Else
                LogMessage("ScreenWrite (Exiting) - Thread id " & Thread.CurrentThread.ManagedThreadId.ToString)
            End If

            If TraceEnabled Then LogMessage("Leave ClientForServerProcess:ScreenWrite")
        End Try

    End Sub


    ' This procedure processes the server screen read returning the screen to the server after the
    ' application programmer has the option to make changes.
    Private Sub ProcessServersScreenReadCommand(ByVal gotoFieldNumber As String, ByVal typeAheadFlag As String, ByVal autoEnterFieldNumber As String, ByVal GridsToEnable As String)

        Try
            ' This stays Nothing when GridsToEnable is empty, or when it is in the old format and
            ' does not start with a digit. In that case every grid is hidden below.
            Dim gridSessionsToEnable() As Integer
            Dim focusOnField As Boolean
            Dim showGridActive As Boolean
            Dim aControl As Control

            If TraceEnabled Then LogMessage("In ClientForServerProcess:ScreenRead")

            LogMessage("ScreenRead, Port " & CStr(PortNumber))
            ' Exit Sub inside the Try still runs the Finally block, so the cursor and round trip
            ' state are reset even when the form is closing.
            If Closing Then Exit Sub
            If DraderexFormPropertyExtention Is Nothing OrElse DraderexFormPropertyExtention.Form Is Nothing Then
                LogMessage("ScreenRead - Form not found")
                Throw New ScrnHndlrExceptions.FormNotFound
            End If

            ' Resetting here means the stale write check in ScreenWrite counts only the writes
            ' that arrive after this read.
            mScreenWriteCount = 0


            ' Apparently the server does not require grid screens to be shown with amsScrnWrite
            ' If we have a form already open
            ' The window has to be made visible here !
            If mDeferWriteFlag = "Y" Then
                ShowScreen()
                CheckAutoFullScreenState()
                If Not mFinishedLoading Then
                    mMenuOptFinishedLoading(Me)
                End If
            End If
            mDeferWriteFlag = "N"

            LockOrUnlockFormsControls(LockScreen.UnlockTheFields)
            ActiveForm.Visible = True
            ActiveForm.Focus()
            ' Clearing AcceptButton stops the Enter key from clicking a default button on the
            ' form.
            ActiveForm.AcceptButton = Nothing

            ' A 1C anywhere in the string selects the table format. Otherwise the old format is
            ' used, where each character is one grid number, so "13" enables grids 1 and 3 and
            ' only single digit grid numbers can be expressed.
            If GridsToEnable.IndexOf(FIELD_SEP) > -1 Then
                showGridActive = True
            End If
            ' Do the show session commands
            If showGridActive AndAlso GridsToEnable.Length > 0 Then
                Dim gridSessQues As Array = TableToArray(GridsToEnable)

                ReDim gridSessionsToEnable(gridSessQues.Length - 1)
                Dim i As Integer = 0
                For Each s In gridSessQues
                    ' Nothing entries are skipped, and i counts only the slots that were filled.
                    If s Is Nothing Then Continue For

                    gridSessionsToEnable(i) = CInt(Convert.ToString(s))
                    i += 1
                Next
            Else
                ' Support old format
                If GridsToEnable.Length > 0 AndAlso IsNumeric(GridsToEnable.Substring(0, 1)) Then
                    ReDim gridSessionsToEnable(GridsToEnable.Length - 1)
                    For i = 0 To GridsToEnable.Trim.Length - 1
                        gridSessionsToEnable(i) = CInt(GridsToEnable.Substring(i, 1))
                    Next
                End If
            End If

            ' First the grids and other fields must be processed.
            For index = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count() - 1

                ' Grids not listed are hidden, disabled and read-only. Listed grids are shown, but
                ' they are keyable only when amsKeyableScreens is empty or contains the screen
                ' name, which is a case-insensitive substring test.
                If TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(index) Is draderexGrid Then


                    Dim aGrid As draderexGrid = DirectCast(DraderexFormPropertyExtention.FieldAndGridsByPosition(index), draderexGrid)
                    Dim gridToShow As Boolean = False
                    ' Look for a grid id in the table of grids that should display.
                    If gridSessionsToEnable IsNot Nothing Then
                        For i = 0 To gridSessionsToEnable.Length - 1
                            If aGrid.draderexGridNumber = gridSessionsToEnable(i) Then
                                gridToShow = True
                                Exit For
                            End If
                        Next
                    End If

                    ' If the form is not keyable on this screen, and has been sent the lock key, then
                    ' lock all the grids so all grids are showing but not more than one modifiable.
                    If gridToShow Then
                        aGrid.Visible = True


                        If aGrid.draderexKeyableScreens Is Nothing OrElse _
                            aGrid.draderexKeyableScreens.Trim.Length <= 0 OrElse _
                            aGrid.draderexKeyableScreens.ToUpper.Contains(DraderexFormPropertyExtention.ScreenName.ToUpper) Then

                            aGrid.Enabled = True
                            If aGrid.mGridRowSelectionOption <> draderexGrid.GridRowSelectionOptions.NoRowSelect Then 'if hidden, cannot tab into scroll bar
                                aGrid.TabStop = True
                                aGrid.draderexReadonly = False
                            Else
                                aGrid.TabStop = False
                                aGrid.draderexReadonly = True ' stop editing
                            End If

                            aGrid.mServerHasEnabledGrid = True
                        Else
                            ' A grid can post only on one screen, and requires to be 'readonly'
                            ' not activated or disabled, on other keyable screens
                            aGrid.Enabled = False
                            ' This makes sure the code below the loop cannot change a grid to
                            ' readonly = False
                            aGrid.TabStop = False
                            aGrid.mServerHasEnabledGrid = False
                            ' Read-only is derived from mServerHasEnabledGrid, so the two flags
                            ' cannot disagree.
                            aGrid.draderexReadonly = Not aGrid.mServerHasEnabledGrid
                        End If
                        aGrid.BringToFront()
                        aGrid.GotoGridRow()
                    Else
                        aGrid.SendToBack()
                        aGrid.Enabled = False
                        aGrid.mServerHasEnabledGrid = False
                        aGrid.Visible = False
                        aGrid.draderexReadonly = Not aGrid.mServerHasEnabledGrid
                    End If
                ElseIf TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(index) Is draderexDropDown Then
                    ' Clear the selected text to stop perf issue in WM_GETTEXT.
                    DirectCast(DraderexFormPropertyExtention.FieldAndGridsByPosition(index), draderexDropDown).SelectionLength = 0
                End If
            Next

            ' Set focus on the requested field
            If DraderexFormPropertyExtention.FirstErrorField Is Nothing Then
                ' When an error field exists, the requested field is not focused and focusOnField
                ' stays False. Focus goes to the error field further down instead.
                focusOnField = PutFocusOnControl(gotoFieldNumber)
            End If

            ' See if selectOn is true and there is focus on a textbox
            If TypeOf ActiveForm.ActiveControl Is TextBox Then
                ' The caret is moved to the start with nothing selected only when focus was not
                ' placed by PutFocusOnControl and SelectOn is off.
                If Not focusOnField AndAlso Not Environ.SelectOn Then
                    DirectCast(ActiveForm.ActiveControl, TextBox).SelectionStart = 0
                    DirectCast(ActiveForm.ActiveControl, TextBox).SelectionLength = 0
                End If
            Else
                If ActiveForm.ActiveControl Is Nothing Then
                    ActiveForm.ActiveControl = GetFirstKeyableField()
                End If
            End If

            ' Return the specified field number as auto enter after next screen write.
            If autoEnterFieldNumber.Length > 0 Then
                ' autoEnterFieldNumber must be numeric, otherwise CInt throws and the error is
                ' reported by the Catch below.
                aControl = DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber.Item(CInt(autoEnterFieldNumber))
                If TypeOf aControl Is iDraderexBufferControl Then
                    DirectCast(aControl, iDraderexBufferControl).draderexAutoEnterField = True
                End If
            End If

            ' Set the Tab Indexes on the controls on the form to match the amsScrnRead paramater.
            UpdateFirstLastKeyableFields()

            ' If there is an error field, set the focus there.
            If Not DraderexFormPropertyExtention.FirstErrorField Is Nothing Then
                SetErrorFieldFocus()
            End If

            ' This unselects text in a dropdown control.
            DraderexFormPropertyExtention.Form.UnSelectDropDownText()

            Dim apaths As New AMSApplicationDirectory

            ' This sub resets all the amsFieldChanged flags to False
            ' when a control caused the send to server.
            If mControlThatCausedSendToServer IsNot Nothing Then
                ' Field changed flags are cleared only when a control triggered the send. The
                ' Finally block then clears that control.
                ClearFieldChangedFlags()
            End If

            ' Sometimes following an amsReturnError, the last field (most likely the session)
            ' does not appear with focus on it. This is because the waiting on message window may have
            ' been in the foreground, and that event hasn't completed when the server replies.
            If TypeOf ActiveForm.ActiveControl Is draderexGrid AndAlso DirectCast(ActiveForm, TelvaRenMDIChildForm).Active Then
                ActiveForm.ActiveControl.Focus()
            End If


            ' Discard any type ahead fields.
            If Not (mBlockNeedRows AndAlso oFormFileInfo.ModName.ToUpper <> "SYVMOVIEW") Then
                ' This line makes sure we don't do any screen writes received from the
                ' server following the CommandButtonClick while we are
                ' LeaveApplication then the queue is stopped.
                ' This order of things may affect the smooth running of amHelp.
                TypeAhead.LogMessageToFile("ScreenRead - Leave and StopQue")
                TypeAhead.StopQueue(True, ActiveForm.Handle, ActiveForm.ActiveControl)
                ' This is True only when both ends of the keyable range were found, since -1 means
                ' no keyable field.
                TypeAhead.FormHasKeyableFields = (DraderexFormPropertyExtention.FirstKeyableField > -1 And DraderexFormPropertyExtention.LastKeyableField > -1)
            End If

            ' Look to see if we need initiate a server sort. If we do, then ALL sorting must be done by server.
            ' It may be that other, hidden, grids may need to be sorted locally, or they become messed up.
            ' So we force the server to sort when we click on a column heading.
            Dim gridOneClick As draderexGrid = Nothing
            For index = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count() - 1
                If TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(index) Is draderexGrid Then
                    Dim aGrid As draderexGrid = DirectCast(DraderexFormPropertyExtention.FieldAndGridsByPosition(index), draderexGrid)
                    If aGrid.SortingGrid Then
                        ' Get current row and col so we can pass it to BuildAndSend. This makes the grid go to the "active" field.
                        aGrid.Col = aGrid.GetColumnNumberByColServerSequence(aGrid.draderexPrimarySortCol)
                        ' Rows.Count > Rows.Fixed requires at least one data row. If several grids
                        ' qualify, only the last one in position order is kept.
                        If aGrid.draderexOneClick AndAlso
                        aGrid.Rows.Count > aGrid.Rows.Fixed AndAlso aGrid.Row <> -1 Then
                            gridOneClick = aGrid    ' Save this grid. We will resend the sort after a one click read.
                        End If
                    End If
                    aGrid.mDoingRoundTrip = False
                    aGrid.SortingGrid = False 'reset global flag
                    aGrid.UserAction = SoltaVel.iDraderexBufferControl.UserAction.None
                    ' The focus row follows the current row only when no row is waiting for the
                    ' server's approval and a focus row was already set.
                    If aGrid.mRowNeedingServersApproval = -1 AndAlso aGrid.mRowNumberOfUserFocus <> -1 Then
                        aGrid.mRowNumberOfUserFocus = aGrid.Row
                    End If

                    aGrid.DraderexEditMode = draderexGrid.draderexGridEditMode.N

                End If
            Next index

            ' We have to set the close window button state before the server replies to the next screenwrite.
            SetCloseWindowButtonState()


            ScrnSetDynamicEnhancements()
            ' Test to see if there is a one click grid
            If Not gridOneClick Is Nothing Then
                ' If there is a one click grid send a sort
                Dim commandParams() As Object = {gridOneClick, iDraderexBufferControl.UserAction.SnglClick}
                ' BeginInvoke only posts the sort request to the message queue, so it runs after
                ' this method and its Finally block have finished. By then mDoingRoundTrip and
                ' mControlThatCausedSendToServer are already cleared for the new send.
                MdiParentForm.BeginInvoke(New DelegateBecauseOfUserAction_BuildMessageAndSendToServer(AddressOf BecauseOfUserAction_BuildMessageAndSendToServer), commandParams)
            End If

        Catch eX As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                ShowError("Error screen read. ", eX, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                ShowError("Error screen read - Port: " & CStr(PortNumber), eX)
            End If
        Finally

            LogMessage("ScreenRead (Exiting),  Thread id " & Thread.CurrentThread.ManagedThreadId.ToString())

            ' Reset the mouse icon.
            ActiveForm.Cursor = Cursors.Default
            DirectCast(ActiveForm, TelvaRenMDIChildForm).PanelCtl.Cursor = Cursors.Default

            ' These are cleared on every exit path, including errors and the early exit for a
            ' closing form.
            mDoingRoundTrip = False
            mControlThatCausedSendToServer = Nothing

            If TraceEnabled Then LogMessage("Leave ClientForServerProcess:ScreenRead")
        End Try

    End Sub


End Class

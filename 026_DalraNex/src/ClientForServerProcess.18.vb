#Region "Option Statements"

Option Explicit On
Option Compare Binary

#End Region

#Region "Imports"

Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports System.Collections

Imports Ams
Imports Draderex.Utils
Imports SoltaVel

#End Region

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region "Property Procedures"

#Region "Misc"
#End Region

#End Region

#Region "Methods"

#Region "KeyDown - Fkeys, F4, F5, etc."
    ''' <summary>
    ''' Form level capture of userkey strokes.
    ''' </summary>
    ''' <remarks>See comments in the function!</remarks>
    Private Sub AMSFormKeyDown(ByVal sender As Object, ByVal eArgs As System.Windows.Forms.KeyEventArgs)
        ' *** THIS IS A FORM KEY EVENT ROUTINE - CONCENTRATE ON FORM-LEVEL ACTIVITY HERE - LEAVE AMSKEY ROUTINES TO AMSKEY EVENT ***
        ' *** Most "completely handled" key press events are done here.  The ONLY exceptions are key press events sent
        ' ***   directly to the AMSKeyDown event.

        Dim fctl As Control
        Dim fKeyName As String
        Dim fKeyButton As draderexButton
        Dim bufferTextControl As draderexTextBox
        Dim ex As InvalidCastException
        Dim generalEx As Exception
        Dim ActiveControlName As String

        Try
            Utils.cUtils.UpdateLastUserActiveDateAndTime()
            ' If key press is a key to be handled in the DisplayForm.AMSKeyDown event, don't do anything here.

            Select Case eArgs.KeyCode
                ' Modifier, function, Insert and Escape keys skip the full-screen check. Every
                ' other key runs it before any handling.
                Case Keys.Alt, Keys.ControlKey, Keys.Menu, Keys.ShiftKey, Keys.LWin, Keys.RWin, Keys.Capital, Keys.Apps
                Case Keys.F1 To Keys.F12, Keys.Insert, Keys.Escape
                Case Else
                    CheckAutoFullScreenState()
            End Select


            ' Wizard controls handle their own keys, so the form returns before the lock check and
            ' never marks their keys handled.
            If TypeOf DirectCast(sender, Form).ActiveControl Is iWizardControl Then
                Return
            End If

            'If we are changing screens or have no screen, don't let the key stroke do anything
            'they might have done before clicking the exit button

            If mAmsFormPropertyExtention Is Nothing OrElse mAmsFormPropertyExtention.ScreenIsLocked OrElse Closing Then
                ' The key is marked handled so a keystroke typed while screens change, or while
                ' the screen is locked or closing, has no effect.
                eArgs.Handled = True
                Exit Sub
            End If

            ' A transient "not valid" message is cleared by the next key that gets this far.
            If TempMessage = True Then
                ScrnWriteMessage("")
                TempMessage = False
            End If

            If mAmsFormPropertyExtention.Form Is Nothing Then Throw New ScrnHndlrExceptions.CurrentAmsFormIsNothing("The Form is nothing!")

            fctl = CType(ActiveForm, ContainerControl).ActiveControl

            ' When a grid has focus, only Enter, F1 to F11 and Escape are handled at form level.
            ' All other keys, including F12, return unhandled so the grid processes them.
            If Not fctl Is Nothing AndAlso TypeOf fctl Is draderexGrid Then
                ' CHANGING TO FORM EVENT - LEAVE AMSKEY AND AMSGRID EVENTS UNTOUCHED
                Select Case eArgs.KeyCode
                    Case Keys.Enter, Keys.Return, Keys.F1 To Keys.F11, Keys.Escape
                    Case Else
                        Return
                End Select
            End If
            Select Case CType(eArgs.KeyCode, Keys)
                Case Keys.Enter
                    If eArgs.Control OrElse eArgs.Alt Then Exit Sub
                    If eArgs.Shift Then Exit Sub
                    ' Enter is treated as function key 0. If the form has no button for it and
                    ' there is no "FKEY0" field, a button outside the buffer is built so Enter
                    ' always sends a click to the server.
                    fKeyButton = mAmsFormPropertyExtention.Form.GetFKeyButton(0)
                    If fKeyButton Is Nothing Then
                        fKeyName = "FKEY0"
                        fKeyButton = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName(fKeyName), draderexButton)
                        If fKeyButton Is Nothing Then
                            fKeyButton = New draderexButton
                            With fKeyButton
                                .draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey
                                .draderexFKeyIndex = 0
                                .draderexInBuffer = False
                                .draderexName = fKeyName
                                .draderexControlState = SoltaVel.iDraderexBufferControl.buffCtlState.Y
                            End With
                        End If
                    End If

                    ' A button built above is in kInitialization state, so it always passes this
                    ' check. Only a real FKEY0 can be refused here.
                    If fKeyButton.draderexControlState = iDraderexBufferControl.buffCtlState.N Then
                        eArgs.Handled = True
                        ScrnWriteMessage("Key pressed is not valid now.  Valid Keys:  " & GetValidFunctionKeys())
                        Exit Sub
                    End If

                    BecauseOfUserAction_BuildMessageAndSendToServer(fKeyButton, SoltaVel.iDraderexBufferControl.UserAction.SnglClick)

                    eArgs.Handled = True
                    Exit Sub
                Case Keys.F1 To Keys.F12
                    If eArgs.Control OrElse eArgs.Alt Then Exit Sub
                    If eArgs.Shift Then Exit Sub
                    ' KeyCode.ToString gives the key name, so F10 yields "F10" and Substring(1)
                    ' yields "10", which converts to the FKey value 10.
                    fKeyButton = mAmsFormPropertyExtention.Form.GetFKeyButton(CType(eArgs.KeyCode.ToString.Substring(1), draderexButton.FKey))
                    If fKeyButton Is Nothing Then
                        ' Same digits as above, so F10 looks up the field named "FKEY10" when the
                        ' form has no button registered for the key.
                        fKeyName = "FKEY" & eArgs.KeyCode.ToString.Substring(1, eArgs.KeyCode.ToString.Length - 1)
                        fKeyButton = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName(fKeyName), draderexButton)
                    End If

                    ' F12 with no button is left unhandled and shows no message, so the key passes
                    ' on to the control.
                    If fKeyButton Is Nothing AndAlso eArgs.KeyCode = Keys.F12 Then Exit Sub

                    If fKeyButton Is Nothing OrElse fKeyButton.draderexControlState = iDraderexBufferControl.buffCtlState.N OrElse Not fKeyButton.Enabled Then
                        eArgs.Handled = True
                        ScrnWriteMessage("Key pressed is not valid now.  Valid Keys:  " & GetValidFunctionKeys())
                        ' Setting TempMessage lets the next keystroke clear this message.
                        TempMessage = True
                        Exit Sub
                    End If
                    BecauseOfUserAction_BuildMessageAndSendToServer(fKeyButton, SoltaVel.iDraderexBufferControl.UserAction.SnglClick)

                    eArgs.Handled = True
                    Exit Sub
                Case Keys.Insert
                    ' Insert with any modifier is not handled here, so the control receives it.
                    If eArgs.Control OrElse eArgs.Alt Then Exit Sub
                    If eArgs.Shift Then Exit Sub
                    ' INSERT/OVERSTRIKE KEY
                    Environ.InsertMode = Not Environ.InsertMode
                    ' Note static global class name since created outside this form.
                    draderexTextBox.mTextBoxOptions.blnInsertMode = Environ.InsertMode

                    RaiseEvent UpdateStatusBarInsertMode(Environ.InsertMode)
                    ' The shared text box option is updated above. The focused text box also
                    ' redraws its caret so the new mode shows at once.
                    If TypeOf DirectCast(ActiveForm, ContainerControl).ActiveControl Is draderexTextBox Then
                        bufferTextControl = DirectCast(DirectCast(ActiveForm, ContainerControl).ActiveControl, draderexTextBox)
                        bufferTextControl.UpdateCaret()
                    End If
                    eArgs.Handled = True
                    Exit Sub
                Case Keys.Escape
                    If eArgs.Control OrElse eArgs.Alt Then Exit Sub
                    If eArgs.Shift Then Exit Sub

                    ' An open drop-down list is closed and the key is consumed, so Escape never
                    ' cancels the screen while a list is showing.
                    If fctl IsNot Nothing AndAlso TypeOf fctl Is draderexDropDown Then
                        If (TryCast(fctl, draderexDropDown)).DroppedDown Then
                            TryCast(fctl, draderexDropDown).DroppedDown = False
                            eArgs.Handled = True
                            Return
                        End If
                    End If
                    ' On JOBSCREEN, Escape processes the panel F8 button if one exists, then also
                    ' clicks an FKEY8 field if one exists.
                    If mAmsFormPropertyExtention.ScreenName = "JOBSCREEN" Then
                        If FKey3DExists(draderexButton.FKey.F8) Then
                            CheckAndProcess3DFKey(draderexButton.FKey.F8)
                        End If
                        fKeyButton = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY8"), draderexButton)
                        If Not fKeyButton Is Nothing Then
                            BecauseOfUserAction_BuildMessageAndSendToServer(fKeyButton, SoltaVel.iDraderexBufferControl.UserAction.SnglClick)
                        End If
                        Exit Sub
                    ElseIf FKey3DExists(draderexButton.FKey.F7) Then
                        CheckAndProcess3DFKey(draderexButton.FKey.F7)
                        Exit Sub
                    ElseIf FKey3DExists(draderexButton.FKey.F8) Then
                        CheckAndProcess3DFKey(draderexButton.FKey.F8)
                        Exit Sub
                    Else
                        ' FKEY7 is clicked unless it is disabled. If it is disabled, FKEY8 is
                        ' tried under the same rule.
                        fKeyButton = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY7"), draderexButton)
                        If Not fKeyButton Is Nothing Then
                            If fKeyButton.draderexControlState <> iDraderexBufferControl.buffCtlState.N Then
                                BecauseOfUserAction_BuildMessageAndSendToServer(fKeyButton, SoltaVel.iDraderexBufferControl.UserAction.SnglClick)
                            Else
                                fKeyButton = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY8"), draderexButton)
                                If Not fKeyButton Is Nothing Then
                                    If fKeyButton.draderexControlState <> iDraderexBufferControl.buffCtlState.N Then
                                        BecauseOfUserAction_BuildMessageAndSendToServer(fKeyButton, SoltaVel.iDraderexBufferControl.UserAction.SnglClick)
                                    End If
                                End If
                            End If
                        Else
                            fKeyButton = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY8"), draderexButton)
                            If Not fKeyButton Is Nothing Then
                                If fKeyButton.draderexControlState <> iDraderexBufferControl.buffCtlState.N Then
                                    BecauseOfUserAction_BuildMessageAndSendToServer(fKeyButton, SoltaVel.iDraderexBufferControl.UserAction.SnglClick)
                                End If
                            End If
                        End If
                    End If
                    ' F7 = CANCEL KEY  (same as SHIFTDOWN key);.  Look in cClientProcess for second routine to handle F7, SHIFTTAB and SHIFTA
                Case Keys.Up
                    If eArgs.Alt Then Exit Sub
                    If eArgs.Control Then Exit Sub
                    If eArgs.Shift Then Exit Sub

                    ' NAVIGATE UP - but leave combobox alone when dropped down
                    ' as well as look to see if arrowing-up onto a down-arrow.
                    ' THIS IS A MASSIVE EXCLUSION ROUTINE to determine if we want to get UPARROW, DOWNARROW.  
                    ' This routine works in conjunction with the routine in 
                    ' cClientForServerProcess because we don't want to completely ignore 
                    ' this routine because, if we ever want to use UP/DOWN arrow to
                    ' auto-increment/decrement, we need to go to this route.

                    ' Combo, Textbox, Iambufferctl Grid, & checkbox all go through this logic.
                    ' Control keys don't.
                    ' This logic is NOT used when the TILDA key goes to textbox.
                    If fctl Is Nothing OrElse TypeOf fctl Is draderexTextBox Then
                        Exit Sub
                    End If
                    ' A closed list navigates up. An open list at index 0 is closed and the key
                    ' consumed. Otherwise the key is returned unhandled so Windows moves the
                    ' highlighted item.
                    If TypeOf fctl Is draderexDropDown Then
                        ' This routine takes a major exclusionary role.  It looks at an UPARROW key press.
                        ' 1. It lets any iambufferctl (generally descendants from amstextbox minus drop down lists) 
                        '     come through on UPARROW (it component will process it)
                        ' 2. It looks at combobox (dropdownlists) to let them through only if the combo is not dropped
                        '    down; if combo is dropped down, we'll take it (and pass to windows) and leave windows-connection
                        '    intact to move the highlighted bar.


                        If Not (TryCast(fctl, draderexDropDown)).DroppedDown Then
                            ' Let iambufferctl handle up-press.
                            ScrnNavigateUpbecauseOfUpArrowKey(DirectCast(fctl, iDraderexBufferControl))
                            eArgs.Handled = True
                        ElseIf (TryCast(fctl, draderexDropDown)).SelectedIndex = 0 Then
                            ' If at top of list, hide list and let process work.
                            TryCast(fctl, draderexDropDown).DroppedDown = False
                            eArgs.Handled = True
                        End If
                        Return
                    ElseIf TypeOf fctl Is iDraderexBufferControl Then
                        ScrnNavigateUpbecauseOfUpArrowKey(DirectCast(fctl, iDraderexBufferControl))
                        eArgs.Handled = True
                    End If

                Case Keys.Down
                    If eArgs.Alt Then Exit Sub
                    If eArgs.Control Then Exit Sub
                    If eArgs.Shift Then Exit Sub

                    ' NAVIGATE DOWN - but leave combobox alone.
                    ' Combo, Textbox, Iambufferctl Grid, & checkbox all go through this logic.
                    ' Control keys don't.
                    ' This logic is NOT used when the TILDA key goes to textbox.

                    If fctl Is Nothing OrElse TypeOf fctl Is draderexTextBox Then
                        Exit Sub
                    End If
                    If TypeOf fctl Is draderexDropDown Then
                        ' An open list returns unhandled so Windows moves the highlight. Only a
                        ' closed list navigates to the next field.
                        If Not (TryCast(fctl, draderexDropDown)).DroppedDown Then
                            ScrnNavigateDownBecauseOfDownArrowKey(DirectCast(fctl, iDraderexBufferControl))
                            eArgs.Handled = True
                        End If
                    ElseIf TypeOf fctl Is iDraderexBufferControl Then
                        ScrnNavigateDownBecauseOfDownArrowKey(DirectCast(fctl, iDraderexBufferControl))
                        eArgs.Handled = True
                    End If

                Case Keys.Right
                    If eArgs.Alt Then Exit Sub
                    If eArgs.Shift Then Exit Sub

                    If fctl Is Nothing OrElse TypeOf fctl Is draderexTextBox Then Exit Sub
                    ' The saved field is reset before every form-level Right, Left, Home, End or
                    ' plus navigation.
                    mSavedField = Nothing
                    If TypeOf fctl Is iDraderexBufferControl Then
                        eArgs.Handled = True
                        ' Unlike Up and Down, Control is allowed here. Ctrl+Right jumps to the
                        ' last keyable field on the row.
                        If eArgs.Control Then
                            ScrnGotoLastKeyableFieldOnRow(fctl)
                            Exit Sub
                        End If
                        ScrnNavigateRightBecauseOfRightArrowKey(DirectCast(fctl, iDraderexBufferControl))
                    End If

                Case Keys.Left
                    If eArgs.Alt Then Exit Sub
                    If eArgs.Shift Then Exit Sub
                    If fctl Is Nothing OrElse TypeOf fctl Is draderexTextBox Then Exit Sub
                    mSavedField = Nothing
                    If TypeOf fctl Is iDraderexBufferControl Then
                        eArgs.Handled = True
                        ' Ctrl+Left jumps to the first keyable field on the row.
                        If eArgs.Control Then
                            ScrnGotoFirstKeyableFieldOnRow(fctl)
                            Exit Sub
                        End If
                        ScrnNavigateLeftBecauseOfLeftArrowKey(DirectCast(fctl, iDraderexBufferControl))
                    End If
                Case Keys.Home
                    ' Plain Home is left to the control. Only Ctrl+Home moves to the first field
                    ' on the screen.
                    If Not eArgs.Control Then Exit Sub
                    If eArgs.Alt Then Exit Sub
                    If eArgs.Shift Then Exit Sub

                    ' NAVIGATE HOME - to first field on screen
                    ' *** THIS CELL/FIELD SELECTION IS STILL BEING USED BUT THIS ROUTINE MAY HAVE OUTLIVED
                    ' ***    ITS USEFULNESS.  A NEW SPATIAL NAVIGATION MODEL IS BEING DEVELOPED AND MAY REPLACE THIS ENTIRE ROUTINE.
                    ' ***    We currently believe this routine could be eliminated.

                    If fctl Is Nothing OrElse TypeOf fctl Is draderexTextBox Then Exit Sub
                    mSavedField = Nothing
                    If TypeOf fctl Is iDraderexBufferControl Then
                        eArgs.Handled = True
                        ScrnGotoFirstKeyableField()
                    End If
                Case Keys.End
                    ' Plain End is left to the control. Only Ctrl+End moves to the last field on
                    ' the screen.
                    If Not eArgs.Control Then
                        Exit Sub
                    End If
                    If eArgs.Alt Then Exit Sub
                    If eArgs.Shift Then Exit Sub

                    ' NAVIGATE END - to last field on screen
                    ' *** THIS CELL/FIELD SELECTION IS STILL BEING USED BUT THIS ROUTINE MAY HAVE OUTLIVED
                    ' ***    ITS USEFULNESS.  A NEW SPATIAL NAVIGATION MODEL IS BEING DEVELOPED AND MAY REPLACE THIS ENTIRE ROUTINE.
                    ' ***    We currently believe this routine could be eliminated.

                    If fctl Is Nothing OrElse TypeOf fctl Is draderexTextBox Then Exit Sub
                    mSavedField = Nothing
                    If TypeOf fctl Is iDraderexBufferControl Then
                        eArgs.Handled = True
                        ScrnGotoLastKeyableField()
                    End If

                Case Keys.Add
                    If eArgs.Control Then Exit Sub
                    If eArgs.Alt Then Exit Sub

                    'textbox hantera själv
                    If TypeOf fctl Is draderexTextBox OrElse fctl Is Nothing Then Exit Sub
                    ' TEMPORARY USE OF ADD for SHIFT-TAB BECAUSE OF NUMERIC PAD NAVIGATION MODEL ***
                    If Environ.MapPlusKeyToTabKey Then
                        mSavedField = Nothing
                        If TypeOf fctl Is iDraderexBufferControl Then
                            eArgs.Handled = True
                            If eArgs.Shift Then
                                ScrnTabToPriorByTabIndex(fctl)
                            Else
                                ScrnTabToNextByTabIndex(fctl)
                            End If
                        End If
                    End If

                Case Else
            End Select
        Catch ex
            ' The active control's name and the key code go into the error text. The screen name
            ' is added only when the extension exists.
            If fctl Is Nothing = True Then
                ActiveControlName = "No active control."
            Else
                ActiveControlName = fctl.Name
            End If
            If Not (mAmsFormPropertyExtention Is Nothing) Then
                GarreFenDlg.ShowError("An InvalidCastException occurred in AmsFormKeyDown, ActiveControl: " & ActiveControlName & _
                                ", Key: " & CInt(eArgs.KeyCode), ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An InvalidCastException occurred in AmsFormKeyDown, ActiveControl: " & ActiveControlName & _
                                ", Key: " & CInt(eArgs.KeyCode), ex, MenuOption)
            End If
        Catch generalEx
            If fctl Is Nothing = True Then
                ActiveControlName = "No active control."
            Else
                ActiveControlName = fctl.Name
            End If
            If Not (mAmsFormPropertyExtention Is Nothing) Then
                GarreFenDlg.ShowError("An error occurred in AmsFormKeyDown , ActiveControl: " & ActiveControlName & ", Key: " & _
                                eArgs.KeyCode, generalEx, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in AmsFormKeyDown , ActiveControl: " & ActiveControlName & ", Key: " & _
                                eArgs.KeyCode, generalEx, MenuOption)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns true if an F key exists on carriage 3D.
    ''' </summary>
    Private Function FKey3DExists(ByVal fKeyNumber As draderexButton.FKey) As Boolean
        Try
            ' The form must be an TelvaRenMDIChildForm. Otherwise the cast throws, the error is
            ' shown, and the function returns False by default.
            If Not (CType(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl Is Nothing) Then
                For Each con_loopVariable As Control In CType(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl.Controls
                    Dim con = con_loopVariable
                    If TypeOf con Is draderexButton Then
                        Dim fkb As draderexButton = TryCast(con, draderexButton)
                        ' A panel button matches either by its mapped key or by its F key index.
                        If ((fkb.draderexFkeyMap = fKeyNumber) OrElse (fkb.draderexFKeyIndex = fKeyNumber)) Then
                            ' Only a visible and enabled button counts.
                            If (con.Enabled And con.Visible) Then
                                Return True
                            End If
                        End If
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in FKey3DExists.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Sends a click for the first panel button matching the given F key, but only if that button
    ''' is visible and enabled.
    ''' </summary>
    Public Sub CheckAndProcess3DFKey(ByVal fKeyNumber As draderexButton.FKey)
        Try
            If Not (CType(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl Is Nothing) Then
                For Each con_loopVariable As Control In CType(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl.Controls
                    Dim con = con_loopVariable
                    If TypeOf con Is draderexButton Then
                        Dim fkb As draderexButton = CType(con, draderexButton)
                        If ((fkb.draderexFkeyMap = fKeyNumber) OrElse (fkb.draderexFKeyIndex = fKeyNumber)) Then
                            If (con.Enabled And con.Visible) Then
                                BecauseOfUserAction_BuildMessageAndSendToServer(CType(con, iDraderexBufferControl), iDraderexBufferControl.UserAction.SnglClick)
                            End If
                            ' The loop stops at the first matching button even when it is hidden
                            ' or disabled. In that case nothing is sent and later matches are
                            ' ignored.
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in CheckAndProcess3DFKey.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gets a list of Keys to build the form caption and prompt user.
    ''' </summary>
    ''' <returns>String with key value(for valid AMS button types) and Escape properly formatted and separated by commas.
    ''' Format example:  ENTER, F1, F5, F8, Escape.</returns>
    ''' <remarks>Could be much more compact but takes a long route so it is clear and easier to 
    ''' tinker with.</remarks>
    Private Function GetValidFunctionKeys() As String
        Try
            Dim singleDictionaryEntry As DictionaryEntry
            Dim bgt As draderexButton
            Dim amsName As String
            ' There are 100 slots. More than 100 qualifying buttons overflows the array, the error
            ' is shown, and the function returns Nothing.
            Dim fKeysSorted(99) As String
            Dim fKeysCounter As Integer
            Dim fkeyValue As Integer
            Dim validFKeys As New StringBuilder
            Dim fKeyWasFoundThatNeedsEsc As Boolean

            For Each singleDictionaryEntry In DraderexFormPropertyExtention.FieldsAndGridColsByAmsName
                If TypeOf singleDictionaryEntry.Value Is draderexButton Then
                    bgt = CType(singleDictionaryEntry.Value, draderexButton)
                    If bgt.Enabled AndAlso bgt.Visible AndAlso bgt.draderexControlState <> iDraderexBufferControl.buffCtlState.N Then
                        ' An FKey button with an index other than -1 is listed by that index.
                        ' Other buttons are listed only when their mapped key is an F key or
                        ' Enter.
                        If (bgt.draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey) AndAlso (bgt.draderexFKeyIndex <> -1) Then
                            ' First take care of F keys since AMS allows the caption on an F key to be changed.
                            fKeysSorted(fKeysCounter) = bgt.draderexFKeyIndex.ToString
                            fKeysCounter += 1
                        Else
                            ' Then determine mapped keys.
                            amsName = bgt.draderexFkeyMap.ToString
                            ' A mapped key such as "F5" is stored as "5", and Enter is stored as
                            ' "0" so it shows as ENTER.
                            If amsName.StartsWith("F") Then
                                fKeysSorted(fKeysCounter) = amsName.Substring(1)
                                fKeysCounter += 1
                            ElseIf amsName = "Enter" Then
                                fKeysSorted(fKeysCounter) = "0"
                                fKeysCounter += 1
                            Else
                                ' Do Nothing
                            End If
                        End If
                    End If
                End If
            Next

            ' Empty slots are Nothing and sort ahead of the filled ones. They are skipped below.
            Array.Sort(fKeysSorted)

            For i As Integer = 0 To fKeysSorted.Length - 1
                If fKeysSorted(i) IsNot Nothing Then
                    If validFKeys.Length > 0 Then
                        validFKeys.Append(", ")
                    End If
                    fkeyValue = CInt(fKeysSorted(i))
                    If fkeyValue = "0" Then
                        validFKeys.Append("ENTER")
                    Else
                        validFKeys.Append("F" & fkeyValue)
                        Select Case fkeyValue
                            ' Escape is listed when F7 or F8 is valid, since the Escape handler
                            ' falls back to those keys.
                            Case 7, 8
                                fKeyWasFoundThatNeedsEsc = True
                        End Select
                    End If
                End If
            Next

            If fKeyWasFoundThatNeedsEsc Then
                validFKeys.Append(", Escape")
            End If

            ' The result looks like "ENTER, F5, F8, Escape". On error Nothing is returned, which
            ' concatenates as empty text in the message.
            Return validFKeys.ToString

        Catch ex As Exception
            If Not DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error getting valid function keys", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error getting valid function keys", ex)
            End If
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Triggered by key select as well as inital load and some of the Set sub(old Set value dance that had to be cleaned up).
    ''' </summary>
    ''' <remarks>This is called from the AmsSet methods on the individual controls.</remarks>
    Private Sub ProcessBuffControl(ByVal bufferCtl As iDraderexBufferControl, ByVal ua As iDraderexBufferControl.UserAction)
        ' Set value dance when called by AmsSet.
        BecauseOfUserAction_BuildMessageAndSendToServer(bufferCtl, ua)
    End Sub


#End Region

#Region "Enter/Leave fields"

    ''' <summary>
    ''' Tracks the field that received focus for the form and highlights its background.
    ''' </summary>
    Private Sub AMSFieldEnter(ByVal sender As Object, ByVal e As EventArgs)
        Dim bcEnter As iDraderexBufferControl

        Try

            If mTraceEnabled Then
                Utils.GarreFenDlg.LogMessage("In cClientForServerProcess:AmsFieldEnter")
            End If
            ' Focus changes during screen load or close are ignored entirely, including the
            ' active-control tracking.
            If mLoadingScreen OrElse Closing Then
                Exit Sub
            End If
            Utils.cUtils.UpdateLastUserActiveDateAndTime()

            bcEnter = DirectCast(sender, iDraderexBufferControl)

            ' Always turn on so we know what grid we are on in an ADFGrid.
            If Not mAmsFormPropertyExtention.Form.LockingFormControls AndAlso Not mDoingRoundTrip Then
                mAmsFormPropertyExtention.Form.CrntActiveControl = bcEnter
            End If


            'Check flag whether to show which field is fokused or not
            If ReadonlyOf(bcEnter) OrElse Utils.cUtils.mShowFocusedControls Then
                Exit Sub
            End If
            SetFocusedFieldsBackColor(bcEnter)

        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("An error occurred in AmsFieldEnter", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in AmsFieldEnter", ex, MenuOption)
            End If
        Finally
            If mTraceEnabled Then Utils.GarreFenDlg.LogMessage("Exit cClientForServerProcess:AmsFieldEnter")
        End Try
    End Sub


    ''' <summary>
    ''' Highlights the field that received focus, using the error or keyable background from the
    ''' scheme.
    ''' </summary>
    Private Sub SetFocusedFieldsBackColor(ByVal bc As iDraderexBufferControl)
        Dim clr As Color
        ' A field in error keeps its error color family. Both colors come from the current scheme
        ' through GetColorPercentage with factor 1.15.
        If bc.draderexHasError Then
            clr = Utils.Colors.GetColorPercentage(CType(Environ, cSchemeDetail).ColorBgError, 1.15)
        Else
            clr = Utils.Colors.GetColorPercentage(CType(Environ, cSchemeDetail).ColorBgKeyable, 1.15)
        End If
        ' The buffer control must also be a Control, or this cast throws.
        CType(bc, Control).BackColor = clr
    End Sub


#End Region

#End Region

End Class

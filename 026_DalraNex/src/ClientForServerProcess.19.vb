' Handles keyboard, mouse and focus events for the fields of a screen whose input goes to a
' server. It recolors fields when focus leaves them, turns keys into moves between keyable fields,
' truncates or clears text on Alt+J and Alt+K, manages the on-screen keyboard and full-screen
' state, and sends AutoEnter actions through BecauseOfUserAction_BuildMessageAndSendToServer. The
' handlers share several fields: shiftKeyDown is stored on each KeyDown; mSavedField is cleared by
' navigation keys and mouse-up; mEatKeyPressed is set in KeyDown, consumed by the following
' KeyPress and reset on KeyUp, which relies on the usual KeyDown, KeyPress, KeyUp order.
#Region "Options"

Option Explicit On

#End Region 'Options

#Region "Imports"

Imports SoltaVel
Imports IMainInterface
Imports System.Windows.Forms
Imports Draderex.Utils

#End Region 'Imports

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region "Methods"

    ''' <summary>
    ''' When focus leaves an editable field, its colors are reset from Environ. Error colors take
    ''' priority. A display-type field whose enhancement is "NONE" gets the panel and non-keyable
    ''' colors. Every other field gets the keyable colors. Fields that ReadonlyOf reports as
    ''' read-only keep their current colors.
    ''' </summary>
    Private Sub AmsFieldLeave(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If mTraceEnabled = True Then
                GarreFenDlg.LogMessage("In cClientForServerProcess:AmsFieldLeave")
            End If
            ' Nothing is recolored while a screen is still loading or while the form is closing.
            If mLoadingScreen = True OrElse Me.Closing = True Then Exit Sub
            ' The sender must implement iDraderexBufferControl. Any other type throws
            ' InvalidCastException, which is caught below and shown as an error.
            Dim crntField As iDraderexBufferControl = DirectCast(sender, iDraderexBufferControl)
            If ReadonlyOf(crntField) = False Then
                Dim crntControl As Control
                crntControl = CType(crntField, Control)

                If crntField.draderexHasError Then
                    crntControl.BackColor = Me.Environ.ColorBgError
                    crntControl.ForeColor = Me.Environ.ColorFgError
                ElseIf crntField.draderexEnhancement = "NONE" And crntField.draderexFieldType = Main.draderexFieldTypes.ftDisplay Then
                    crntControl.BackColor = Me.Environ.ColorBgPanel
                    crntControl.ForeColor = Me.Environ.ColorFgNonKeyable
                Else
                    crntControl.BackColor = Me.Environ.ColorBgKeyable
                    crntControl.ForeColor = Me.Environ.ColorFgKeyable
                End If
            End If
        Catch ex As Exception
            ' The screen name is added to the error report only when the form extension exists,
            ' because reading it otherwise would throw inside the handler.
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("An error occurred in AmsFieldLeave", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in AmsFieldLeave", ex, MenuOption)
            End If
        Finally
            If mTraceEnabled = True Then
                GarreFenDlg.LogMessage("Exit cClientForServerProcess:AmsFieldLeave")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This is the KeyDown handler for text fields. It checks, in order, the screen lock, then Alt,
    ''' then Ctrl, then plain keys. The Alt and Ctrl branches always exit, so the plain-key cases
    ''' only see keys pressed with no modifier or with Shift alone.
    ''' </summary>
    Private Sub AMSFieldKeyDown(ByVal crntField As Object, ByVal e As KeyEventArgs)
        Dim txtLen As Integer
        Dim crntTextBox As draderexTextBox

        Try
            ' Store if we have shift down
            shiftKeyDown = e.Shift
            ' Shift is recorded before the lock check, so the End, Left and Right cases below read
            ' the state of the current keystroke.
            If mTraceEnabled = True Then
                GarreFenDlg.LogMessage("In cClientForServerProcess:AmsFieldKeyDown")
            End If
            ' The activity timestamp is updated before the lock check, so even a key that is
            ' blocked counts as user activity.
            cUtils.UpdateLastUserActiveDateAndTime()
            ' While the screen is locked, every key is marked handled and ignored.
            If mAmsFormPropertyExtention.ScreenIsLocked = True Then
                e.Handled = True
                Exit Sub
            End If
            ' The sender must be a draderexTextBox. Any other control type throws here, and the
            ' error is reported by the Catch block.
            crntTextBox = DirectCast(crntField, draderexTextBox)
            ' For letter keys, KeyValue is the uppercase character code, so Asc("J") = 74 matches
            ' Alt+J whether or not Shift is held. Other Alt combinations are left unhandled and
            ' pass on to the control.
            If e.Alt = True Then
                Select Case e.KeyValue
                    Case Microsoft.VisualBasic.Asc("J"c), _
                            Microsoft.VisualBasic.Asc("K"c)

                        ' Chr(74) turns the code back into "J", which matches the Select Case in
                        ' ProcessAltJandK.
                        ProcessAltJandK(crntTextBox, Microsoft.VisualBasic.Chr(e.KeyValue))
                        e.Handled = True
                End Select

                Exit Sub
            End If

            ' Ctrl+Home and Ctrl+End jump only from single-line boxes. Ctrl+Left and Ctrl+Right
            ' leave the field only when the caret is already at the start or the end; otherwise
            ' the textbox handles the key normally.
            If e.Control Then

                Select Case e.KeyValue
                    Case Keys.Home
                        If crntTextBox.Multiline = False Then
                            e.Handled = True
                            Me.ScrnGotoFirstKeyableField()
                        End If
                    Case Keys.End
                        If crntTextBox.Multiline = False Then
                            e.Handled = True
                            Me.ScrnGotoLastKeyableField()
                        End If
                    Case Keys.Left
                        If crntTextBox.SelectionStart = 0 Then
                            e.Handled = True
                            ScrnGotoFirstKeyableFieldOnRow(crntField)
                        End If
                    Case Keys.Right
                        ' For example, with text "ABC" the caret at 3 equals TextLength, so focus
                        ' jumps to the last keyable field on the row.
                        If crntTextBox.SelectionStart = crntTextBox.TextLength Then
                            e.Handled = True
                            ScrnGotoLastKeyableFieldOnRow(crntField)
                        End If
                End Select

                Exit Sub
            End If

            Select Case e.KeyCode
                Case Keys.Tab
                    ' Each navigation key clears mSavedField, as AmsFieldMouseUp also does, so the
                    ' value does not survive the user's next move.
                    mSavedField = Nothing
                    ' Shift+Tab takes two steps. From "ABC" with the caret at 2, the first press
                    ' moves the caret to 0. A second press, now at 0, moves to the prior field by
                    ' tab index.
                    If e.Shift = True Then
                        e.Handled = True
                        If crntTextBox.SelectionStart > 0 Then
                            crntTextBox.SelectionStart = 0
                        Else
                            crntTextBox.SelectionStart = 0
                            ScrnTabToPriorByTabIndex(crntTextBox)
                        End If
                    ElseIf e.Shift = False Then
                        e.Handled = True
                        ScrnTabToNextByTabIndex(crntTextBox)
                    End If
                ' In a single-line box, End with Shift selects from the caret to the end of the
                ' raw text. Without Shift, it places the caret after the last non-space character:
                ' "AB   " (length 5) trims to length 2, so the caret lands at 2 and the padding is
                ' skipped.
                Case Keys.End
                    mSavedField = Nothing
                    If crntTextBox.MultiLine = False Then
                        e.Handled = True

                        If Me.shiftKeyDown = True Then
                            crntTextBox.Select(crntTextBox.SelectionStart, crntTextBox.Text.Length - crntTextBox.SelectionStart)
                        Else

                            txtLen = crntTextBox.Text.TrimEnd().Length

                            If txtLen < 0 Then txtLen = 0
                            crntTextBox.SelectionStart = txtLen
                            crntTextBox.SelectionLength = 0
                        End If
                    End If

                ' Right with a selection collapses it to the end of the trimmed text. With no
                ' selection and ArrowTab on, it moves to the next field only when the caret
                ' already sits at Text.Length. Shift+Right is always left to the textbox so that
                ' it can extend the selection.
                Case Keys.Right
                    If Me.shiftKeyDown = False Then
                        mSavedField = Nothing
                        If crntTextBox.SelectionLength > 0 Then
                            e.Handled = True
                            txtLen = Len(RTrim(crntTextBox.Text))
                            If txtLen < 0 Then txtLen = 0
                            crntTextBox.SelectionStart = txtLen
                            crntTextBox.SelectionLength = 0
                        ElseIf Environ.ArrowTab = True Then
                            If crntTextBox.SelectionStart = crntTextBox.Text.Length Then
                                e.Handled = True
                                ' The caret is reset to 0 before navigating, so the field being
                                ' left keeps its caret at the start.
                                crntTextBox.SelectionStart = 0
                                ScrnNavigateRightBecauseOfRightArrowKey(crntTextBox)
                            End If
                        End If
                    End If

                Case Keys.Left
                    If Me.shiftKeyDown = False Then
                        mSavedField = Nothing
                        If crntTextBox.SelectionLength > 0 Then
                            e.Handled = True
                            ' Left puts the caret one position before the end of the trimmed text.
                            ' For "ABC  ", RTrim gives length 3, and 3 - 1 = 2 places the caret
                            ' between B and C. For empty or all-space text, 0 - 1 = -1, which is
                            ' clamped to 0.
                            txtLen = Len(RTrim(crntTextBox.Text)) - 1
                            If txtLen < 0 Then txtLen = 0
                            crntTextBox.SelectionStart = txtLen
                            crntTextBox.SelectionLength = 0
                        ElseIf Environ.ArrowTab = True And crntTextBox.SelectionStart = 0 Then
                            e.Handled = True
                            crntTextBox.SelectionStart = 0
                            ScrnNavigateLeftBecauseOfLeftArrowKey(crntTextBox)
                        End If
                    End If

                Case Keys.Up
                    ' The textbox decides through CanProcessUpOrDownKey whether the screen may use
                    ' Up or Down. The key is consumed only when the screen actually moves.
                    If crntTextBox.CanProcessUpOrDownKey(e.KeyCode) Then
                        ScrnNavigateUpbecauseOfUpArrowKey(crntTextBox)
                        e.Handled = True
                    End If

                Case Keys.Down
                    If crntTextBox.CanProcessUpOrDownKey(e.KeyCode) Then
                        ScrnNavigateDownBecauseOfDownArrowKey(crntTextBox)
                        e.Handled = True
                    End If

                ' Backspace is not marked handled, so the textbox still deletes normally.
                Case Keys.Back
                    'Do not eat key at all.
                    mSavedField = Nothing

                ' With MapPlusKeyToTabKey on, the keypad plus key acts as Tab, and with Shift as
                ' Shift+Tab. Setting Handled in KeyDown does not stop the KeyPress that follows,
                ' so mEatKeyPressed tells AMSFieldKeyPress to discard the "+" character.
                Case Keys.Add
                    If Environ.MapPlusKeyToTabKey = True Then
                        mEatKeyPressed = True
                        mSavedField = Nothing
                        If e.Shift = True Then
                            e.Handled = True
                            If crntTextBox.SelectionStart > 0 Then
                                crntTextBox.SelectionStart = 0
                            Else
                                crntTextBox.SelectionStart = 0
                                ScrnTabToPriorByTabIndex(crntTextBox)
                            End If
                        ElseIf e.Shift = False Then
                            e.Handled = True
                            ScrnTabToNextByTabIndex(crntTextBox)
                        End If
                    End If
            End Select

        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("An error occurred in AmsFieldKeyDown", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in AmsFieldKeyDown", ex, MenuOption)
            End If
        Finally
            If mTraceEnabled = True Then
                GarreFenDlg.LogMessage("Exit cClientForServerProcess:AmsFieldKeyDown")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Alt+J hands off to ClearAllFieldsFromCurrent. Alt+K cuts the text at the caret, dropping
    ''' everything from the caret onward: "12345" with the caret at 2 becomes "12". In both cases
    ''' the caret then moves to the end of the text.
    ''' </summary>
    Private Sub ProcessAltJandK(ByVal crntField As draderexTextBox, ByVal keyPressed As String)
        Dim startPos As Integer
        Dim fullText As String

        ' get the initial selection start in case the user was just navigating the field
        startPos = crntField.SelectionStart
        fullText = crntField.Text

        Try
            If Me.TraceEnabled = True Then
                GarreFenDlg.LogMessage("In ClientForServerProcess:ProcessAltJandK")
            End If
            ' Disabled fields, read-only fields and fields not in the buffer are ignored. Exit Sub
            ' inside Try still runs the Finally logging.
            If crntField.Enabled = False OrElse crntField.draderexReadonly = True _
                OrElse crntField.draderexInBuffer = False Then
                Exit Sub
            End If

            Select Case keyPressed
                Case "J"
                    ClearAllFieldsFromCurrent(crntField)
                Case "K"
                    Dim sDateTime As String
                    ' startPos was captured before any change, so it never exceeds
                    ' fullText.Length, and Substring(0, startPos) keeps exactly the characters to
                    ' the left of the caret.
                    sDateTime = fullText.Substring(0, startPos)
                    crntField.Text = sDateTime
            End Select

            ' move the caret to the end of the text
            crntField.SelectionStart = crntField.Text.Length

        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error alt key pressed", ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error alt key pressed", ex)
            End If
        Finally
            If Me.TraceEnabled = True Then
                GarreFenDlg.LogMessage("Leave ClientForServerProcess:ProcessAltJandK")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' For controls other than text fields, Tab, Up and Down move by tab index, but only when
    ''' neither Ctrl nor Alt is held. Shift+Tab, Up and Down clear mSavedField and are marked
    ''' handled. A plain Tab does neither and only moves forward.
    ''' </summary>
    Private Sub AmsControlKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        Try
            If (e.Control = False AndAlso e.Alt = False) Then

                Select Case e.KeyCode
                    Case Keys.Tab
                        If e.Shift = True Then
                            mSavedField = Nothing
                            e.Handled = True
                            ScrnTabToPriorByTabIndex(DirectCast(sender, Control))
                        Else
                            ScrnTabToNextByTabIndex(DirectCast(sender, Control))
                        End If
                    Case Keys.Up
                        mSavedField = Nothing
                        e.Handled = True
                        ScrnTabToPriorByTabIndex(DirectCast(sender, Control))
                    Case Keys.Down
                        mSavedField = Nothing
                        e.Handled = True
                        ScrnTabToNextByTabIndex(DirectCast(sender, Control))
                End Select

            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AmsControlKeyDown.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' The entered control is recorded as the form's current active control. Nothing is recorded
    ''' while the screen loads or while the form is locking its controls.
    ''' </summary>
    Private Sub AmsControlEnter(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If mLoadingScreen = True Then Exit Sub
            If mAmsFormPropertyExtention.Form.LockingFormControls = False Then
                Dim crntControl As iDraderexBufferControl = DirectCast(sender, iDraderexBufferControl)
                mAmsFormPropertyExtention.Form.CrntActiveControl = crntControl
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AmsControlEnter.", ex)
        Finally
        End Try
    End Sub

    Private Sub AmsControlLeave(ByVal sender As Object, _
        ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' This is the KeyPress handler for text fields. A locked screen swallows the character. A
    ''' character owed to an earlier mapped plus key is discarded once. On a read-only textbox
    ''' without CutCopyPasteUndo, the character is forwarded to the next field instead of being
    ''' lost.
    ''' </summary>
    Private Sub AMSFieldKeyPress(ByVal crntField As Object, ByVal e As KeyPressEventArgs)

        Try
            If mTraceEnabled = True Then
                GarreFenDlg.LogMessage("In cClientForServerProcess:AmsFieldKeyPress")
            End If

            If mAmsFormPropertyExtention.ScreenIsLocked = True Then
                e.Handled = True
                Exit Sub
            End If

            ' The flag is cleared as soon as it is used, so only one KeyPress is discarded per
            ' mapped plus key.
            If mEatKeyPressed = True Then
                e.Handled = True
                mEatKeyPressed = False
                Exit Sub
            End If

            ' crntField is typed as Object, so draderexReadonly is resolved by late binding at run
            ' time. AndAlso ensures the TypeOf test passes before that member is read.
            If TypeOf crntField Is draderexTextBox AndAlso _
                    crntField.draderexReadonly = True AndAlso _
                    DirectCast(crntField, draderexTextBox).CutCopyPasteUndo = False Then
                ' The character is resent only when tabbing actually found a next field. It then
                ' arrives as a keystroke in the newly focused control.
                If Not ScrnTabToNextByTabIndex(DirectCast(crntField, Control)) Is Nothing Then

                    ' This is to handle problem where if a user typed a "paren"
                    ' then SendWait does not work for sending that to the screen.
                    ' See KB 306711 on Microsoft Site
                    Dim strCrntKeyChar As String = e.KeyChar
                    Select Case strCrntKeyChar
                        ' SendKeys treats these characters as commands, so each is wrapped in
                        ' braces to send it literally: "(" becomes "{(}" and "+" becomes "{+}".
                        Case "+", "^", "%", "~", "(", ")", "[", "]", "{", "}"
                            strCrntKeyChar = "{" & strCrntKeyChar & "}"
                    End Select

                    ' While a debugger is attached, the character is not resent, so it is dropped.
                    If System.Diagnostics.Debugger.IsAttached = False Then
                        SendKeys.Send(strCrntKeyChar)
                    End If
                End If
            End If
        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("An error occurred in AmsFieldKeyPress", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in AmsFieldKeyPress", ex, MenuOption)
            End If
        Finally
            If mTraceEnabled = True Then
                GarreFenDlg.LogMessage("Exit cClientForServerProcess:AmsFieldKeyPress")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Clearing the flag on KeyUp means that a key which never raised a KeyPress cannot leave the
    ''' flag set and swallow the next typed character.
    ''' </summary>
    Private Sub AmsFieldKeyUp(ByVal crntField As Object, ByVal e As KeyEventArgs)
        Try
            mEatKeyPressed = False

        Catch ex As Exception

            GarreFenDlg.ShowError("An error occurred in AmsFieldKeyUp.", ex)
        Finally

        End Try

    End Sub

    Private Sub AmsFieldMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try
            mSavedField = Nothing
            cUtils.UpdateLastUserActiveDateAndTime()
        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("An error ocurred in AmsFieldMouseUp", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error ocurred in AmsFieldMouseUp", ex, MenuOption)
            End If
        End Try
    End Sub

    Private Sub amsFieldMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Every click runs the auto full-screen check. Only when ShowKeyboardOnThisClickEvent is set
    ''' does the click also show the on-screen keyboard for an editable field or hide it for a
    ''' read-only one.
    ''' </summary>
    Private Sub amsFieldClick(ByVal Sender As Object, ByVal e As EventArgs)
        Dim crntField As iDraderexBufferControl

        If cUtils.ShowKeyboardOnThisClickEvent Then

            CheckAutoFullScreenState()

            crntField = DirectCast(Sender, iDraderexBufferControl)

            If ReadonlyOf(crntField) Then
                Me.HideKeyboard()
            Else
                Me.ShowKeyboard()
            End If
        Else
            CheckAutoFullScreenState()
        End If
    End Sub

    ''' <summary>
    ''' The property is read through an Object variable by late binding. When the image is marked
    ''' for auto-enter, a click sends an AutoEnter action for it to the server.
    ''' </summary>
    Private Sub amsImageClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim crntField As Object

        crntField = DirectCast(sender, AMSImage)
        If crntField.amsAutoEnterField Then
            BecauseOfUserAction_BuildMessageAndSendToServer(DirectCast(sender, iDraderexBufferControl), _
                iDraderexBufferControl.UserAction.AutoEnter)
        End If
    End Sub

    ''' <summary>
    ''' This works the same way for labels: a click on an auto-enter label sends an AutoEnter
    ''' action.
    ''' </summary>
    Private Sub amsLabelClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim crntField As Object

        crntField = DirectCast(sender, draderexLabel)
        If crntField.draderexAutoEnterField Then
            BecauseOfUserAction_BuildMessageAndSendToServer(DirectCast(sender, iDraderexBufferControl), _
                iDraderexBufferControl.UserAction.AutoEnter)
        End If
    End Sub


    ''' <summary>
    ''' A main form with no MDI parent and no border is treated as already full screen and left as
    ''' it is. Otherwise, when AutoFullScreen is on, the full-screen delegate is invoked on it.
    ''' </summary>
    Private Sub CheckAutoFullScreenState()
        If cUtils.AutoFullScreen Then
            If DirectCast(MainForm, Form).MdiParent Is Nothing AndAlso DirectCast(MainForm, Form).FormBorderStyle = Windows.Forms.FormBorderStyle.None Then

            Else
                TelvaRen.TelvaRenMDIChildForm.mFullScreenTheForm.Invoke(DirectCast(MainForm, TelvaRen.TelvaRenMDIChildForm))

            End If

        End If
    End Sub

    ''' <summary>
    ''' The same borderless, parentless test chooses which delegate to invoke: un-full-screen when
    ''' the form already matches, full screen otherwise.
    ''' </summary>
    Private Sub ToggleFullScreenMode(ByVal sender As Object, ByVal e As EventArgs)
        If DirectCast(MainForm, Form).MdiParent Is Nothing AndAlso DirectCast(MainForm, Form).FormBorderStyle = Windows.Forms.FormBorderStyle.None Then
            TelvaRen.TelvaRenMDIChildForm.mUnFullScreenTheForm.Invoke(DirectCast(MainForm, TelvaRen.TelvaRenMDIChildForm))
        Else
            TelvaRen.TelvaRenMDIChildForm.mFullScreenTheForm.Invoke(DirectCast(MainForm, TelvaRen.TelvaRenMDIChildForm))
        End If

    End Sub

    ''' <summary>
    ''' The keyboard is hidden only when it exists and is visible. In every other case, including
    ''' first use when mKeyboard is Nothing, it is shown.
    ''' </summary>
    Private Sub ToggleKeyboardVisibility(ByVal Sender As Object, ByVal e As EventArgs)
        CheckAutoFullScreenState()
        If mKeyboard IsNot Nothing AndAlso mKeyboard.Visible = True Then
            Me.HideKeyboard()
        Else
            Me.ShowKeyboard()
        End If


    End Sub

    ''' <summary>
    ''' The first call creates the keyboard, docks it to the bottom of MainForm and sets its height.
    ''' Later calls only unhide it. In both cases it is brought to the front and AmsResizePanel is
    ''' called for the active form.
    ''' </summary>
    Private Sub ShowKeyboard()
        If mKeyboard Is Nothing = True Then
            mKeyboard = New amsKeyboardControl
            mKeyboard.Dock = DockStyle.Bottom
            Dim x As Control = DirectCast(Me.MainForm, Control)
            x.Controls.Add(mKeyboard)
            SetKeyboardHeight()
        ElseIf mKeyboard.Visible = False Then
            mKeyboard.Visible = True

        End If

        mKeyboard.BringToFront()

        AmsResizePanel(Me.ActiveForm)

    End Sub


    ''' <summary>
    ''' The target for AutoEnter is chosen in this order: the event's textbox, then a field named
    ''' FKEY0, then the form's Enter function-key button, then FKEY0 cast to a button. If all of
    ''' these are missing, a function-key button with index 0 is built here and sent.
    ''' </summary>
    Private Sub AmsFieldAutoEnter(ByVal e As amsAutoEventArgs)
        Dim fkField As iDraderexBufferControl
        Dim fkButton As draderexButton

        Try
            If TraceEnabled = True Then
                GarreFenDlg.LogMessage("In ClientForServerProcessesser:AmsFieldAutoEnter")
            End If

            If Not e.TextBox Is Nothing Then
                BecauseOfUserAction_BuildMessageAndSendToServer(e.TextBox, _
                      iDraderexBufferControl.UserAction.AutoEnter)
                Exit Sub
            End If

            fkField = mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY0")
            If Not fkField Is Nothing Then
                BecauseOfUserAction_BuildMessageAndSendToServer(fkField, _
                      iDraderexBufferControl.UserAction.AutoEnter)
                Exit Sub
            End If

            fkButton = mAmsFormPropertyExtention.Form.GetFKeyButton(draderexButton.FKey.Enter)
            If fkButton Is Nothing Then
                Dim btnName As String = "FKEY0"
                fkButton = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName(btnName), draderexButton)
                If fkButton Is Nothing Then
                    ' This button is never added to a form. It is used only to carry an FKEY0
                    ' AutoEnter action to BecauseOfUserAction_BuildMessageAndSendToServer.
                    fkButton = New draderexButton
                    With fkButton
                        .draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey
                        .draderexFKeyIndex = 0
                        .draderexInBuffer = False
                        .draderexName = btnName
                        .draderexControlState = iDraderexBufferControl.buffCtlState.Y
                    End With
                End If
            End If

            BecauseOfUserAction_BuildMessageAndSendToServer(fkButton, _
                  iDraderexBufferControl.UserAction.AutoEnter)

        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("An error occurred in AmsFieldAutoEnter", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in AmsFieldAutoEnter", ex, MenuOption)
            End If
        Finally
            If TraceEnabled = True Then
                GarreFenDlg.LogMessage("Leave ClientForServerProcessesser:AmsFieldAutoEnter")
            End If
        End Try

    End Sub


    ''' <summary>
    ''' After an automatic tab, focus moves to the field that follows the event's textbox in
    ''' tab-index order.
    ''' </summary>
    Private Sub AmsFieldAutoTab(ByVal e As amsAutoEventArgs)
        Try
            If TraceEnabled = True Then
                GarreFenDlg.LogMessage("In ClientForServerProcessesser:AmsFieldAutoTab")
            End If
            ScrnTabToNextByTabIndex(e.TextBox)

        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("An error occurred in AmsFieldAutoTab", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in AmsFieldAutoTab", ex, MenuOption)
            End If
        Finally
            If TraceEnabled = True Then
                GarreFenDlg.LogMessage("Exit ClientForServerProcessesser:AmsFieldAutoTab")
            End If
        End Try

    End Sub

#End Region 'Methods

#Region "Fields"

#End Region 'Fields

End Class ' ClientForServerProcess

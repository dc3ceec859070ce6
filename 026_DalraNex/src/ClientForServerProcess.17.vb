' Handles the window events of a client form: entering, activating, resizing and clicking it, and
' the on-screen keyboard going inactive. Entering and activating record this instance and its menu
' option, file and screen names as current. Activating also tells type-ahead whether the form has
' keyable fields. Resizing and the keyboard going inactive both lead to AmsResizePanel, which
' works out the panel height left above an active keyboard and then calls the legacy or non-legacy
' resize routine. Every handler shown except the resize, keyboard and pass-through handlers
' reports errors through ShowError, adding the screen name when the extension exists.
Imports IMainInterface
Imports Draderex.Utils
Imports TelvaRen
Imports SoltaVel

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

    'Sets the currently active client form in the mainframe class.
    Private Sub AmsFormEnter(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Nothing is registered while closing or before the property extension is attached.
            If mClosing OrElse mAmsFormPropertyExtention Is Nothing Then
                Exit Sub
            End If
            mParent.CrntClientForServerProcess = Me
        Catch ex As Exception
            ' The extension may still be Nothing when the exception is thrown, so the screen name
            ' is passed only if it exists.
            If Not mAmsFormPropertyExtention Is Nothing Then
                ShowError("An error occurred entering a form.", ex, MenuOption,
                    mAmsFormPropertyExtention.ScreenName)
            Else
                ShowError("An error occurred entering a form.", ex, MenuOption)
            End If
        End Try
    End Sub

    Private Sub AmsFormActivate(sender As Object, e As EventArgs)
        Try
            If mClosing Then
                Exit Sub
            End If
            ' When we become active, set us as The Active client screen 
            ' and mainform
            cUtils.CrntMenuOpt = mMenuOption
            cUtils.CrntFormFileName = CrntFormFileInfo.ModName
            cUtils.CrntScreenName = mAmsFormPropertyExtention.ScreenName
            ' A bound of -1 means no keyable field, so this is True only when both the first and
            ' the last index are set.
            mTypeAhead.FormHasKeyableFields =
                mAmsFormPropertyExtention.FirstKeyableField > -1 AndAlso
                mAmsFormPropertyExtention.LastKeyableField > -1
        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                ShowError("An error occurred activating a screen.", ex, MenuOption,
                    mAmsFormPropertyExtention.ScreenName)
            Else
                ShowError("An error occurred activating a screen.", ex, MenuOption)
            End If
        End Try
    End Sub

    Private Sub AmsFormResize(sender As Object, e As EventArgs)
        ' If the screen is resized and the keyboard is active re-set its size.
        If Not mKeyboard Is Nothing AndAlso mKeyboard.KeyboardActive Then
            ' The keyboard height is recomputed first, so the panel resize below sees the new
            ' height.
            SetKeyboardHeight()
        End If
        ' The panel is resized even without a keyboard, so it keeps following the form's size.
        AmsResizePanel(CType(sender, TelvaRenMDIChildForm))
    End Sub

    Private Sub SetKeyboardHeight()
        Dim KbdHgt As Integer
        Dim FrmHgt As Integer

        KbdHgt = mKeyboard.Width * 0.33F
        'Not sure what mKeyboard.Width is the width if the form or the width of the keyboard.
        'It shouldn't matter since this algorithm should work in either case.
        FrmHgt = 0.5 * MainForm.ClientRectangle.Height
        If KbdHgt > FrmHgt Then
            KbdHgt = FrmHgt
        End If
        mKeyboard.Height = KbdHgt
    End Sub

    Private Sub AmsResizePanel(ByVal Frm As TelvaRenMDIChildForm)
        Dim BufferCtlAyHgt As Integer
        Dim DltaY As Integer = 0
        Dim FormPosOnScreen As Integer
        Dim KeyboardOverlap As Integer
        Dim MainFrmPosOnScreen As Integer
        Dim NewFormTop As Integer

        Try
            ' A minimized form has no usable client area to lay out.
            If mClosing OrElse (Frm Is Nothing OrElse
                    Frm.WindowState = FormWindowState.Minimized) Then
                Exit Sub
            End If
            If Not mKeyboard Is Nothing AndAlso mKeyboard.KeyboardActive Then
                ' This starts from the room above the keyboard inside the form's own client area.
                BufferCtlAyHgt = Frm.ClientRectangle.Height - mKeyboard.Height
                If Frm IsNot MainForm Then
                    MainFrmPosOnScreen =
                        MainForm.PointToScreen(New Point(0, MainForm.ClientRectangle.Bottom)).Y
                    FormPosOnScreen =
                        Frm.PointToScreen(New Point(0, Frm.ClientRectangle.Bottom)).Y
                    ' The keyboard sits at the main form's bottom, so the overlap is the keyboard
                    ' height minus the gap between the two bottoms. Example: keyboard 300, main
                    ' bottom at y 900, child bottom at y 700 gives a gap of 200 and an overlap of
                    ' 100, so the form moves up 100.
                    DltaY = MainFrmPosOnScreen - FormPosOnScreen
                    KeyboardOverlap = mKeyboard.Height - DltaY
                    If KeyboardOverlap > 0 Then
                        NewFormTop = Frm.Top - KeyboardOverlap
                        If NewFormTop < 0 Then
                            NewFormTop = 0
                        End If
                        Frm.Top = NewFormTop
                        If Frm.Top < 0 Then
                            Frm.Top = 0
                        End If
                        ' The bottom is measured again because clamping Top at 0 may have stopped
                        ' the form short of the full shift.
                        FormPosOnScreen =
                            Frm.PointToScreen(New Point(0, Frm.ClientRectangle.Bottom)).Y
                    End If
                    ' This adds back the gap still below the child form. In the example the child
                    ' bottom ends at 600, so the buffer is the child height minus 300 plus 300,
                    ' which is the whole child height.
                    BufferCtlAyHgt = BufferCtlAyHgt + (MainFrmPosOnScreen - FormPosOnScreen)
                End If
                ' A 10-pixel margin is kept, and a negative result is clamped to zero.
                BufferCtlAyHgt = BufferCtlAyHgt - 10
                If BufferCtlAyHgt < 0 Then
                    BufferCtlAyHgt = 0
                End If
            Else
                ' A value of -1 separates the no-keyboard case from a computed height of zero.
                BufferCtlAyHgt = -1
            End If

            ' The form's legacy flag picks which resize routine lays out the panel.
            If mAmsFormPropertyExtention.Form.draderexLegacy Then
                ScreenUtils.ScreenResizeLegacyFormPnl(Frm, BufferCtlAyHgt)
            Else
                ScreenUtils.ScrnResizeNonLegacyFormPnl(Frm, BufferCtlAyHgt)
            End If
        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                ShowError("An error occurred resizing a form.", ex, MenuOption,
                    mAmsFormPropertyExtention.ScreenName)
            Else
                ShowError("An error occurred resizing a form.", ex, MenuOption)
            End If
        End Try
    End Sub

    Private Sub SetCloseButtonState(ByVal sender As Object, ByVal e As EventArgs)
        SetCloseWindowButtonState()
    End Sub

    Private Sub SetCloseWindowButtonState()
        Dim EnableClose As Boolean
        Dim CloseKeyBtn As SoltaVel.draderexButton
        Dim FKeyBtn As System.Windows.Forms.Control

        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:SetCloseWindowButtonState")
            If Me.Closing Then
                Exit Sub
            End If
            ' A borderless form that is not an MDI child has no title bar, so there is no close
            ' box to update.
            If Not Me.MainForm Is Nothing AndAlso Me.MainForm.MdiParent Is Nothing And Me.MainForm.FormBorderStyle = FormBorderStyle.None Then
                Exit Sub
            End If
            EnableClose = False
            ' An FKEY8 field takes precedence; the panel's buttons are scanned only when it is
            ' absent.
            If Not Me.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName _
                                            ("FKEY8") Is Nothing Then
                CloseKeyBtn = Me.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName _
                                                            ("FKEY8")
                ' Close is enabled only when the text has at least four characters, its first four
                ' upper-cased are exactly EXIT, and the control state is not 2. For example, "Exit
                ' Menu" qualifies but "Quit" does not.
                If CloseKeyBtn.draderexTextBuffer Is Nothing OrElse
                        CloseKeyBtn.draderexTextBuffer.Length <= 3 OrElse
                        Not CloseKeyBtn.draderexTextBuffer.ToUpper.Substring(0, 4) Like "*EXIT*" OrElse
                        CloseKeyBtn.draderexControlState = 2 Then
                Else
                    EnableClose = True
                End If
            ElseIf Not Me.MainForm.PanelCtl Is Nothing Then
                ' The first button mapped to F8 decides, by being both enabled and visible.
                For Each FKeyBtn In Me.MainForm.PanelCtl.Controls
                    If TypeOf FKeyBtn Is draderexButton Then
                        If (CType(FKeyBtn, draderexButton).draderexFkeyMap = draderexButton.FKey.F8) Then
                            EnableClose = FKeyBtn.Enabled And FKeyBtn.Visible
                            Exit For
                        End If
                    End If
                Next
            End If
            ' If no FKEY8 field and no F8 button is found, closing stays disabled.
            Me.MainForm.AllowSystemMenuClose = EnableClose
            ' The event is raised on every pass, even when the state has not changed.
            RaiseEvent onFormCanCloseStateChanged(Me.MainForm)
        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                ShowError("Error setting close window button state", ex,
                    MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                ShowError("Error setting close window button state", ex)
            End If
        Finally
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:SetCloseWindowButtonState")
        End Try
    End Sub

    Private Sub amsFormClick(sender As Object, e As EventArgs)
        Dim frm As IMainInterface.draderexFormBase

        'The buffer X was clicked so we're active
        Try
            ' A click counts as user activity and also dismisses the keyboard.
            cUtils.UpdateLastUserActiveDateAndTime()
            HideKeyboard()
            CheckAutoFullScreenState()
            frm = CType(sender, IMainInterface.draderexFormBase)
            frm.PanelCtl.Focus()
            ' Focus stays where it is if it is already on a buffer control. Otherwise the
            ' remembered control is restored, or the first keyable field is used when none is
            ' remembered.
            If Not TypeOf frm.ActiveControl Is SoltaVel.iDraderexBufferControl Then
                If mAmsFormPropertyExtention.Form.CrntActiveControl Is Nothing Then
                    ScrnGotoFirstKeyableField()
                Else
                    DirectCast(mAmsFormPropertyExtention.Form.CrntActiveControl, Control).Select()
                End If
            End If
        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                ShowError("An error occurred in AmsFormClick", ex, MenuOption,
                    mAmsFormPropertyExtention.ScreenName)
            Else
                ShowError("An error occurred in AmsFormClick", ex, MenuOption)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This event handler reuses the click path's keyboard hiding and full-screen check.
    ''' </summary>
    Private Sub HideKeyboardBecauseOfClick(ByVal sender As Object, ByVal e As EventArgs)
        HideKeyboard()
        CheckAutoFullScreenState()
    End Sub

    Private Sub HideKeyboard()
        If Not mKeyboard Is Nothing AndAlso mKeyboard.KeyboardActive Then
            mKeyboard.HideKeyboard()
        End If
    End Sub

    Private Sub mKeyboard_KeyboardBecomingInactive() Handles mKeyboard.KeyboardBecomingInactive
        ' The panel is laid out again for the active form when the keyboard goes away;
        ' AmsResizePanel returns early if that form is Nothing.
        AmsResizePanel(ActiveForm)
    End Sub

End Class

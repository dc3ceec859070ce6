Imports System.IO
Imports System.Text
Imports Draderex.Utils

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region "Private Fields"

    'We raise this event when the control can be closed.
#End Region

#Region "private Methods"
    ''' <summary>
    ''' Moves focus forward from field to the next control that IsBufferControlValid accepts. If
    ''' none is found, it wraps to positions 0 through field's own position. If neither pass finds a
    ''' control, focus stays where it was.
    ''' </summary>
    Private Sub SetNextAccessibleFieldFocus(ByVal field As SoltaVel.iDraderexBufferControl)
        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:SetNextAccessibleFieldFocus")
            'Set focus to the next field position that is not readonly and is not invisible.
            'If we cant find a position greater than the exiting position then look from position 0 to the current position.
            Dim pnlCtl As SoltaVel.draderexPanel
            ' pnlCtl is only used as a gate. When it is Nothing, the forward pass is skipped and
            ' only the wrap-around pass runs.
            pnlCtl = DirectCast(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl
            If Not pnlCtl Is Nothing Then
                Dim cnt As Integer
                Dim grid As SoltaVel.draderexGrid
                For cnt = field.draderexFieldPosition + 1 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                    ' The list index alone is not relied on. The control's own amsFieldPosition
                    ' must also be greater than the current field's.
                    If IsBufferControlValid(DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt)) And DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt).draderexFieldPosition > field.draderexFieldPosition Then
                        If (Not TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt) Is SoltaVel.draderexGrid) Then
                            DirectCast(DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt), System.Windows.Forms.Control).Focus()
                            Exit Sub
                        Else
                            If TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt) Is SoltaVel.draderexGrid Then
                                grid = DirectCast(DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt), SoltaVel.draderexGrid)
                                grid.Focus()
                                ' A grid with a valid selection below row 0 keeps that row.
                                ' Otherwise it goes to the first data row and first data column. A
                                ' grid with no data rows still gets Focus, but the scan goes on to
                                ' later positions.
                                If grid.Selection.IsValid And grid.Selection.r1 > 0 Then
                                    grid.Row = grid.Selection.r1
                                    Exit Sub
                                Else
                                    If grid.Rows.Count > grid.Rows.Fixed Then
                                        grid.Row = grid.Rows.Fixed
                                        grid.Col = grid.Cols.Fixed
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next cnt
            End If
            ' The wrap-around pass includes the current field itself. It checks only amsReadonly,
            ' not Enabled, Visible or keyable screens as IsBufferControlValid does.
            For cnt As Integer = 0 To field.draderexFieldPosition
                If Not ReadonlyOf(DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt)) Then
                    If Not TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt) Is SoltaVel.draderexGrid Then
                        DirectCast(DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt), System.Windows.Forms.Control).Focus()
                        Exit For
                    Else
                        If TypeOf DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt) Is SoltaVel.draderexGrid Then
                            Dim Agrid As SoltaVel.draderexGrid = DirectCast(DraderexFormPropertyExtention.FieldAndGridsByPosition(cnt), SoltaVel.draderexGrid)
                            Agrid.Focus()
                            ' Unlike the forward pass, this does not require r1 to be greater than
                            ' 0, and it leaves the column unchanged.
                            If Agrid.Selection.IsValid Then
                                Agrid.Row = Agrid.Selection.r1
                                Exit For
                            Else
                                If Agrid.Rows.Count > Agrid.Rows.Fixed Then
                                    Agrid.Row = Agrid.Rows.Fixed
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            If Not DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error setting next accessible field focus", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting next accessible field focus", ex)
            End If
        Finally
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:SetNextAccessibleFieldFocus")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the focused control. Returns Nothing when FirstKeyableField is -1, when no legacy
    ''' panel control matches, or when an exception is shown.
    ''' </summary>
    Private Function ScrnGotoFirstKeyableField() As SoltaVel.iDraderexBufferControl

        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:ScrnGotoFirstKeyableField")
            'Gets the lowest tab position that is keyable on this screen and moves the focus to it.

            If DraderexFormPropertyExtention.FirstKeyableField = -1 Then
                Return Nothing
            End If

            Dim Form As IMainInterface.draderexFormBase = DraderexFormPropertyExtention.Form
            ' Legacy forms match FirstKeyableField against amsFieldPosition of in-buffer panel
            ' controls. Other forms use it as the key into FieldsAndGridsByTabIndex.
            If DirectCast(Form, TelvaRen.TelvaRenMDIChildForm).draderexLegacy Then

                Dim pnlCtl As SoltaVel.draderexPanel
                pnlCtl = DirectCast(Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl
                For Each e As System.Windows.Forms.Control In pnlCtl.Controls
                    If TypeOf e Is SoltaVel.iDraderexBufferControl Then
                        Dim ctl As SoltaVel.iDraderexBufferControl = DirectCast(e, SoltaVel.iDraderexBufferControl)
                        If ctl.draderexInBuffer Then
                            If ctl.draderexFieldPosition = DraderexFormPropertyExtention.FirstKeyableField Then
                                e.Focus()
                                ' Puts the caret at the start of the text.
                                If TypeOf ctl Is SoltaVel.draderexTextBox Then
                                    DirectCast(ctl, SoltaVel.draderexTextBox).SelectionStart = 0
                                End If
                                Return ctl
                            End If
                        End If
                    End If
                Next
            Else
                Dim acntrl As SoltaVel.iDraderexBufferControl = DirectCast(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex(DraderexFormPropertyExtention.FirstKeyableField), SoltaVel.iDraderexBufferControl)
                Dim ctrl As System.Windows.Forms.Control = DirectCast(acntrl, System.Windows.Forms.Control)

                ctrl.Focus()
                If TypeOf acntrl Is SoltaVel.draderexTextBox Then
                    DirectCast(acntrl, SoltaVel.draderexTextBox).SelectionStart = 0
                ElseIf TypeOf acntrl Is SoltaVel.DRADEREXChoice Then
                    DirectCast(acntrl, SoltaVel.DRADEREXChoice).SetFocusToSelected()
                End If
                Return acntrl
            End If

        Catch ex As Exception
            If Not DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error goto first keyable field", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error goto first keyable field", ex)
            End If
        Finally
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:ScrnGotoFirstKeyableField")
        End Try

    End Function

    ''' <summary>
    ''' Same lookup as ScrnGotoFirstKeyableField, but for LastKeyableField. The -1 check is made
    ''' only in the non-legacy branch.
    ''' </summary>
    Private Function ScrnGotoLastKeyableField() As SoltaVel.iDraderexBufferControl

        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:ScrnGotoLastKeyableField")

            If DirectCast(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).draderexLegacy Then
                Dim pnlCtl As SoltaVel.draderexPanel = DirectCast(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl
                For Each e As System.Windows.Forms.Control In pnlCtl.Controls
                    If TypeOf e Is SoltaVel.iDraderexBufferControl Then
                        Dim ctl As SoltaVel.iDraderexBufferControl = DirectCast(e, SoltaVel.iDraderexBufferControl)
                        If ctl.draderexInBuffer Then
                            If ctl.draderexFieldPosition = DraderexFormPropertyExtention.LastKeyableField Then
                                e.Focus()
                                Return ctl
                            End If
                        End If
                    End If
                Next
            Else
                If DraderexFormPropertyExtention.LastKeyableField = -1 Then
                    Return Nothing
                End If
                Dim acntrl As SoltaVel.iDraderexBufferControl = DirectCast(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex(DraderexFormPropertyExtention.LastKeyableField), SoltaVel.iDraderexBufferControl)

                ' Focus must come before SetFocusToSelected so the selected choice item receives
                ' focus within a focused control.
                If TypeOf acntrl Is SoltaVel.DRADEREXChoice Then
                    DirectCast(acntrl, System.Windows.Forms.Control).Focus()
                    DirectCast(acntrl, SoltaVel.DRADEREXChoice).SetFocusToSelected()
                Else
                    DirectCast(acntrl, System.Windows.Forms.Control).Focus()
                End If
                Return acntrl
            End If

        Catch ex As Exception
            If Not DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error goto last keyable field", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error goto last keyable field", ex)
            End If
        Finally
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:ScrnGotoLastKeyableField")
        End Try
    End Function

    ''' <summary>
    ''' True only for enabled, visible controls. A grid also needs mServerHasEnabledGrid, must not
    ''' be read-only, and must have at least one row beyond the fixed rows. Any other control must
    ''' not be read-only and must list this screen in amsKeyableScreens. Nothing, any failed check,
    ''' or an exception returns False.
    ''' </summary>
    Private Function IsBufferControlValid(buffCtl As SoltaVel.iDraderexBufferControl) As Boolean
        Try
            Dim myGrid As SoltaVel.draderexGrid
            If buffCtl Is Nothing Then
                Return False
            End If
            If DirectCast(buffCtl, System.Windows.Forms.Control).Enabled AndAlso DirectCast(buffCtl, System.Windows.Forms.Control).Visible Then
                If TypeOf buffCtl Is SoltaVel.draderexGrid Then
                    myGrid = DirectCast(buffCtl, SoltaVel.draderexGrid)
                    If myGrid.mServerHasEnabledGrid And Not myGrid.draderexReadonly Then
                        If myGrid.Rows.Count > myGrid.Rows.Fixed Then
                            Return True
                        End If
                    End If
                Else
                    If Not buffCtl.draderexKeyableScreens Is Nothing Then
                        ' This is a case-insensitive substring test. For example, screen "AB"
                        ' matches an amsKeyableScreens value of "XABY".
                        If (Not ReadonlyOf(buffCtl)) And buffCtl.draderexKeyableScreens.ToUpper().Contains(DraderexFormPropertyExtention.ScreenName.ToUpper()) Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in IsBuffControlValid.", ex)
        End Try
    End Function

    'Point of entry for user action
    Private Sub BecauseOfUserAction_BuildMessageAndSendToServer(ByVal bufferCtl As SoltaVel.iDraderexBufferControl, ByVal ua As SoltaVel.iDraderexBufferControl.UserAction)

        Try
            Dim ctlState As SoltaVel.iDraderexBufferControl.buffCtlState, ctlName As String
            Dim msgOrigin As String, ctrl As System.Windows.Forms.Control
            Dim gridsEn As GridsEnabled
            Dim curActiveButtonNum As Integer
            Dim retAndRetEx As System.Text.StringBuilder
            Dim mySt As System.Diagnostics.StackTrace
            Dim thisFrame As System.Diagnostics.StackFrame
            Dim filename As String, source As String
            Dim frameIndex As Integer

            source = ""
            ' Frame 0 is this method. Frames 1 to 4 are its callers, giving at most four
            ' "file:method:line" entries joined by "; ". Frames without file information are left
            ' out.
            mySt = New System.Diagnostics.StackTrace(True)
            'We wont include the initial stack frames. These are the ones that send value, need rows, press PF3 etc.
            For frameIndex = 1 To mySt.FrameCount - 1
                If frameIndex > 4 Then Exit For
                thisFrame = mySt.GetFrame(frameIndex)
                filename = thisFrame.GetFileName()
                If Not filename Is Nothing Then
                    If source.Length > 0 Then
                        source &= "; "
                    End If
                    'frames:1=BecauseOfUserActionBuildMessageAndSendToServer; 2=sendToServerTrace; 3=ValueChanged; 4=DoBufferControlVisibleChanged; 5 = screenhandlerTrace
                    source &= Path.GetFileNameWithoutExtension(filename) & _
                              ":" & thisFrame.GetMethod.Name & ":" & _
                              CStr(thisFrame.GetFileLineNumber())
                End If
            Next frameIndex

            ' This is the re-entrancy gate. A send already in progress blocks every control except
            ' a progress bar.
            If Not mControlThatCausedSendToServer Is Nothing Then
                If Not TypeOf bufferCtl Is SoltaVel.draderexProgressBar Then
                    Exit Sub
                End If
            End If

            If bufferCtl Is Nothing Then
                msgOrigin = "Control is nothing"
            Else
                msgOrigin = "Ctl Name=" & bufferCtl.draderexName & "; " & bufferCtl.ToString()
            End If

            GarreFenDlg.LogMessage("In ClientForServerProcess:BecauseOfUserActionBuildMessageAndSendToServer. " & msgOrigin & "; " & source)

            'Whatever the action. If a keyboard is present then we are in that mode so get rid of it.
            HideKeyboard()

            ' This check comes before the Nothing check, so a closing app exits quietly even
            ' without a control.
            If cUtils.AppIsClosing OrElse Me.Closing Then
                Exit Sub
            End If

            ' This is thrown only after logging, so the log still records "Control is nothing".
            If bufferCtl Is Nothing Then
                Throw New ScrnHndlrExceptions.ControlNotFound("BufferCtl is missing!")
            End If

            'If the progress bar was canceled just send a cancel message to the server and exit the sub. Since we have already gotten
            'a cancel message from the user we now do not want to process any text changes on the bufferCtl becuase this will reset
            'its text value and the user may select to continue processing the job when prompted.
            If TypeOf bufferCtl Is SoltaVel.draderexProgressBar Then
                Dim prg As SoltaVel.draderexProgressBar = DirectCast(bufferCtl, SoltaVel.draderexProgressBar)
                If Not prg.Visible Then Exit Sub
                If prg.Cancelled Then
                    mProgressBarCancelled = True
                    Dim convOut As New ByteConvOut
                    ' The cancel is sent directly to the channel. No round trip is recorded and
                    ' the screen buffer is not built.
                    SendBytesToChannel(convOut.ProcessBytes("CancelProgRet", "N"))
                    Exit Sub
                End If
            End If

            'If the sort on a grid is in progress we can ignore any other control changes
            If TypeOf bufferCtl Is SoltaVel.draderexGrid Then
                Dim changedGrid As SoltaVel.draderexGrid = DirectCast(bufferCtl, SoltaVel.draderexGrid)
                If changedGrid.RowSel < changedGrid.Rows.Fixed Then Exit Sub
            End If

            ' This and the Populating check exit before mControlThatCausedSendToServer is set, so
            ' they do not block later actions.
            If DraderexFormPropertyExtention.ScreenIsLocked Then
                Exit Sub
            End If

            'If bufferCtl is in the process of being populated by the programmer then don't send this change to the server.
            If bufferCtl.draderexControlState = BufferControlStates.Populating Then Exit Sub

            'If we are doing a number of controls on a go then return after each control is doing. DoingRoundTrip
            'allows the app to stop while a round trip is in process. This will prevent users from hitting keys before the current
            'message can get processed.  This is actually a quick fix to prevent an app error in the grocery form while pf3, pf3,
            'pf3... are hit.  Within a few seconds several PF3s had been sent to the server without the reply. If a PF3 is sent while
            'the app is still sending the message from the previous PF3 the app will crash.
            mControlThatCausedSendToServer = bufferCtl

            'Notify the scrn handler code that processing of the screen buffer has begun.
            If Not MainForm.FormClosing Then
                ' The system menu close stays disabled from here on. onFormCanCloseStateChanged is
                ' not raised while the form is snapped out.
                DirectCast(MainForm, TelvaRen.TelvaRenMDIChildForm).AllowSystemMenuClose = False
                If Not mSnappedOut Then
                    RaiseEvent onFormCanCloseStateChanged(MainForm)
                End If
            End If

            ' A button with amsFKeyIndex 0 or amsFkeyMap 0 counts as Regular, so it goes through
            ' client-side field validation below.
            If TypeOf bufferCtl Is SoltaVel.draderexButton Then
                If DirectCast(bufferCtl, SoltaVel.draderexButton).draderexFKeyIndex = 0 OrElse DirectCast(bufferCtl, SoltaVel.draderexButton).draderexFkeyMap = 0 Then
                    ctlState = SoltaVel.iDraderexBufferControl.buffCtlState.G
                Else
                    ctlState = bufferCtl.draderexControlState
                End If
            ElseIf TypeOf bufferCtl Is SoltaVel.amsServerLookup Then
                ctlState = SoltaVel.iDraderexBufferControl.buffCtlState.Y
            Else
                ctlState = bufferCtl.draderexControlState
            End If

            'Get the active control on the screen and the screen number so we can keep track of it.
            ctlName = Me.DraderexFormPropertyExtention.ScreenName
            ctrl = DirectCast(ActiveForm, System.Windows.Forms.ContainerControl).ActiveControl
            If Not MainForm Is Nothing AndAlso Not ctrl Is Nothing Then
                If TypeOf ctrl Is SoltaVel.iDraderexBufferControl Then
                    If TypeOf ctrl Is SoltaVel.draderexGrid Then
                        Dim agrid As SoltaVel.draderexGrid = CType(ctrl, SoltaVel.draderexGrid)
                        If agrid.Col <> -1 Then
                            If TypeOf DirectCast(agrid.Cols(agrid.Col), C1.Win.C1FlexGrid.RowCol).UserData Is SoltaVel.DraderexGridColumn Then
                                curActiveButtonNum = DirectCast(DirectCast(agrid.Cols(agrid.Col), C1.Win.C1FlexGrid.RowCol).UserData, SoltaVel.DraderexGridColumn).draderexNumber
                            End If
                        End If
                    Else
                        If Not DraderexFormPropertyExtention.Form.CrntActiveControl Is Nothing Then
                            curActiveButtonNum = DirectCast(DraderexFormPropertyExtention.Form.CrntActiveControl, SoltaVel.iDraderexControl).draderexNumber
                        Else
                            curActiveButtonNum = DirectCast(ctrl, SoltaVel.iDraderexBufferControl).draderexNumber
                        End If
                    End If
                    ' CrntActiveControl remembers the focused field only when this is not a job,
                    ' the name is not FKEY0 (any case) and the control is not a button. A focused
                    ' button leaves it unchanged. The other cases clear it.
                    If Not IsJob AndAlso Not bufferCtl.draderexName Is Nothing AndAlso bufferCtl.draderexName.ToUpper() <> "FKEY0" Then
                        If Not TypeOf ctrl Is SoltaVel.draderexButton Then
                            DraderexFormPropertyExtention.Form.CrntActiveControl = DirectCast(ctrl, SoltaVel.iDraderexBufferControl)
                        End If
                    Else
                        DraderexFormPropertyExtention.Form.CrntActiveControl = Nothing
                    End If
                Else
                    If Not TypeOf ctrl.Parent Is SoltaVel.iDraderexBufferControl Then
                        ' The Tag of mbtnDefaultAssistor holds the buffer control it stands for,
                        ' and the number and name are taken from that control.
                        If Not ctrl Is Nothing AndAlso ctrl.Name = "mbtnDefaultAssistor" Then
                            curActiveButtonNum = DirectCast(ctrl.Tag, SoltaVel.iDraderexBufferControl).draderexNumber
                            ctlName = DirectCast(ctrl.Tag, SoltaVel.iDraderexBufferControl).draderexName
                        Else
                            DraderexFormPropertyExtention.Form.CrntActiveControl = Nothing
                            curActiveButtonNum = 0
                            ctlName = ""
                        End If
                    Else
                        ' The focused control is a child of a buffer control, so the parent's
                        ' number and name are reported. For a grid, these come from the current
                        ' column's AmsGridColumn.
                        If TypeOf ctrl.Parent Is SoltaVel.draderexGrid Then
                            Dim agrid As SoltaVel.draderexGrid = CType(ctrl.Parent, SoltaVel.draderexGrid)
                            If agrid.Col <> -1 Then
                                If TypeOf DirectCast(agrid.Cols(agrid.Col), C1.Win.C1FlexGrid.RowCol).UserData Is SoltaVel.DraderexGridColumn Then
                                    curActiveButtonNum = DirectCast(DirectCast(agrid.Cols(agrid.Col), C1.Win.C1FlexGrid.RowCol).UserData, SoltaVel.DraderexGridColumn).draderexNumber
                                    ctlName = agrid.draderexName
                                End If
                            End If
                        Else
                            curActiveButtonNum = DirectCast(ctrl.Parent, SoltaVel.iDraderexBufferControl).draderexNumber
                            ctlName = DirectCast(ctrl.Parent, SoltaVel.iDraderexBufferControl).draderexName
                        End If
                    End If
                End If
            Else
                DraderexFormPropertyExtention.Form.CrntActiveControl = Nothing
                curActiveButtonNum = 0
                ctlName = ""
            End If

            'Do this now, all the gridsEn info has been collected.
            Me.ClearErrors()

            'If the control needing to be processed is not a function button then we first check it for invalid entries client side.
            If ctlState = SoltaVel.iDraderexBufferControl.buffCtlState.G Then
                ' A validation failure releases the re-entrancy gate so the user can correct the
                ' field and retry. mDoingRoundTrip has not been set yet.
                FieldEditRulesHandler.ValidateFields()
                If FieldEditRulesHandler.FieldRulesError Then
                    mControlThatCausedSendToServer = Nothing
                    Exit Sub
                End If
            End If

            ' This is set only after validation has passed. The Catch resets it.
            mDoingRoundTrip = True

            'Collect grid information so we can send the rows enabled and selected that need to be returned after the screen 
            'buffer is sent.
            gridsEn = New GridsEnabled()

            ' Grid row info is skipped when mBlockNeedRows is set, unless the main form's Tag is
            ' SYVMOVIEW in any case.
            If Not mBlockNeedRows OrElse DirectCast(mMainForm, System.Windows.Forms.Control).Tag.ToUpper = "SYVMOVIEW" Then
                CollectInfoOnEnabledGridsThatHaveARowSelected(gridsEn)
            End If

            ' The queue is started before the buffer is built. If anything later throws, the Catch
            ' stops it.
            TypeAhead.StartQueue()  'start the queue here so all prompt/text will be lined up.
            TypeAhead.LogMessageToFile("ProcessBufferControl")

            'Start accumulating the screen buffer
            retAndRetEx = BuildFirstPartOfScreenRetWithFieldByFieldInfo()

            ' Throwing here routes to the Catch, which resets the round-trip state.
            If retAndRetEx Is Nothing Then
                Throw New Exception("There was a problem building the Screen Buffer.")
            Else
                ' Message layout after the field info: RS, NUL, action code, NUL, active number,
                ' NUL, control name, NUL, grid count, NUL, user action name. For example, a server
                ' lookup clicked with active number 7, name LOOKUP1 and no grids ends "0 NUL 7 NUL
                ' LOOKUP1 NUL 0 NUL GotThePointingDeviceClick".
                retAndRetEx.Append(ROW_SEP & ChrW(0))
            End If

            ' Control types not listed append no action code, which leaves that field empty
            ' between two NULs.
            Select Case True
                Case TypeOf bufferCtl Is SoltaVel.draderexButton
                    Dim btn As SoltaVel.draderexButton = DirectCast(bufferCtl, SoltaVel.draderexButton)
                    ' A non-F13 button sends the numeric value of its FKey. F13 sends amsFKeyIndex
                    ' instead, with -1 sent as "0".
                    If Not btn.draderexFkeyMap = SoltaVel.draderexButton.FKey.None Then   'F13 on any button means process buffer.
                        retAndRetEx.Append(CInt(btn.draderexFkeyMap))
                    Else
                        If btn.draderexFKeyIndex = -1 Then
                            retAndRetEx.Append("0")
                        Else
                            retAndRetEx.Append(btn.draderexFKeyIndex)
                        End If
                    End If
                Case TypeOf bufferCtl Is SoltaVel.draderexGrid
                    Dim grd As SoltaVel.draderexGrid = DirectCast(bufferCtl, SoltaVel.draderexGrid)
                    ' For a grid, this overrides the active number found above. A fixed column, or
                    ' a column without AmsGridColumn UserData, sends 0. The action code "0" is
                    ' added only in the Regular state.
                    If grd.Col < grd.Cols.Fixed OrElse DirectCast(CType(grd.Cols(grd.Col), C1.Win.C1FlexGrid.RowCol).UserData, SoltaVel.DraderexGridColumn) Is Nothing Then
                        curActiveButtonNum = 0
                    Else
                        curActiveButtonNum = DirectCast(CType(grd.Cols(grd.Col), C1.Win.C1FlexGrid.RowCol).UserData, SoltaVel.DraderexGridColumn).draderexNumber
                    End If
                    If ctlState = SoltaVel.iDraderexBufferControl.buffCtlState.G Then
                        retAndRetEx.Append("0")
                    End If
                Case TypeOf bufferCtl Is SoltaVel.amsServerLookup
                    ' A pointing-device click sends action code 0, and every other action sends
                    ' 12.
                    If ua = SoltaVel.iDraderexBufferControl.UserAction.SnglClick Then
                        retAndRetEx.Append("0")
                    Else
                        retAndRetEx.Append("12")    'Represents normal processing of buffer.
                    End If
                Case TypeOf bufferCtl Is SoltaVel.draderexTextBox, _
                     TypeOf bufferCtl Is SoltaVel.draderexDropDown, _
                     TypeOf bufferCtl Is SoltaVel.draderexProgressBar, _
                     TypeOf bufferCtl Is SoltaVel.DRADEREXChoice, _
                     TypeOf bufferCtl Is SoltaVel.amsCheckbox, _
                     TypeOf bufferCtl Is SoltaVel.draderexTabEx
                    retAndRetEx.Append("0")
                    'All other buffer controls use the active control to tell bsi processing to give local majic, btn change, or keyable
                    'etc. some cases require that we set the active button, some cases not so in the above cases only we set the active
                    'button number to 0.
            End Select

            ' ua is sent by its enum name, so renaming a UserAction member changes what the server
            ' receives.
            retAndRetEx.Append(ChrW(0) & _
                               CStr(curActiveButtonNum) & _
                               ChrW(0) & _
                               DirectCast(bufferCtl, SoltaVel.iDraderexControl).draderexName & _
                               ChrW(0) & _
                               CStr(gridsEn.Count) & _
                               ChrW(0) & _
                               ua.ToString)

            ' Clearing first keeps leftover bytes from an earlier message out of this send.
            ClearByteBuffer()
            ConvertCmdStringToBytesThenAccumulateBytesToSendLater(retAndRetEx.ToString(), "N")

            'Indicate that we are processing the screen.
            DraderexFormPropertyExtention.ScreenProcessed = True

            'Clear the content changed flags in all the controls
            Me.ClearFieldChangedFlags()

            'This code allows svr to send certain grid infor on every roundtrip. The Syymview form uses this. 
            'if we are not using syvmoview (mblockneedrows = 0 then we just set all grids re their selected and enabled state.
            'This can be changed must easier by setting the flag that says whether grid enabled and grid selected through with every roundtrip or just
            'when the need for a grid are can be decided during hookupgridstoserver.
            If gridsEn.Count > 0 Then
                ' Grid data is added to the same byte buffer after the main message, so one flush
                ' sends both.
                Me.SendGridRetAndGridRetEx(DirectCast(bufferCtl, System.Windows.Forms.Control), gridsEn)
            End If

            Me.FlushBufferToChannel()

            'Allow scrn mgr to lock all the fields.
            Me.LockOrUnlockFormsControls(ClientForServerProcess.LockScreen.LockTheFields)

            retAndRetEx = Nothing

        Catch ex As Exception
            ' Resetting both flags here keeps one failed send from blocking every later user
            ' action.
            mDoingRoundTrip = False
            mControlThatCausedSendToServer = Nothing
            Me.TypeAhead.StopQueue(False, cUtils.MdiMainForm.Handle, Nothing)
            If Not DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error processing buffer control", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error processing buffer control", ex, MenuOption)
            End If
        Finally
            GarreFenDlg.LogMessage("Exiting ClientForServerProcess:BecauseOfUserActionBuildMessageAndSendToServer")
        End Try
    End Sub

#End Region

End Class

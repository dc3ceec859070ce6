' Loads or reuses the screen that a server's SelectForm command names, then prepares it for input.
' It also holds the helpers for the cache lookup, form event wiring and per-screen initialization.
' ProcessServersSelectFormCommand first resolves the screen's parent form. It then asks
' IsFormLoaded for a cached form, matched by upper-cased name; if there is none, it builds the
' form from its form file, wires the events of the panel's controls and adds the form to that form
' file's cache. Both paths end in InitializeForm, which binds the edit-rules handler, collects the
' fields, clears errors and locks the fields. Errors go to the server with the menu option, token
' and port; load failures also end the process through TerminateThisClientForServerProcess.
#Region " Imports "

Imports System.IO

Imports MileVan
Imports IMainInterface
Imports TelvaRen
Imports SoltaVel
Imports C1.Win.C1FlexGrid

Imports DalreLix
Imports Draderex.Utils
Imports ScrnHndlrEvents
Imports ScrnHndlrExceptions
#End Region

Partial Public NotInheritable Class ClientForServerProcess : Implements IDisposable

#Region " Generated Variable for the process"
    ' These variables are set for each cltfsrv created.

    ' ********************************************************************************
    ' Token of AMS Agent
    ' ********************************************************************************

#End Region


#Region " Form Level Variables "


    ' ********************************************************************************
    ' Menu Option that ClientForServerProcess is created for.
    ' ********************************************************************************

    ' ********************************************************************************
    ' PortNumber on which the communication for ClientForServerProcess will happen
    ' ********************************************************************************

#End Region

    ''' <summary>
    ''' Handles a SelectForm command. pCommandParams(1) is the screen name, and a pCommandParams(2)
    ''' of "Y" forces the form into modal mode. For example, {cmd, "JOBSCREEN", "Y"} loads or reuses
    ''' JOBSCREEN as a modal form. mbSelectFormFailed reads True after any early exit and is cleared
    ''' only after a complete success.
    ''' </summary>
    Private Sub ProcessServersSelectFormCommand(ByVal pCommandParams() As Object)
        Dim myMessage As New ByteConvOut
        Dim strFormFileName As String
        Dim crntFormName As String
        Dim strParentForm As String
        Dim strScreenName As String = ""

        crntFormName = ""

        Try
            GarreFenDlg.LogMessage("SelectForm " & crntFormName & ", Port " & PortNumber)
            ' Set before any work, so that every Exit Sub and every exception path leaves it True.
            mbSelectFormFailed = True

            myMessage.TraceEnabled = mTraceEnabled

            ' Missing parameters leave the screen name empty and the modal flag False rather than
            ' failing here.
            If pCommandParams.Length > 1 Then crntFormName = CType(pCommandParams(1), String)
            mStackModalOnModalFlag = False
            If pCommandParams.Length > 2 Then
                mStackModalOnModalFlag = pCommandParams(2) = "Y"
            End If

            'Set the menu option
            cUtils.CrntMenuOpt = mMenuOption
            ' cUtils is given the menu option, form file name and screen name before the null
            ' check, so the shared state describes this request even when the form file is absent,
            ' when the name reads "Missing".
            If oCrntFormFileInfo Is Nothing Then
                cUtils.CrntFormFileName = "Missing"
            Else
                cUtils.CrntFormFileName = oCrntFormFileInfo.ModName
            End If

            cUtils.CrntScreenName = crntFormName

            ' Goes to the outer handler, which sends the error to the server and terminates the
            ' process.
            If oCrntFormFileInfo Is Nothing Then Throw New ScrnHndlrExceptions.FormNotFound
            strFormFileName = "None!"
            If Not oCrntFormFileInfo Is Nothing Then strFormFileName = oCrntFormFileInfo.ModName

            Try
                ' ParentScreen is set only after the lookup succeeds, so the catch chooses its
                ' message by whether it is still Nothing. Screens are keyed by upper-cased name,
                ' and an unknown name lands in the catch.
                mAmsFormPropertyExtention.ParentScreen = Nothing
                oFormFileInfo = oCrntFormFileInfo
                strParentForm = oFormFileInfo.mScreens.Item(crntFormName.ToUpper).ParentFormName
                mAmsFormPropertyExtention.ParentScreen = strParentForm
            Catch InnerEx As Exception
                If mAmsFormPropertyExtention.ParentScreen Is Nothing Then
                    SendErrorToServer("Screen", "Couldn't find Screen or ParentForm " & crntFormName & " for formfile '" & strFormFileName & "' in SelectForm - " & InnerEx.Message, mMenuOption & FIELD_SEP & mToken & FIELD_SEP & mPortNumber)
                Else
                    SendErrorToServer("Screen", "Couldn't find Screen " & crntFormName & " for formfile " & strFormFileName & " or ParentForm " & strParentForm & " in SelectForm - " & InnerEx.Message, mMenuOption & FIELD_SEP & mToken & FIELD_SEP & mPortNumber)
                End If
                ' Exits after reporting without terminating, so the process stays alive with
                ' mbSelectFormFailed still True.
                Exit Sub
            End Try

            ' A child screen shares its parent's form. strScreenName chooses which form is cached
            ' or loaded, while crntFormName stays the logical screen. For example, screen DETAIL
            ' with parent MAIN loads or reuses form MAIN, and records ScreenName DETAIL with
            ' ParentScreen MAIN.
            If strParentForm Is Nothing Then
                strScreenName = crntFormName
            Else
                strScreenName = strParentForm
            End If

            ' Reuse path: a form with this name is already in the form file's cache.
            If Not IsFormLoaded(oFormFileInfo.ModName, strScreenName) Is Nothing Then
                GarreFenDlg.LogMessage("SelectForm " & crntFormName & " was previously loaded, Port " & PortNumber)
                mAmsFormPropertyExtention = IsFormLoaded(oFormFileInfo.ModName, strScreenName)
                mAmsFormPropertyExtention.Form.CrntActiveControl = Nothing
                mAmsFormPropertyExtention.Form.AutoScaleMode = AutoScaleMode.None
                ' The flag can only raise a form to Modal; nothing here sets it back, so a cached
                ' form that was made Modal earlier stays Modal without "Y".
                If mStackModalOnModalFlag Then
                    mAmsFormPropertyExtention.Form.draderexFormMode = MdiChildModalForm.FormMode.Modal
                End If
                ' Standard-mode forms leave the main form active, while any other mode makes the
                ' form itself the active form.
                If mAmsFormPropertyExtention.Form.draderexFormMode = MdiChildModalForm.FormMode.Standard Then
                    ActiveForm = MainForm
                Else
                    ActiveForm = mAmsFormPropertyExtention.Form
                End If

                mAmsFormPropertyExtention.ScreenName = crntFormName
                ' ParentScreen becomes "" both when there is no parent and when the screen is its
                ' own parent.
                If Not strParentForm Is Nothing And Not crntFormName = strParentForm Then
                    mAmsFormPropertyExtention.ParentScreen = strParentForm
                Else
                    mAmsFormPropertyExtention.ParentScreen = ""
                End If
                ' InitializeForm shows its own errors instead of throwing, so the closing and
                ' fatal-error flags are checked after it.
                InitializeForm()
                'Criteria screen clicking on cancel will close the client for server, restart,
                'calls a function which sends a message to the server sets mClosing flag to true AND comes back here
                If mClosing OrElse mHasFatalError Then Exit Sub

            Else
                Dim pnl As draderexPanel
                Dim ctl As Control
                Try
                    GarreFenDlg.LogMessage("SelectForm " & crntFormName & " screen is being loaded for first time, Port " & PortNumber)
                    Dim AmsFormProperty As New AmsFormPropertyExtention
                    ' The form file builds the form for strScreenName; Nothing means the form file
                    ' has no such screen.
                    AmsFormProperty.Form = colFormFileInfos(strFormFileName).FormFile.SelectForm(strScreenName)

                    If AmsFormProperty.Form Is Nothing Then
                        ' The reason is stored in mShutDownError before the process is terminated.
                        mShutDownError = "Couldn't find Screen " & crntFormName & " for Module " & strFormFileName & "."
                        SendErrorToServer("Screen", "Couldn't find Screen " & crntFormName & " for Module " & strFormFileName & ".", mMenuOption & FIELD_SEP & mToken & FIELD_SEP & mPortNumber)
                        TerminateThisClientForServerProcess()
                        Exit Sub
                    End If
                    AmsFormProperty.Form.AutoScroll = False
                    AmsFormProperty.Form.TopLevelForm = mMainForm
                    AmsFormProperty.FormFileName = strFormFileName
                    AmsFormProperty.ScreenName = crntFormName
                    mAmsFormPropertyExtention = AmsFormProperty
                    ' From here on, only the mAmsFormPropertyExtention field holds the new
                    ' instance.
                    AmsFormProperty = Nothing

                    If mStackModalOnModalFlag Then mAmsFormPropertyExtention.Form.draderexFormMode = MdiChildModalForm.FormMode.Modal
                    If mAmsFormPropertyExtention.Form.draderexFormMode = MdiChildModalForm.FormMode.Standard Then
                        ActiveForm = MainForm
                    Else
                        ActiveForm = mAmsFormPropertyExtention.Form
                    End If

                    mAmsFormPropertyExtention.Form.AutoScaleMode = AutoScaleMode.None
                    'Remove scroll bar from a forms

                    For Each ctl In mAmsFormPropertyExtention.Form.Controls
                        ' Only the first draderexPanel among the form's top-level controls becomes
                        ' PanelCtl. Its scroll bars are turned off, and every later wiring step
                        ' works on that panel's child controls.
                        If TypeOf (ctl) Is draderexPanel Then
                            pnl = CType(ctl, draderexPanel)
                            mAmsFormPropertyExtention.Form.PanelCtl = pnl
                            pnl.AutoScroll = False
                            pnl.HorizontalScroll.Maximum = 0
                            AddHandler mAmsFormPropertyExtention.Form.PanelCtl.Click, AddressOf HideKeyboardBecauseOfClick
                            Exit For
                        End If
                    Next

                    ' A form with no panel, or with an empty panel, has nothing to wire. Both
                    ' cases throw into the inner catch, which terminates the process.
                    If mAmsFormPropertyExtention.Form.PanelCtl Is Nothing Then
                        Throw New PanelNotFound("Screen " & mAmsFormPropertyExtention.ScreenName & " controls count: " & mAmsFormPropertyExtention.Form.Controls.Count)
                    ElseIf mAmsFormPropertyExtention.Form.PanelCtl.Controls.Count = 0 Then
                        Throw New Exception("Screen " & mAmsFormPropertyExtention.ScreenName & " has no controls in its panel.")
                    End If

                    mAmsFormPropertyExtention.Form.mdiParentForm = Me.MdiParentForm

                    ' The caption is the menu option and the screen name joined by a colon.
                    mAmsFormPropertyExtention.Form.Text = mMenuOption & ":" & crntFormName
                    ' Upper-casing the name lets IsFormLoaded, which compares against the
                    ' upper-cased name, find this form on a later SelectForm.
                    mAmsFormPropertyExtention.Form.Name = mAmsFormPropertyExtention.Form.Name.ToUpper
                    mAmsFormPropertyExtention.Form.AutoScaleMode = AutoScaleMode.None

                    mAmsFormPropertyExtention.ScreenName = crntFormName
                    If Not strParentForm Is Nothing AndAlso Not crntFormName = strParentForm Then
                        mAmsFormPropertyExtention.ParentScreen = strParentForm
                    Else
                        mAmsFormPropertyExtention.ParentScreen = ""
                    End If

                    ' Form-level events are wired only for forms whose mode is not Standard.
                    If mAmsFormPropertyExtention.Form.draderexFormMode <> MdiChildModalForm.FormMode.Standard Then
                        AddFormEventHandlers(mAmsFormPropertyExtention.Form)
                    End If

                    ' The throws above already guarantee a panel with children. ArrLabels and
                    ' Lines are cleared so that they hold only this panel's labels and lines.
                    If mAmsFormPropertyExtention.Form.Controls.Count > 0 AndAlso Not mAmsFormPropertyExtention.Form.PanelCtl Is Nothing Then
                        Dim c As Control

                        mAmsFormPropertyExtention.Form.ArrLabels.Clear()
                        mAmsFormPropertyExtention.Form.Lines.Clear()
                        For Each c In mAmsFormPropertyExtention.Form.PanelCtl.Controls
                            If cUtils.mShowFocusedControls Then mAmsFormPropertyExtention.FocusedControls.AddControl(c)
                            ' Select Case True runs only the first Case that matches, so a control
                            ' that fits several types gets only that branch's wiring. The date-box
                            ' check sits inside the text-box case, so it covers only date boxes
                            ' that are also text boxes.
                            Select Case True
                                Case TypeOf c Is draderexTextBox
                                    Dim tb As draderexTextBox
                                    tb = CType(c, draderexTextBox)
                                    AddHandler tb.KeyPress, AddressOf AMSFieldKeyPress
                                    AddHandler tb.Enter, AddressOf AMSFieldEnter
                                    AddHandler tb.Leave, AddressOf AmsFieldLeave
                                    AddHandler tb.KeyDown, AddressOf AMSFieldKeyDown
                                    AddHandler tb.KeyUp, AddressOf AmsFieldKeyUp
                                    AddHandler tb.MouseUp, AddressOf AmsFieldMouseUp
                                    AddHandler tb.MouseMove, AddressOf amsFieldMouseMove
                                    AddHandler tb.Click, AddressOf amsFieldClick

                                    AddHandler tb.AutoEnter, AddressOf AmsFieldAutoEnter
                                    AddHandler tb.AutoTab, AddressOf AmsFieldAutoTab
                                    AddHandler tb.ClearFieldsFromThisField, AddressOf ClearAllFieldsFromCurrent

                                    ' Borders are removed at run time, and BorderRemovedAtRuntime
                                    ' records that this happened.
                                    If tb.BorderStyle <> BorderStyle.None Then
                                        tb.BorderStyle = BorderStyle.None
                                        tb.BorderRemovedAtRuntime = True
                                    End If
                                    If TypeOf c Is draderexDateBox Then
                                        Dim db As draderexDateBox = CType(c, draderexDateBox)
                                        db.ToolTip = mAmsFormPropertyExtention.Form.FormToolTip
                                    End If

                                Case TypeOf c Is draderexGrid
                                    Dim gridCtl As draderexGrid
                                    gridCtl = CType(c, draderexGrid)
                                    ' Grids get their events from WireUpGridEventHandlers; they
                                    ' stay in tab order and are flagged as buffered.
                                    WireUpGridEventHandlers(gridCtl)
                                    gridCtl.TabStop = True
                                    gridCtl.ToolTip = mAmsFormPropertyExtention.Form.FormToolTip
                                    gridCtl.draderexInBuffer = True

                                Case TypeOf c Is draderexLabel
                                    Dim labelCtl As draderexLabel
                                    labelCtl = CType(c, draderexLabel)
                                    mAmsFormPropertyExtention.Form.ArrLabels.Add(labelCtl)
                                    AddHandler c.Click, AddressOf HideKeyboardBecauseOfClick
                                Case TypeOf c Is draderexLine
                                    Dim lineCtl As draderexLine
                                    lineCtl = CType(c, draderexLine)
                                    mAmsFormPropertyExtention.Form.Lines.Add(lineCtl)

                                Case TypeOf c Is draderexButton
                                    Dim buttonCtl As draderexButton
                                    buttonCtl = CType(c, draderexButton)
                                    ' Buttons and boxes are taken out of the tab order.
                                    buttonCtl.TabStop = False

                                Case TypeOf c Is amsBox
                                    c.TabStop = False
                                    AddHandler c.Click, AddressOf HideKeyboardBecauseOfClick

                                ' Check boxes, choices and tab controls share one set of key,
                                ' enter and leave handlers, which differ from the text-box
                                ' handlers.
                                Case TypeOf c Is amsCheckbox, TypeOf c Is DRADEREXChoice, TypeOf c Is draderexTabEx
                                    AddHandler c.KeyDown, AddressOf AmsControlKeyDown
                                    AddHandler c.Enter, AddressOf AmsControlEnter
                                    AddHandler c.Leave, AddressOf AmsControlLeave

                                Case TypeOf c Is draderexDropDown
                                    Dim dd As draderexDropDown = CType(c, draderexDropDown)
                                    AddHandler dd.Enter, AddressOf AMSFieldEnter
                                    AddHandler dd.Leave, AddressOf AmsFieldLeave

                                Case TypeOf c Is draderexMessageLabel
                                    Dim m As draderexMessageLabel = CType(c, draderexMessageLabel)
                                    ' pnl is the panel found by the first loop; the message label
                                    ' is attached to it.
                                    If Not pnl Is Nothing Then
                                        pnl.MessageLabel = m
                                    End If
                                    AddHandler m.LeftEndIconClicked, AddressOf ToggleFullScreenMode
                                    AddHandler m.KeyBordClicked, AddressOf ToggleKeyboardVisibility
                                    AddHandler m.MessageAreaClicked, AddressOf HideKeyboardBecauseOfClick
                                    ' The message label's icon toggles full-screen mode and its
                                    ' keyboard button toggles the keyboard; a click in its message
                                    ' area hides the keyboard.
                                    m.LeftEndIcon = cUtils.FullscreenToggle
                            End Select

                            ' Buffer controls other than grids raise ProcessControl into
                            ' ProcessBuffControl. Grids are excluded here because
                            ' WireUpGridEventHandlers wired them above.
                            If TypeOf c Is iDraderexBufferControl AndAlso Not TypeOf c Is draderexGrid Then
                                AddHandler CType(c, iDraderexBufferControl).ProcessControl, AddressOf ProcessBuffControl
                            End If
                        Next

                    End If
                    ' The form is cached before InitializeForm, so IsFormLoaded can find it on a
                    ' later SelectForm even if the initialization below ends the process.
                    colFormFileInfos.Item(oFormFileInfo.ModName).AmsFormInformation.Add(mAmsFormPropertyExtention)
                    UpdateAmsFieldPositions()
                    'Criteria screen clicking on cancel will close the client for server, restart,
                    'calls a function which sends a message to the server sets mClosing flag to true AND comes back here
                    InitializeForm()

                    If mClosing OrElse mHasFatalError Then Exit Sub

                    'Load the select wizard for the job screen of the search screen option
                    If crntFormName = "JOBSCREEN" AndAlso Environ.UseSelectWizard Then
                        ReplaceIRWFieldsWithSelectWizard()
                    End If

                    ScrnInitEnvironmentForm()
                Catch ex As Exception
                    ' When no form was produced, mShutDownError gets the full message with stack
                    ' traces and the server gets a short one. When the form exists, only
                    ' mShutDownError is set. Both cases then terminate.
                    If mAmsFormPropertyExtention Is Nothing OrElse mAmsFormPropertyExtention.Form Is Nothing Then
                        If ex.InnerException Is Nothing Then
                            mShutDownError = "Unable to Load Form " & strScreenName & " in SelectForm. " & Chr(13) & Chr(10) & ex.Message & Chr(13) & Chr(10) & ex.StackTrace
                        Else
                            mShutDownError = "Unable to Load Form " & strScreenName & " in SelectForm. " & Chr(13) & Chr(10) & ex.Message & ", Inner exception: " & ex.InnerException.Message & Chr(13) & Chr(10) & ex.StackTrace & ", Inner StackTrace: " & ex.InnerException.StackTrace
                        End If
                        SendErrorToServer("Screen", "Unable to Load Form " & strScreenName & " in SelectForm.", mMenuOption & FIELD_SEP & mToken & FIELD_SEP & mPortNumber)
                    Else
                        mShutDownError = "Error in Select Form for " & strScreenName & ". " & ex.ToString
                    End If
                    TerminateThisClientForServerProcess()
                    Exit Sub
                End Try
            End If

            mbSelectFormFailed = False
        Catch ex As Exception
            ' Catches FormNotFound and any failure in the reuse path or outside the inner handler.
            mShutDownError = "Error in Select Form for " & strScreenName & ". " & ex.ToString
            SendErrorToServer("Screen", ex.Message, mMenuOption & FIELD_SEP & mToken & FIELD_SEP & mPortNumber)
            TerminateThisClientForServerProcess()
        Finally
            ' Logged on every exit, including the early Exit Sub paths.
            GarreFenDlg.LogMessage("SelectForm (Exit) " & crntFormName & ", Port " & PortNumber)
        End Try

    End Sub

    ' ******************************************************************************
    ' Purpose:      Check the dictionary of the passed in form file for the passed in
    '               form.  If found, return its form information, otherwise Nothing.
    ' Parameter:    String - ByVal       - FormFileName:  Which AMS file name the passed
    '                                                     form belongs to.
    '               String - ByVal       - frmName:  which AMS Form name to look for.
    ' ******************************************************************************
    Private Function IsFormLoaded(ByVal FormFileName As String, ByVal frmName As String) As AmsFormPropertyExtention
        ' Returns the cached entry whose form name equals frmName upper-cased. Returns Nothing when
        ' there is none. After an error it is shown and the function falls through to Nothing, so
        ' the caller loads the form again.
        Dim oDictEntry As DictionaryEntry
        Dim enumForms As IDictionaryEnumerator
        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:IsFormLoaded")
            enumForms = colFormFileInfos.Item(FormFileName).AmsFormInformation.GetEnumerator
            ' Scans the form file's cache linearly, and the first match wins.
            While enumForms.MoveNext
                oDictEntry = CType(enumForms.Current, DictionaryEntry)
                ' The match depends on the form name being upper-cased when the form is first
                ' loaded.
                If CType(oDictEntry.Value, AmsFormPropertyExtention).Form.Name = frmName.ToUpper Then
                    Return CType(oDictEntry.Value, AmsFormPropertyExtention)
                End If
            End While
        Catch ex As Exception
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("An error occurred in checking if the form is loaded", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in checking if the form is loaded", ex, MenuOption)
            End If
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:IsFormLoaded")
        End Try
    End Function
    ''' <summary>
    ''' Called only for forms that are not in Standard mode. Enter gets two handlers, AmsFormEnter
    ''' and SetCloseButtonState, which run in the order they were added.
    ''' </summary>
    Private Sub AddFormEventHandlers(ByVal Form As draderexFormBase)
        With Form
            AddHandler .ProcessAmsBufferControl, AddressOf ProcessBuffControl
            AddHandler .cmdFKeyClick, AddressOf FKeyClicked
            AddHandler .KeyDown, AddressOf AMSFormKeyDown
            AddHandler .Enter, AddressOf AmsFormEnter
            AddHandler .Activated, AddressOf AmsFormActivate
            AddHandler .Resize, AddressOf AmsFormResize
            AddHandler .Click, AddressOf amsFormClick
            AddHandler .Enter, AddressOf SetCloseButtonState
        End With
    End Sub

    ''' <summary>
    ''' Prepares the current form for input. Errors are shown through GarreFenDlg and are not
    ''' rethrown, so callers must check Closing or HasFatalError afterwards.
    ''' </summary>
    Private Sub InitializeForm()
        Dim pnl As draderexPanel
        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:InitializeForm")

            ' Points the edit-rules handler at the current form before any fields are counted.
            Me.FieldEditRulesHandler.AmsFormPropertyExtention = Me.DraderexFormPropertyExtention

            pnl = Me.DraderexFormPropertyExtention.Form.PanelCtl

            If pnl Is Nothing Then Throw New PanelNotFound("ClientForServerProcess:InitializeForm, pnl is nothing. Screen: " & Me.DraderexFormPropertyExtention.ScreenName)
            ' Layout is suspended while fields are collected and attributes set, and is resumed
            ' with a forced layout at the end.
            pnl.SuspendLayout()

            ' LastFieldIdx takes the field count before GetKeyableFields runs.
            Me.DraderexFormPropertyExtention.LastFieldIdx = GetFieldCount()
            GetKeyableFields()

            ' If the process is closing or has a fatal error at this point, the rest of the setup
            ' is skipped.
            If Closing OrElse HasFatalError Then
                Exit Sub
            End If
            Me.DraderexFormPropertyExtention.Form.CrntActiveControl = Nothing
            ClearErrors()
            ScrnSetOriginalFieldAttributes()
            ' Fields start out locked once errors are cleared and the original attributes are
            ' recorded.
            LockOrUnlockFormsControls(LockScreen.LockTheFields)
            ' Publishes this form as the current form in the shared cUtils state.
            cUtils.CrntAmsForm = Me.DraderexFormPropertyExtention.Form
            pnl.ResumeLayout(True)

        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error initializing form", ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error initializing form", ex)
            End If
        Finally
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:InitializeForm")
        End Try
    End Sub

End Class

' Places keyboard focus on the active screen and displays forms inside the main window.
' PutFocusOnControl tries a series of targets in turn, each inside its own Try, until one takes
' focus: a requested field or grid column, then the remembered current control, then the first
' keyable field, then the form's panel. The fallbacks use GetFirstKeyableField and
' FindFirstValidKeyableField. ShowScreen either shows a modal or wizard form over MainForm, or
' moves a modeless form's panel into MainForm. It relies on shared state such as ActiveForm,
' LastVisibleForm, mFirstShowScreen and the pending full-screen change, which it clears in
' Finally.
Imports Draderex.Utils
Imports TelvaRen
Imports System.Drawing
Imports System.Windows.Forms
Imports SoltaVel
Imports C1.Win.C1FlexGrid
Imports MileVan
Imports IMainInterface

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable


    ''' <summary>
    ''' Returns True only when a text box with auto-enter and a positive maximum length has its
    ''' saved selection restored; every other outcome returns False. The local retVal records
    ''' whether any focus step succeeded and so whether later fallbacks are skipped.
    ''' </summary>
    Friend Function PutFocusOnControl(ByVal gotoFieldNumber As String) As Boolean
        Dim retVal As Boolean
        Dim bRetVal As Boolean
        Dim amsBufferControl As SoltaVel.iDraderexBufferControl
        If gotoFieldNumber.Length > 0 Then
            Try
                ' Numbers below 101 are plain fields. Larger numbers encode a grid column whose
                ' leading digit or digits give the grid number. A non-numeric string throws here
                ' and is logged by the Catch, after which the fallback steps still run.
                If CDbl(gotoFieldNumber) < 101 Then
                    If DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(Convert.ToInt32(gotoFieldNumber)) IsNot Nothing Then
                        ActiveForm.ActiveControl = DraderexFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(Convert.ToInt32(gotoFieldNumber))
                    Else
                        ' An unknown field number falls back to the first keyable field instead of
                        ' leaving focus unchanged.
                        ActiveForm.ActiveControl = GetFirstKeyableField()
                    End If
                    If ActiveForm.ActiveControl.CanFocus Then
                        ActiveForm.ActiveControl.Focus()
                    Else
                        ActiveForm.ActiveControl = GetFirstKeyableField()
                        ActiveForm.ActiveControl.Focus()
                    End If

                    ' This returns False even though focus was set, because bRetVal has not been
                    ' assigned yet.
                    Return bRetVal
                End If
                Dim gotocolId As Integer
                gotocolId = Convert.ToInt32(gotoFieldNumber)
                Dim gridNumber As Short
                ' Example: "1010" has four characters, so grid 10 is used. "101" gives grid 1. Any
                ' other length only reports an error and leaves gridNumber at 0 for the lookup
                ' below.
                If gotoFieldNumber.Length = 3 Then 'Single Digit Grid e.g. 101
                    gridNumber = CShort(Convert.ToInt32(gotoFieldNumber.Substring(0, 1)))
                ElseIf gotoFieldNumber.Length = 4 Then 'Two Digit Grid e.g. 1010
                    gridNumber = CShort(Convert.ToInt32(gotoFieldNumber.Substring(0, 2)))
                Else
                    GarreFenDlg.ShowError("GotoFieldNumber '" + gotoFieldNumber + "' is out of the expected range!")
                End If

                ' Find which grid it is on
                ActiveForm.ActiveControl = DraderexFormPropertyExtention.Grids(gridNumber)
                If ActiveForm.ActiveControl IsNot Nothing Then
                    Dim thisGrid As draderexGrid = CType(ActiveForm.ActiveControl, draderexGrid)
                    ' The full goto number, not just its grid prefix, identifies the column within
                    ' the grid.
                    Dim thisColumn As C1.Win.C1FlexGrid.Column = thisGrid.GetFieldByDraderexNumber(Convert.ToInt32(gotoFieldNumber))
                    If thisColumn IsNot Nothing Then
                        thisGrid.Col = thisColumn.Index
                    End If
                    ' This return is reached only when the grid exists. A missing grid falls
                    ' through to the current-control logic below.
                    Return bRetVal
                End If
            Catch ex As Exception
                ' This is logged only and never shown to the user, so a bad goto number silently
                ' falls through to the remaining strategies.
                GarreFenDlg.ErrorToServerOnly("In ClientForServerProcess:PutFocusOnControl; Goto Field #" + gotoFieldNumber + " on Screen " + DraderexFormPropertyExtention.ScreenName + " was not found!" + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)
            End Try
        End If
        'Exercise caution in this if clause !!!
        Try
            ' CrntActiveControl is the control remembered as current for the screen. Grid branches
            ' here and below update it so later calls return to the same grid.
            Dim thisControl As System.Windows.Forms.Control = DraderexFormPropertyExtention.Form.CrntActiveControl
            If thisControl IsNot Nothing Then
                ' A grid cell editor is a separate control. Focus is sent to its owning grid so
                ' the editor is not focused on its own.
                If TypeOf thisControl Is DraderexGridColumn.iGridCellEditor Then
                    Dim cellEditor As DraderexGridColumn.iGridCellEditor = CType(thisControl, DraderexGridColumn.iGridCellEditor)
                    Dim gridControl As draderexGrid = cellEditor.Grid
                    If gridControl.Visible Then
                        gridControl.Focus()
                        Return bRetVal
                    End If
                End If
                ' The cast requires the control to implement iDraderexBufferControl. If the cast
                ' fails, the Catch below logs it and the first-keyable-field step runs next.
                If Not ReadonlyOf(CType(thisControl, iDraderexBufferControl)) AndAlso thisControl.Visible Then
                    If TypeOf thisControl Is draderexTextBox Then
                        ActiveForm.ActiveControl = thisControl
                        ActiveForm.ActiveControl.Focus()
                        Dim tbxControl As draderexTextBox = CType(thisControl, draderexTextBox)
                        ' The selection is restored only for auto-enter fields with a positive
                        ' length limit, and this is the only path that makes the method return
                        ' True.
                        If tbxControl.draderexAutoEnterField AndAlso tbxControl.draderexMaxLength > 0 Then
                            tbxControl.RestoreSelectionStartAndLength()
                            bRetVal = True
                        End If
                        retVal = True : Exit Try
                    ElseIf TypeOf thisControl Is draderexGrid Then
                        Dim gridControl As draderexGrid = CType(thisControl, draderexGrid)
                        ActiveForm.ActiveControl = gridControl
                        DraderexFormPropertyExtention.Form.CrntActiveControl = gridControl
                        With gridControl
                            ' A grid with no data rows or no data columns has no cell to edit, so
                            ' focus moves to the first keyable field when that field is editable.
                            ' Otherwise the grid stays active.
                            If .Rows.Count <= .Rows.Fixed OrElse .Cols.Count <= .Cols.Fixed Then
                                amsBufferControl = GetFirstKeyableField()
                                If amsBufferControl IsNot Nothing AndAlso Not ReadonlyOf(amsBufferControl) Then
                                    ActiveForm.ActiveControl = CType(amsBufferControl, Control)
                                    retVal = True : Exit Try
                                End If
                            End If
                        End With
                        retVal = True : Exit Try
                    ElseIf TypeOf thisControl Is draderexDropDown OrElse TypeOf thisControl Is amsCheckbox Then
                        ActiveForm.ActiveControl = thisControl
                        ActiveForm.ActiveControl.Focus()
                        retVal = True : Exit Try
                    ElseIf TypeOf thisControl Is DRADEREXChoice Then
                        Dim thisChioceControl As DRADEREXChoice = Nothing
                        ' For a choice group, the actual focused control may be one of its radio
                        ' buttons, so the group is taken from that button's parent.
                        If TypeOf ActiveForm.ActiveControl Is RadioButton Then
                            thisChioceControl = CType(ActiveForm.ActiveControl.Parent, DRADEREXChoice)
                        ElseIf TypeOf thisControl Is DRADEREXChoice Then
                            thisChioceControl = CType(thisControl, DRADEREXChoice)
                        ElseIf TypeOf thisControl Is RadioButton Then
                            thisChioceControl = CType(thisControl.Parent, DRADEREXChoice)
                        End If
                        If thisChioceControl IsNot Nothing Then
                            thisChioceControl.SetFocusToSelected()
                        End If
                        retVal = True : Exit Try
                    ElseIf TypeOf thisControl Is draderexTabEx Then
                        ActiveForm.ActiveControl = thisControl
                        ActiveForm.ActiveControl.Focus()
                        retVal = True : Exit Try
                    Else
                        amsBufferControl = GetFirstKeyableField()
                        If amsBufferControl IsNot Nothing AndAlso Not ReadonlyOf(amsBufferControl) Then
                            ActiveForm.ActiveControl = GetFirstKeyableField()
                            ActiveForm.ActiveControl.Focus()
                            retVal = True : Exit Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ErrorToServerOnly("Error in ClientForServerProcess:PutFocusOnControl. Could not put focus in active control. " + ex.ToString())
        End Try
        ' Stops here if the current control accepted focus. The later steps only run when no
        ' earlier step succeeded.
        If retVal Then Return bRetVal
        Try
            amsBufferControl = GetFirstKeyableField()
            ' The designated first keyable field may be invalid, for example not editable, so the
            ' positional list is scanned for the first valid entry.
            If Not IsBufferControlValid(amsBufferControl) Then
                amsBufferControl = FindFirstValidKeyableField()
            End If
            If IsBufferControlValid(amsBufferControl) Then
                If Not TypeOf amsBufferControl Is draderexGrid Then
                    If TypeOf amsBufferControl Is DRADEREXChoice Then
                        ActiveForm.ActiveControl = CType(amsBufferControl, Control)
                        ActiveForm.ActiveControl.Focus()
                        ' Focusing the choice container alone does not select an option, so focus
                        ' is passed on to its selected button.
                        CType(amsBufferControl, DRADEREXChoice).SetFocusToSelected()
                    Else
                        ActiveForm.ActiveControl = CType(amsBufferControl, Control)
                        ActiveForm.ActiveControl.Focus()
                    End If
                    retVal = True : Exit Try
                ElseIf TypeOf amsBufferControl Is draderexGrid Then
                    Dim gridControl As draderexGrid = CType(amsBufferControl, draderexGrid)
                    ActiveForm.ActiveControl = gridControl
                    DraderexFormPropertyExtention.Form.CrntActiveControl = gridControl
                    With gridControl
                        ' This uses And, not AndAlso, so both counts are always evaluated. The
                        ' sort column is chosen only when the grid has at least one data row and
                        ' one data column.
                        If .Rows.Count > .Rows.Fixed And .Cols.Count > .Cols.Fixed Then
                            Try
                                If .SortingGrid Then
                                    .Col = .GetColumnNumberByColServerSequence(.draderexPrimarySortCol)
                                End If
                            Catch ex As Exception
                                ' The wrapped exception is caught by the outer Catch, logged, and
                                ' the panel fallback then runs.
                                Throw New Exception("Setting column.", ex)
                            End Try
                        End If
                    End With
                    retVal = True : Exit Try
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ErrorToServerOnly("Error in ClientForServerProcess:PutFocusOnControl. Could not put focus in a data entry field. " + ex.ToString())
        End Try
        If retVal Then Return bRetVal
        Try
            ' This is the last resort: with no usable field, the form's panel takes focus so
            ' keystrokes still reach the screen.
            If Not retVal AndAlso Not DraderexFormPropertyExtention.Form.PanelCtl Is Nothing Then
                DraderexFormPropertyExtention.Form.PanelCtl.Focus()
            End If
        Catch ex As Exception
            GarreFenDlg.ErrorToServerOnly("Error in ClientForServerProcess:PutFocusOnControl. Could not put focus to the panel. " + ex.ToString())
        End Try
        Return bRetVal
    End Function

    ''' <summary>
    ''' Walks FieldAndGridsByPosition in index order and returns the first non-null entry that
    ''' IsBufferControlValid accepts. It returns Nothing when the list is empty, when no entry
    ''' qualifies, or after reporting an error.
    ''' </summary>
    Private Function FindFirstValidKeyableField() As iDraderexBufferControl
        Try
            Dim xRetVal As iDraderexBufferControl
            xRetVal = Nothing
            For K As Integer = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                xRetVal = DraderexFormPropertyExtention.FieldAndGridsByPosition.Item(K)
                If xRetVal IsNot Nothing Then If IsBufferControlValid(xRetVal) Then Return xRetVal
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindFirstValidKeyableField.", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' FirstKeyableField is an index. Legacy forms read it from the positional list and other forms
    ''' from the tab-index list. A negative index or a missing property extension yields Nothing.
    ''' </summary>
    Private Function GetFirstKeyableField() As iDraderexBufferControl
        Try
            If DraderexFormPropertyExtention Is Nothing OrElse DraderexFormPropertyExtention.FirstKeyableField < 0 Then Return Nothing
            If DraderexFormPropertyExtention.Form.draderexLegacy Then
                Return DraderexFormPropertyExtention.FieldAndGridsByPosition(DraderexFormPropertyExtention.FirstKeyableField)
            Else
                Return CType(DraderexFormPropertyExtention.FieldsAndGridsByTabIndex(DraderexFormPropertyExtention.FirstKeyableField), iDraderexBufferControl)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetFirstKeyableField.", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Exit Try is used for early exits. The Finally block still runs, so the pending full-screen
    ''' change and the first-show flag are always handled.
    ''' </summary>
    Private Sub ShowScreen()
        Dim formToShow As IMainInterface.draderexFormBase = DraderexFormPropertyExtention.Form
        Dim thisGrid As draderexGrid
        Dim sourceToolTip As ToolTip
        Dim b As Color
        Dim toolTipMessage As String
        Dim childCtl As Control
        Try
            If formToShow.draderexFormMode <> MdiChildModalForm.FormMode.Modeless Then
                ' A modal or wizard form already hosted in MainForm is only re-centred and
                ' re-shown. It is not added again.
                If MainForm IsNot Nothing AndAlso MainForm.Contains(formToShow) Then
                    If formToShow.draderexFormMode = MdiChildModalForm.FormMode.ModalWizardForm Then
                        formToShow.HideModalWizardForms(LastVisibleForm)
                    End If

                    If formToShow.draderexFormMode = MdiChildModalForm.FormMode.Modal Then
                        ' Modal forms are centred over their parent form, while wizard forms are
                        ' centred over the last visible modeless form.
                        formToShow.CenterFormInForm(CType(formToShow.Parent, IMainInterface.draderexFormBase))
                    ElseIf formToShow.draderexFormMode = MdiChildModalForm.FormMode.ModalWizardForm Then
                        formToShow.CenterFormInForm(LastVisibleForm)
                    End If

                    formToShow.Show()

                    If Not formToShow.draderexLegacy Then AmsResizePanel(formToShow)
                    formToShow.RemoveModalForms(False)
                    Exit Try
                End If
            End If

            ' Unless modal-on-modal stacking is requested, existing modal forms hosted by MainForm
            ' are removed before another screen is shown.
            If Not mStackModalOnModalFlag AndAlso MainForm IsNot Nothing Then
                If MainForm.draderexHostingModalControls Then
                    MainForm.RemoveModalForms(False)
                End If
            End If

            ' The form is already on display, so there is nothing to swap in.
            If LastVisibleForm IsNot Nothing AndAlso LastVisibleForm Is formToShow Then Exit Try

            mLoadingScreen = True

            ' Modal and wizard forms become ActiveForm themselves. A modeless form is shown by
            ' moving its panel into MainForm, which then stays ActiveForm.
            Select Case formToShow.draderexFormMode
                Case MdiChildModalForm.FormMode.Modal
                    ActiveForm = formToShow
                    If Not MainForm.Visible Then
                        MainForm.ShowForm(mFormToPositionOver)
                        mFormToPositionOver = Nothing
                    End If
                    formToShow.AddModalForm(MainForm)
                Case MdiChildModalForm.FormMode.ModalWizardForm
                    ActiveForm = formToShow
                    formToShow.AddModalWizardForm(MainForm)
                Case MdiChildModalForm.FormMode.Modeless
                    ActiveForm = MainForm
                    If MainForm.draderexHostingModalControls Then
                        MainForm.HideModalForms(MainForm)
                    End If
                    MainForm.Tag = formToShow.ProductName
                    MainForm.Name = formToShow.Name
                    MainForm.draderexLegacy = formToShow.draderexLegacy
                    ' On the first call MainForm gets a placeholder panel and is shown. The
                    ' placeholder lets the panel swap below always have an old panel to remove.
                    If mFirstShowScreen Then
                        MainForm.PanelCtl = New draderexPanel()
                        MainForm.Controls.Add(MainForm.PanelCtl)
                        MainForm.ShowForm(mFormToPositionOver)
                        mFormToPositionOver = Nothing
                        formToShow.ClientSize = MainForm.ClientSize
                        AmsResizePanel(formToShow)
                    Else
                        If formToShow.ClientSize <> MainForm.ClientSize Then
                            formToShow.ClientSize = MainForm.ClientSize
                            AmsResizePanel(formToShow)
                        End If
                    End If
                    ' Adding a control to a new parent can make an unset BackColor follow the
                    ' parent. Reassigning the saved colour keeps the panel's own colour unless
                    ' bChangeForeAndBackColors is set.
                    b = formToShow.PanelCtl.BackColor
                    MainForm.Controls.Add(formToShow.PanelCtl)
                    If Not DraderexFormPropertyExtention.bChangeForeAndBackColors Then formToShow.PanelCtl.BackColor = b
                    MainForm.Controls.Remove(MainForm.PanelCtl)
                    MainForm.PanelCtl = formToShow.PanelCtl
                    AmsResizePanel(MainForm)
                    ' The previous screen's tooltips are discarded by replacing the ToolTip. Only
                    ' direct children of the new panel get their text copied, and grids are given
                    ' the new ToolTip object instead.
                    MainForm.FormToolTip.RemoveAll()
                    MainForm.FormToolTip.Dispose()
                    MainForm.FormToolTip = New ToolTip()
                    sourceToolTip = formToShow.FormToolTip
                    For Each panelChild As Control In formToShow.PanelCtl.Controls
                        childCtl = panelChild
                        If TypeOf childCtl Is draderexGrid Then
                            thisGrid = CType(childCtl, draderexGrid)
                            thisGrid.ToolTip = MainForm.FormToolTip
                        Else
                            toolTipMessage = sourceToolTip.GetToolTip(childCtl)
                            If toolTipMessage.Length > 0 Then
                                MainForm.FormToolTip.SetToolTip(childCtl, toolTipMessage)
                            End If
                        End If
                    Next
                    ' The un-fullscreen hint is shown at most once per session, and only when the
                    ' panel has a message label.
                    If Not mUnFullScreenMessageShown AndAlso cUtils.AutoFullScreen Then
                        If MainForm.PanelCtl.MessageLabel IsNot Nothing Then
                            MainForm.PanelCtl.MessageLabel.ShowUnFullscreenMessage()
                            mUnFullScreenMessageShown = True
                        End If
                    End If
            End Select

            formToShow.LineColor = Environ.ColorFGLines
            formToShow.ButtonBackColor = Environ.ColorBgFKeys

            ' Only modeless forms become LastVisibleForm, so modal and wizard forms are later
            ' centred over the underlying screen.
            If formToShow IsNot LastVisibleForm Then
                If formToShow.draderexFormMode = MdiChildModalForm.FormMode.Modeless Then
                    LastVisibleForm = formToShow
                End If
            End If

            mLoadingScreen = False

        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error show screen", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error show screen", ex)
            End If
        Finally
            Select Case mChangeFullScreenMode
                Case ChangeScreenModeEnum.EnterFullScreen
                    ' Entering full screen is skipped when MainForm is already top-level and
                    ' borderless. Exiting is skipped otherwise. Either way the request is cleared
                    ' so it runs once.
                    If MainForm.MdiParent IsNot Nothing OrElse MainForm.FormBorderStyle <> FormBorderStyle.None Then
                        TelvaRenMDIChildForm.mFullScreenTheForm.Invoke(MainForm)
                    End If
                    mChangeFullScreenMode = ChangeScreenModeEnum.DoNotChange
                Case ChangeScreenModeEnum.ExitFullScreen
                    If MainForm.MdiParent Is Nothing AndAlso MainForm.FormBorderStyle = FormBorderStyle.None Then
                        TelvaRenMDIChildForm.mUnFullScreenTheForm.Invoke(MainForm)
                    End If
                    mChangeFullScreenMode = ChangeScreenModeEnum.DoNotChange
            End Select
            ' This is cleared even after an error or early exit, so the placeholder panel setup
            ' happens only on the very first call.
            mFirstShowScreen = False
        End Try
    End Sub


End Class

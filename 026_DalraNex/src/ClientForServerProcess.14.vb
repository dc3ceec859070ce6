' Recolors the controls on the child form's panel to match the current skin, the tunnel link state
' and field errors, and sets their fonts, tab stops and button kinds. ScrnSetDynamicEnhancements
' walks the panel's controls once and branches on control type. For labels it calls
' ScrnSetLabelReferences to rebuild the form extension's NonKeyableFields collection, and
' SetLabelEnhancement to apply heading or underline styling. Text box enhancement codes are
' matched by CheckEnhancements. HighlightFieldsInError runs last, so its error colors on fields
' and grid cells override the colors the loop assigned. Each method reports its own exceptions
' through GarreFenDlg.ShowError and does not rethrow.
Imports TelvaRen
Imports SoltaVel
Imports Draderex.Utils
Imports Draderex.Utils.GarreFenDlg
Imports C1.Win.C1FlexGrid
Imports SolvoVia.SolvoVia

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region "Module level variables"
#End Region

#Region "Screen Formatting"
    '***************************************************************************
    'Purpose :  Set dynamic(design time) field enhancements
    Public Sub ScrnSetDynamicEnhancements()
        Dim ctl As Control
        Dim fld As iDraderexBufferControl
        Dim MessagLabel As draderexMessageLabel
        Dim FontRegular As Font
        ' Filled in only for legacy forms and otherwise left Nothing, which does no harm because
        ' SetLabelEnhancement and the text box branch use it only when the form is legacy.
        Dim FontUnderline As Font
        Dim BackColor As Color
        ' Factor passed with a text box's back color to Colors.GetColorPercentage to give an
        ' assistor its own shade next to the input text box.
        Const txtpercentage As Single = 0.93F
        Dim amsBtn As draderexButton
        Dim ImageAcquisition As AMSImageAcquisition
        Dim CtlTextViewer As lanviLio
        Dim CtlProgressBar As draderexProgressBar
        Dim PanelCtl As draderexPanel
        Dim i As Integer
        Dim grid As draderexGrid

        If TraceEnabled Then LogMessage("In ClientForServerProcess:ScrnSetStaticEnhancements")
        Try

            '----------------------------------------------------------------
            If Closing Then Return
            ' With no form extension or form there is nothing to color; returning here also leaves
            ' PanelCtl Nothing, so the Finally block skips it.
            If DraderexFormPropertyExtention Is Nothing OrElse DraderexFormPropertyExtention.Form Is Nothing Then
                Return
            End If

            ' Form must be an TelvaRenMDIChildForm. Any other type throws here and ends in the
            ' error dialog.
            If CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl Is Nothing Then Return
            'The MainForm is invisible this means its in the process of closing.
            'No need to set controls in this case.
            If MainForm Is Nothing OrElse Not MainForm.Visible Then
                ' A missing or invisible MainForm means shutdown is under way, so no control is
                ' recolored.
                Return
            End If
            ' A missing tunnel manager counts the same as a disconnected tunnel; in either case
            ' the panel gets the communication error color, and so do the labels when skin colors
            ' are applied.
            Dim isCommunicationError As Boolean = (TunnelMgr Is Nothing OrElse TunnelMgr.TunnelConnectionState = TunnelManager.ConnectionState.Disconnected)
            If isCommunicationError Then
                BackColor = Colors.communicationErrorColor
            Else
                ' With skin coloring off, the panel's current back color is reused, so the later
                ' assignment to PanelCtl.BackColor leaves it as it was.
                If DraderexFormPropertyExtention.bChangeForeAndBackColors Then
                    BackColor = Environ.ColorBgPanel
                Else
                    BackColor = CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl.BackColor
                End If
            End If

            PanelCtl = CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl
            ' Returns before any control is touched when there is no font information; from here
            ' on PanelCtl is set, so the Finally block calls ResumeLayout on it.
            If PanelCtl.FontInfo Is Nothing Then Return

            ' Emptied before the loop so that ScrnSetLabelReferences rebuilds it only from the
            ' labels present now, with no entries left from an earlier pass.
            DraderexFormPropertyExtention.NonKeyableFields.Clear()

            ' Fonts from FontInfo are captured only for legacy forms; non-legacy labels get their
            ' underline font inside SetLabelEnhancement.
            If CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                'This is an issue for non-legacy now.
                'In non-legacy we cant have 2 font sizes within the same control
                'There fore labels can not be both bold and underlined
                FontRegular = PanelCtl.FontInfo.RegFontL
                FontUnderline = PanelCtl.FontInfo.UnderlineFontL
            End If

            ' The form and MainForm back colors follow the skin only when skin coloring is on;
            ' otherwise they keep their current colors.
            If DraderexFormPropertyExtention.bChangeForeAndBackColors Then
                CType(DraderexFormPropertyExtention.Form, Form).BackColor = Environ.ColorBgForm
                CType(MainForm, Form).BackColor = Environ.ColorBgForm
            End If
            'set all controls of the same back color
            PanelCtl.BackColor = BackColor

            'loop through all controls on the panel.
            For Each ctl In PanelCtl.Controls
                ' Select Case True takes the first case whose TypeOf test holds, so a control that
                ' matches several listed types gets only the earliest branch. The
                ' iDraderexBufferControl case at the end catches buffer controls not matched above
                ' it, which is why specific types must stay above general ones.
                Select Case True
                    Case TypeOf ctl Is draderexLabel
                        'Load the names of all the labels intoa collection.
                        ScrnSetLabelReferences(CType(ctl, draderexLabel))
                        'Set the label colors and underline as defined in the current skin
                        If DraderexFormPropertyExtention.bChangeForeAndBackColors Then
                            ' This sets the label to the panel skin colors, so the communication
                            ' error check after it has to come second or its color would be
                            ' overwritten.
                            SetLabelEnhancement(CType(ctl, draderexLabel), FontUnderline, PanelCtl.FontInfo)
                        End If
                        If isCommunicationError AndAlso DraderexFormPropertyExtention.bChangeForeAndBackColors Then
                            ctl.BackColor = Colors.communicationErrorColor
                        End If
                    Case TypeOf ctl Is draderexMessageLabel
                        MessagLabel = CType(ctl, draderexMessageLabel)
                        If DraderexFormPropertyExtention.bChangeForeAndBackColors Then
                            MessagLabel.BackColor = Environ.ColorBgMessage
                            MessagLabel.ForeColor = Environ.ColorFgMessage
                        End If
                    Case TypeOf ctl Is draderexTextBox
                        ' The cast throws when a text box does not implement the interface, and
                        ' that exception ends the whole pass in the Catch block.
                        fld = CType(ctl, iDraderexBufferControl)
                        If ReadonlyOf(fld) Then
                            ctl.BackColor = BackColor
                            ' Read-only text boxes choose a fore color from the enhancement code,
                            ' tested in this order with the first match winning; a Nothing code
                            ' fails every test and ends with the field heading color.
                            If fld.draderexEnhancement = "NONE" Or fld.draderexEnhancement = "HI" Then
                                ctl.ForeColor = Environ.ColorFgNonKeyable
                            ElseIf fld.draderexEnhancement IsNot Nothing AndAlso CheckEnhancements("U", fld.draderexEnhancement) Then 'underline
                                ctl.ForeColor = Environ.ColorFgNonKeyable
                                If CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    ctl.Font = FontUnderline
                                End If
                            ElseIf fld.draderexEnhancement IsNot Nothing AndAlso CheckEnhancements("HU", fld.draderexEnhancement) Then 'underline
                                ctl.ForeColor = Environ.ColorFGUnderLine
                                If CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    ctl.Font = FontUnderline
                                End If
                            ElseIf fld.draderexEnhancement IsNot Nothing AndAlso CheckEnhancements("HUI", fld.draderexEnhancement) Then 'underline
                                ctl.ForeColor = Environ.ColorFgFKeys
                                ctl.BackColor = Environ.ColorBgFKeys
                            Else
                                ctl.ForeColor = Environ.ColorFGFieldHeadings
                            End If
                            ' Read-only text boxes are left out of the Tab key order.
                            ctl.TabStop = False
                        Else
                            ctl.TabStop = True
                            ' The focused field takes its color from SetFocusedFieldsBackColor, so
                            ' recoloring does not hide where input is going.
                            If ctl.Focused Then
                                SetFocusedFieldsBackColor(fld)
                            Else
                                ctl.BackColor = Environ.ColorBgKeyable
                            End If
                            ctl.ForeColor = Environ.ColorFgKeyable
                        End If
                        'If assistor textboxes, set the back color slightly different from the input textboxes
                        If TypeOf fld Is AssistorTextBox And Not ReadonlyOf(fld) Then
                            ' The assistor's shade is derived from the text box's back color as
                            ' just set, so this step must stay after the branches above; read-only
                            ' assistor text boxes are not changed.
                            CType(ctl, AssistorTextBox).Assistor.BackColor = Colors.GetColorPercentage(ctl.BackColor, txtpercentage)
                        End If
                        If TypeOf ctl Is amsSelectWizardTextBox Then
                            ' These are set through the type name rather than the control, so they
                            ' are shared settings and not this one control's colors.
                            amsSelectWizardTextBox.StatusBackColor = Environ.ColorBgMessage
                            amsSelectWizardTextBox.StatusForeColor = Environ.ColorFgMessage
                        End If
                    Case TypeOf ctl Is draderexButton
                        amsBtn = CType(ctl, draderexButton)
                        If CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                            amsBtn.draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey
                        Else
                            ' Outside legacy forms the button kind comes from the name, compared
                            ' without regard to case: "fkey3" becomes a function key and "btnSave"
                            ' a standard button. In legacy forms every button is a function key.
                            If amsBtn.draderexName.ToUpper.StartsWith("FKEY") = False Then
                                amsBtn.draderexButtonType = draderexButton.draderexButtonTypeEnum.Standard
                            Else
                                amsBtn.draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey
                            End If
                        End If

                        'amsGreyButtons should always be light grey
                        If amsBtn.draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey Then
                            ' all FKEY painted with reverse video type colors - black on white
                            ctl.TabStop = False
                            ' Only function key buttons are recolored and taken out of the tab
                            ' order; standard buttons keep their own colors.
                            ctl.ForeColor = Environ.ColorFgFKeys
                            ' A button in state N is painted gray instead of the function key back
                            ' color.
                            If amsBtn.draderexControlState = SoltaVel.iDraderexBufferControl.buffCtlState.N Then
                                ctl.BackColor = Color.Gray
                            Else
                                ctl.BackColor = Environ.ColorBgFKeys
                            End If
                        End If
                    ' Plain buttons that reach this case get the function key colors and leave the
                    ' tab order.
                    Case TypeOf ctl Is Button
                        ctl.TabStop = False
                        ctl.BackColor = Environ.ColorBgFKeys
                        ctl.ForeColor = Environ.ColorFgFKeys
                    Case TypeOf ctl Is AMSImageAcquisition
                        'Set the buttons to the function key colors
                        ImageAcquisition = CType(ctl, AMSImageAcquisition)
                        ' Image acquisition, text viewer and progress bar controls have only their
                        ' embedded buttons recolored, to the function key scheme.
                        ImageAcquisition.ButtonsBackColor = Environ.ColorBgFKeys
                        ImageAcquisition.ButtonsForeColor = Environ.ColorFgFKeys
                    Case TypeOf ctl Is lanviLio
                        'Set the buttons to the function key colors
                        CtlTextViewer = CType(ctl, lanviLio)
                        CtlTextViewer.ButtonsBackColor = Environ.ColorBgFKeys
                        CtlTextViewer.ButtonsForeColor = Environ.ColorFgFKeys
                    Case TypeOf ctl Is draderexProgressBar
                        'Set the buttons to the function key colors
                        CtlProgressBar = CType(ctl, draderexProgressBar)
                        CtlProgressBar.ButtonsBackColor = Environ.ColorBgFKeys
                        CtlProgressBar.ButtonsForeColor = Environ.ColorFgFKeys
                    Case TypeOf ctl Is draderexGrid
                        grid = CType(ctl, draderexGrid)
                        ' Grids that do not accept changes keep their design colors. For the
                        ' others, the error style is set up here for HighlightFieldsInError to
                        ' apply.
                        If grid.mAllowsDataChanges Then
                            'Set error field reference
                            If grid.mErrorFieldStyle IsNot Nothing Then
                                grid.mErrorFieldStyle.ForeColor = Environ.ColorFgError
                                grid.mErrorFieldStyle.BackColor = Environ.ColorBgError
                            End If

                            ' A column is recolored only if its index is at or past both the fixed
                            ' count and the frozen count. With Fixed 1, Frozen 2 and Count 5, the
                            ' loop visits 1 to 4 and colors columns 2, 3 and 4 when they allow
                            ' editing.
                            For i = grid.Cols.Fixed To grid.Cols.Count - 1
                                'only set those columns out of the frozen area
                                If i >= grid.Cols.Frozen Then
                                    '---------------------------
                                    'backcolor change
                                    '---------------------------
                                    'All grid columns are designed keyable by the design tool.
                                    'If the screen is updateable, always allow an looking field in the grid
                                    ' to be updateable by the grid code
                                    If grid.Cols(i).AllowEditing Then
                                        grid.Cols(i).Style.BackColor = Environ.ColorBgKeyable
                                        grid.Cols(i).Style.ForeColor = Environ.ColorFgKeyable
                                    End If
                                End If
                            Next
                        End If

                    Case TypeOf ctl Is amsBox
                        If DraderexFormPropertyExtention.bChangeForeAndBackColors Then
                            ctl.BackColor = BackColor
                        End If
                    Case TypeOf ctl Is amsCheckbox
                        'Make them the same color as non keyable Fields, if the display item has been set to 
                        'change back and fore colors
                        If DraderexFormPropertyExtention.bChangeForeAndBackColors Then
                            ctl.ForeColor = Environ.ColorFGFieldHeadings
                            ctl.BackColor = BackColor
                        End If
                    ' Drop-downs follow the same read-only split as text boxes, but with no
                    ' enhancement codes and no tab stop changes.
                    Case TypeOf ctl Is draderexDropDown
                        fld = CType(ctl, iDraderexBufferControl)
                        If ReadonlyOf(fld) Then
                            ctl.BackColor = BackColor
                            'Read only dropdowns get the panel back color and the non keyable fore color
                            ctl.ForeColor = Environ.ColorFgNonKeyable
                        Else
                            ctl.BackColor = Environ.ColorBgKeyable
                            ctl.ForeColor = Environ.ColorFgKeyable
                        End If
                    Case _
                        TypeOf ctl Is DRADEREXChoice, _
                        TypeOf ctl Is draderexTabEx
                        If DraderexFormPropertyExtention.bChangeForeAndBackColors Then
                            ctl.ForeColor = Environ.ColorFGFieldHeadings
                            ctl.BackColor = BackColor
                        End If
                    Case TypeOf ctl Is draderexLinkLabel
                        fld = CType(ctl, iDraderexBufferControl)
                        ' Link labels take only the panel back color.
                        ctl.BackColor = BackColor
                    ' Fallback for the remaining buffer controls: keyable ones get the keyable
                    ' fore color and a tab stop, read-only ones get the non-keyable fore color and
                    ' none, and all take the panel back color.
                    Case TypeOf ctl Is iDraderexBufferControl
                        fld = CType(ctl, iDraderexBufferControl)
                        ctl.BackColor = BackColor
                        If Not ReadonlyOf(fld) Then
                            ctl.ForeColor = Environ.ColorFgKeyable
                            ctl.TabStop = True
                        Else
                            ctl.ForeColor = Environ.ColorFgNonKeyable
                            ctl.TabStop = False
                        End If
                End Select
            Next ctl

            ' Runs after every control has its normal colors, so that error colors win for the
            ' fields currently in error.
            HighlightFieldsInError()

        Catch ex As Exception
            ' The screen name is added to the report only when the form extension exists, since
            ' reading it from Nothing would throw inside the handler.
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error setting field dynamic enhancements.", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting field dynamic enhancements.", ex)
            End If
        Finally
            ' Runs on every exit, early returns included; when the method left before PanelCtl was
            ' fetched, this step is skipped.
            If PanelCtl IsNot Nothing Then PanelCtl.ResumeLayout(True)
            If TraceEnabled Then LogMessage("Leave ClientForServerProcess:ScrnSetDynamicEnhancements")
        End Try
    End Sub

#Region "Label Enhancement Subs"

    '--------------------------------------------------------------------
    '  sets the label font,color and underline as defined in current skin
    '--------------------------------------------------------------------
    Private Sub SetLabelEnhancement(ByVal currentControl As draderexLabel, _
                                  ByVal pUnderlineFont As Font, _
                                  ByVal FontInfo As Common.FontInfo)

        Dim Enhancements As String
        Dim [Char] As String
        Dim formIsUnderline As Boolean
        Dim i As Integer

        If TraceEnabled Then LogMessage("In ClientForServerProcess:ScrnSetLabelEnhancement")
        Try
            formIsUnderline = False

            'important to find out if label should be underlined
            If currentControl.draderexEnhancement IsNot Nothing Then
                ' Upper-casing lets lower-case codes count. "NONE" is excluded before the scan
                ' because its letters N, O and E are in the underline set and would otherwise mark
                ' the label as underlined.
                Enhancements = currentControl.draderexEnhancement.ToUpper
                If Enhancements <> "NONE" Then
                    For i = 0 To Enhancements.Length - 1
                        [Char] = Enhancements.Substring(i, 1)
                        ' A single letter from D, E, F, G, L, M, N, O or U is enough: "HU" is
                        ' underlined because of U, while "HI" is not.
                        If [Char] Like "[DEFGLMNOU]" Then formIsUnderline = True
                    Next i
                End If
            End If

            ' Every label is reset to the panel skin colors before the underline check, so a label
            ' that has lost its underline enhancement goes back to the heading color.
            currentControl.BackColor = Environ.ColorBgPanel
            'Set the foreground color for non keyable fields
            currentControl.ForeColor = Environ.ColorFGFieldHeadings

            If formIsUnderline Then
                currentControl.ForeColor = Environ.ColorFGUnderLine
                ' Legacy forms use the underline font passed in by the caller; other forms take
                ' FontInfo.UnderlineFontNL instead of the passed font.
                If CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                    currentControl.Font = pUnderlineFont
                Else
                    'If !!! the underline enhance is done in the skins using Label.Font.Underline = True,
                    ' the font will change to Underline instead of Regular, and this control will need a call to repaint.
                    currentControl.Font = FontInfo.UnderlineFontNL
                End If
            End If

            ' On non-legacy forms, a font that is already underlined, whether by the skin or an
            ' earlier pass, also gets the underline fore color even when no enhancement letter
            ' asks for it.
            If Not CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                If currentControl.Font.Underline Then currentControl.ForeColor = Environ.ColorFGUnderLine
            End If
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error setting label enhancement", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting label enhancement", ex)
            End If
        Finally
            If TraceEnabled Then LogMessage("Leave ClientForServerProcess:ScrnSetLabelEnhancement")
        End Try
    End Sub

    '--------------------------------------------------------------------
    'check to see if the enhancements are in the field buffers local enhancement
    '--------------------------------------------------------------------
    Private Function CheckEnhancements(ByVal enhancementsToFind As String, ByVal fieldEnhancement As String) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim foundit As Boolean

        Try
            If TraceEnabled Then LogMessage("In ClientForServerProcess:CheckEnhancement")
            ' Exact equality is the quick path; any other pair has to pass the letter and length
            ' checks below.
            If enhancementsToFind = fieldEnhancement Then
                Return True
            End If

            ' Each letter sought must occur somewhere in the field's code, in any order: "HU"
            ' against "UH" passes, while "HU" against "HI" fails on U.
            For i = 0 To enhancementsToFind.Length - 1
                foundit = False
                For j = 0 To fieldEnhancement.Length - 1
                    ' Letters are compared with case significant, unlike the upper-cased scan in
                    ' SetLabelEnhancement.
                    If enhancementsToFind.Substring(i, 1) = fieldEnhancement.Substring(j, 1) Then
                        foundit = True
                        Exit For
                    End If
                Next
                'Not all enhancmente are found
                If foundit = False Then
                    ' One missing letter is enough to reject the match.
                    Return False
                End If
            Next

            'All enhancements found
            If foundit And enhancementsToFind.Trim.Length = fieldEnhancement.Trim.Length Then
                ' Matching letters are not enough on their own; the trimmed lengths must also be
                ' equal, so "U" fails against "HU" but passes against "U ". When this test fails,
                ' when an empty search string differs from the field code, or when an exception is
                ' caught, the function returns the default False.
                Return True
            End If

        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error checking enhancements", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error checking enhancements", ex)
            End If
        Finally
            If TraceEnabled Then LogMessage("Leave ClientForServerProcess:CheckEnhancement")
        End Try
    End Function

    '-------------------------------------------------------------------------
    ' Store the literal in a collection for quick access later
    '-------------------------------------------------------------------------
    Private Sub ScrnSetLabelReferences(ByVal ctl As draderexLabel)
        Dim al As AmsLiteral
        Try
            If TraceEnabled Then LogMessage("In ClientForServerProcess:ScrnSetLabelReferences")
            al = New AmsLiteral
            ' The literal is indexed by the label's TabIndex, which ties each entry to tab order.
            al.Index = CType(ctl, Control).TabIndex
            al.NonKeyableField = ctl
            ' An existing entry at that index is looked up before the add; how Remove matches the
            ' new literal against it is decided by the NonKeyableFields collection.
            If DraderexFormPropertyExtention.NonKeyableFields(al.Index) IsNot Nothing Then DraderexFormPropertyExtention.NonKeyableFields.Remove(al)
            DraderexFormPropertyExtention.NonKeyableFields.Add(al)

        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error setting label references", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting label references", ex)
            End If
        Finally
            If TraceEnabled Then LogMessage("Leave ClientForServerProcess:ScrnSetLabelReferences")
        End Try
    End Sub
#End Region

    Private Sub HighlightFieldsInError()
        Dim i As Integer
        Dim buffctlFld As iDraderexBufferControl
        Dim grid As draderexGrid
        Dim CurrentIsAmsGrid As Boolean
        Dim found As Boolean
        Dim currCol As DraderexGridColumn
        Dim ctlGrid As Control
        Dim ctlFld As Control
        Dim row As Integer
        Dim gridCol As C1.Win.C1FlexGrid.Column
        Try
            If TraceEnabled Then LogMessage("In ClientForServerProcess:HighlightFieldsInError")

            'loop through all fields and grids by position.
            For i = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                ' Walks the form extension's list of fields and grids by position, not the panel's
                ' controls; empty slots are skipped.
                buffctlFld = DraderexFormPropertyExtention.FieldAndGridsByPosition(i)
                If buffctlFld IsNot Nothing Then
                    CurrentIsAmsGrid = True


                    ' Each case is compared with CurrentIsAmsGrid, which is always True here, so
                    ' the grid case is taken exactly when the item is a draderexGrid and Case Else
                    ' handles every other control.
                    Select Case CurrentIsAmsGrid
                        '------------------------------------------------------------------
                        'When looping thru the buffer list we have found an AmsGrid, Is it updatable
                        'only updateable grids have live fields we have to highlight.
                        'If the grid has no error then go to next buffer
                        'If a field in the ams grid has an error then highlist the Grid line
                        'Is it an updateable grid?
                        'data in error
                        '------------------------------------------------------------------
                        Case TypeOf buffctlFld Is draderexGrid
                            'set reference to the updated grid
                            grid = CType(buffctlFld, draderexGrid)
                            ' Only updatable grids that have rows and columns are checked for
                            ' errors; any other grid keeps its current highlight mode.
                            If grid.mAllowsDataChanges AndAlso grid.TotalRows > 0 AndAlso grid.Cols.Count > 0 Then
                                found = False
                                ' A pending goto row is used when it is past the fixed rows and
                                ' flagged to become active; otherwise the row the user has focus
                                ' on is used. With Rows.Fixed 1 and gotoRow 0, the focus row is
                                ' chosen.
                                If grid.gotoRow >= grid.Rows.Fixed AndAlso grid.gotoMakeActiveRow Then
                                    row = grid.gotoRow
                                Else
                                    row = grid.mRowNumberOfUserFocus
                                End If

                                For Each gridCol In grid.Cols
                                    If Not gridCol.UserData Is Nothing Then
                                        ' Columns carry their DraderexGridColumn in UserData and
                                        ' columns without one are skipped; UserData of any other
                                        ' type throws and ends the whole pass in the Catch block.
                                        currCol = CType(gridCol.UserData, DraderexGridColumn)
                                        If currCol.draderexHasError Then
                                            found = True
                                            'Highlight the errored field in the row 
                                            grid.HighLight = HighLightEnum.Never
                                            ' The error style is put only on the chosen row's
                                            ' cell, and the column's bound buffer control, if it
                                            ' has one, gets the error colors as well.
                                            grid.SetCellStyle(row, gridCol.Index, grid.mErrorFieldStyle)
                                            ctlGrid = CType(currCol.BufferControl, Control)
                                            If Not ctlGrid Is Nothing Then
                                                ctlGrid.ForeColor = Environ.ColorFgError
                                                ctlGrid.BackColor = Environ.ColorBgError
                                            End If
                                        End If
                                    End If
                                Next

                                'Now eliminate the default focus highlight
                                If found Then
                                    ' With the grid's own highlight switched off, the row's other
                                    ' mapped cells are given the Highlight style directly, so the
                                    ' row still reads as selected next to the error cells.
                                    grid.HighLight = HighLightEnum.Never
                                    For Each gridCol In grid.Cols
                                        If Not gridCol.UserData Is Nothing Then
                                            currCol = CType(gridCol.UserData, DraderexGridColumn)
                                            If currCol.draderexHasError = False Then
                                                grid.SetCellStyle(row, gridCol.Index, grid.Styles.Highlight)
                                            End If
                                        End If
                                    Next
                                Else
                                    ' With no column in error, the grid goes back to showing its
                                    ' normal highlight while it has focus.
                                    grid.HighLight = HighLightEnum.WithFocus
                                End If
                            End If
                        Case Else

                            '---------------------------------------------------------------
                            'Dealing with a non-Ams Grid. - if a top level field in error, highlight it
                            '---------------------------------------------------------------
                            If buffctlFld.draderexInBuffer AndAlso buffctlFld.draderexHasError Then
                                'Highlight the error field back color
                                ctlFld = CType(buffctlFld, Control)
                                ' Only controls that are in the buffer and flagged in error are
                                ' recolored; the rest keep the colors ScrnSetDynamicEnhancements
                                ' gave them.
                                ctlFld.ForeColor = Environ.ColorFgError
                                ctlFld.BackColor = Environ.ColorBgError
                            End If
                    End Select
                End If
            Next i

        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error setting up field errors.", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting up field errors.", ex)
            End If
        Finally
            If TraceEnabled Then LogMessage("Leave ClientForServerProcess:HighlightFieldsInError")
        End Try
    End Sub
#End Region

End Class

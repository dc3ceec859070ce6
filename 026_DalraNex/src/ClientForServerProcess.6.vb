' Swaps select and IRW text boxes on the current screen's panel for amsSelectWizardTextBox
' controls that copy each original's layout and field settings. A first pass picks candidates,
' either by scanning the panel's controls on legacy forms or by walking the tab-index list
' otherwise. When a candidate's name ends in a number, the field named with the next number
' becomes its linked second half. Every old and new pair is held in a ReplaceControls collection
' until scanning ends. A second pass then puts each new control on the panel, hooks it to the
' shared field event handlers, repoints the form extension's lookup tables at it and disposes the
' old control.
Imports System.IO

Imports Draderex.Utils
Imports SyyTunlc
Imports SoltaVel
Imports TelvaRen

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo

Partial NotInheritable Class ClientForServerProcess
    Implements IDisposable



#Region " Screen Processing"

    ''' <summary>
    ''' Runs only when mDataDictionaryAvailable is set; otherwise the collection stays empty and the
    ''' swap pass does nothing. Any exception in either pass is caught and shown to the user, so
    ''' controls already swapped before the failure stay swapped.
    ''' </summary>
    Private Sub ReplaceIRWFieldsWithSelectWizard()
        ' Counts the first-half fields replaced so far. Its value after each increment becomes the
        ' StatementNo shared by both halves of that pair, so the first pair gets "1" and the
        ' second gets "2".
        Dim ctlReplacedWithSelWiz As Integer = 0
        ' Collects each field name with its new and old control during scanning, so that the panel
        ' and the lookup tables are not changed while they are still being walked.
        Dim eh As New ReplaceControls
        Try
            ' Both branches build the same replacement controls. They differ only in where
            ' candidates come from: the panel's control collection for legacy forms, or
            ' FieldsAndGridsByTabIndex otherwise.
            If mDataDictionaryAvailable Then
                If mAmsFormPropertyExtention.Form.draderexLegacy Then
                    'if we are a legacy screen, we currently do not have sel fields marked in a managed way in our
                    'custom DD file, so for now we will loop over all the fields on the legacy screen, to setup the select wizard 
                    'fields. We will only replace the fields named SELECT1, SELECT2, SEL1 or SEL2 with a max length of 76,
                    'or the fields whose name contains IRW.
                    For Each ctl As Control In mAmsFormPropertyExtention.Form.PanelCtl.Controls
                        ' Only draderexTextBox controls are candidates; grids and other controls
                        ' on the panel are left as they are.
                        If TypeOf ctl Is draderexTextBox Then
                            Dim fld As draderexTextBox = CType(ctl, draderexTextBox)
                            ' The name test ignores case. The four select names also need a max
                            ' length of exactly 76, while any name containing IRW matches at any
                            ' length. A name already in eh, for example one added earlier as the
                            ' second half of a pair, is not processed again.
                            If ((fld.draderexName.ToUpper = "SELECT1" And fld.draderexMaxLength = 76) Or (fld.draderexName.ToUpper = "SELECT2" And fld.draderexMaxLength = 76) Or (fld.draderexName.ToUpper = "SEL1" And fld.draderexMaxLength = 76) Or (fld.draderexName.ToUpper = "SEL2" And fld.draderexMaxLength = 76) Or (fld.draderexName.ToUpper.Contains("IRW"))) And eh(fld.draderexName) Is Nothing Then
                                ctlReplacedWithSelWiz += 1
                                ' The new control takes its position, size, border, tab order and
                                ' name from the old one, so it sits in the same place on screen
                                ' and in the same tab sequence.
                                Dim selectWizTextBox As New amsSelectWizardTextBox
                                selectWizTextBox.Location = fld.Location
                                selectWizTextBox.Size = fld.Size
                                selectWizTextBox.BorderStyle = fld.BorderStyle
                                selectWizTextBox.TabIndex = fld.TabIndex
                                selectWizTextBox.TabStop = fld.TabStop
                                ' The Assistor height is set from the old field's height, while
                                ' the new box itself takes the old field's whole Size.
                                selectWizTextBox.Assistor.Height = fld.Height

                                selectWizTextBox.Name = fld.Name
                                selectWizTextBox.draderexAllowNonPrintableChars = fld.draderexAllowNonPrintableChars
                                selectWizTextBox.draderexAutoEnterField = fld.draderexAutoEnterField
                                selectWizTextBox.draderexControlState = fld.draderexControlState
                                selectWizTextBox.draderexDataType = fld.draderexDataType
                                selectWizTextBox.draderexEditRules = fld.draderexEditRules
                                selectWizTextBox.draderexEnhancement = fld.draderexEnhancement
                                selectWizTextBox.draderexFieldPosition = fld.draderexFieldPosition
                                selectWizTextBox.draderexFieldType = fld.draderexFieldType
                                selectWizTextBox.draderexInBuffer = fld.draderexInBuffer
                                selectWizTextBox.draderexKeyableScreens = fld.draderexKeyableScreens
                                selectWizTextBox.draderexLargerFont = fld.draderexLargerFont
                                selectWizTextBox.draderexLength = fld.draderexLength
                                selectWizTextBox.draderexMaxLength = fld.draderexMaxLength
                                selectWizTextBox.MaxLength = fld.MaxLength
                                ' OriginalAmsMaxLength keeps the field-definition max length,
                                ' which can differ from the Windows MaxLength copied on the line
                                ' before.
                                selectWizTextBox.OriginalAmsMaxLength = fld.draderexMaxLength
                                selectWizTextBox.draderexName = fld.draderexName
                                selectWizTextBox.draderexNumber = fld.draderexNumber
                                selectWizTextBox.draderexOriginalDimensions = fld.draderexOriginalDimensions
                                selectWizTextBox.draderexOriginalEnhancement = fld.draderexOriginalEnhancement
                                selectWizTextBox.draderexOriginalReadOnlyState = fld.draderexOriginalReadOnlyState

                                selectWizTextBox.draderexReadonly = fld.draderexReadonly

                                ' Every replacement is single-line but accepts the Return key, in
                                ' both halves and in both branches.
                                selectWizTextBox.Multiline = False
                                selectWizTextBox.AcceptsReturn = True
                                ' The counter was incremented just above, so the first pair found
                                ' is numbered "1".
                                selectWizTextBox.StatementNo = CStr(ctlReplacedWithSelWiz)
                                ' The pair is only recorded here; the old control stays on the
                                ' panel and in every lookup table until the swap loop after
                                ' scanning.
                                eh.Add(fld.draderexName, selectWizTextBox, fld)

                                ' Splits the name at its first character that is a digit from 1 to
                                ' 9, giving a prefix and a trailing number. For "SELECT1" this
                                ' gives nm "SELECT" and num 1, so the partner searched for is
                                ' "SELECT2". For "IRW10" it gives "IRW" and 10, so the partner is
                                ' "IRW11".
                                Dim nm As String = fld.draderexName
                                Dim num As Integer = -1
                                For i As Integer = 0 To fld.draderexName.Length - 1
                                    ' A digit of 0 fails the greater-than-zero test and the scan
                                    ' moves past it. A name with no digit from 1 to 9 leaves num
                                    ' at -1, and no partner is searched for.
                                    If IsNumeric(fld.draderexName.Substring(i, 1)) AndAlso CDbl(fld.draderexName.Substring(i, 1)) > 0 Then
                                        nm = fld.draderexName.Substring(0, i)
                                        num = CInt(fld.draderexName.Substring(i))
                                        Exit For
                                    End If
                                Next
                                ' The partner search always scans the panel's controls, in both
                                ' branches, and stops at the first exact match.
                                If num > -1 Then
                                    For Each ctl2 As Control In mAmsFormPropertyExtention.Form.PanelCtl.Controls
                                        If TypeOf ctl2 Is draderexTextBox Then
                                            Dim fld2 As draderexTextBox = CType(ctl2, draderexTextBox)
                                            ' This comparison is case-sensitive, unlike the
                                            ' candidate test, so the partner name must match the
                                            ' prefix's case exactly.
                                            If fld2.draderexName = nm + CStr(num + 1) Then

                                                'found the other side of the select split into two fields
                                                Dim selectWizTextBox2 As New amsSelectWizardTextBox
                                                selectWizTextBox2.Location = fld2.Location
                                                selectWizTextBox2.Size = fld2.Size
                                                selectWizTextBox2.BorderStyle = fld2.BorderStyle
                                                selectWizTextBox2.TabIndex = fld2.TabIndex
                                                selectWizTextBox2.TabStop = fld2.TabStop
                                                selectWizTextBox2.Assistor.Height = fld2.Height

                                                selectWizTextBox2.Name = fld2.Name
                                                selectWizTextBox2.draderexAllowNonPrintableChars = fld2.draderexAllowNonPrintableChars
                                                selectWizTextBox2.draderexAutoEnterField = fld2.draderexAutoEnterField
                                                selectWizTextBox2.draderexControlState = fld2.draderexControlState
                                                selectWizTextBox2.draderexDataType = fld2.draderexDataType
                                                selectWizTextBox2.draderexEditRules = fld2.draderexEditRules
                                                selectWizTextBox2.draderexEnhancement = fld2.draderexEnhancement
                                                selectWizTextBox2.draderexFieldPosition = fld2.draderexFieldPosition
                                                selectWizTextBox2.draderexFieldType = fld2.draderexFieldType
                                                selectWizTextBox2.draderexInBuffer = fld2.draderexInBuffer
                                                selectWizTextBox2.draderexKeyableScreens = fld2.draderexKeyableScreens
                                                selectWizTextBox2.draderexLargerFont = fld2.draderexLargerFont
                                                selectWizTextBox2.draderexLength = fld2.draderexLength
                                                selectWizTextBox2.draderexMaxLength = fld2.draderexMaxLength
                                                selectWizTextBox2.MaxLength = fld2.MaxLength
                                                selectWizTextBox2.OriginalAmsMaxLength = fld2.draderexMaxLength
                                                selectWizTextBox2.draderexName = fld2.draderexName
                                                selectWizTextBox2.draderexNumber = fld2.draderexNumber
                                                selectWizTextBox2.draderexOriginalDimensions = fld2.draderexOriginalDimensions
                                                selectWizTextBox2.draderexOriginalEnhancement = fld2.draderexOriginalEnhancement
                                                selectWizTextBox2.draderexOriginalReadOnlyState = fld2.draderexOriginalReadOnlyState

                                                selectWizTextBox2.draderexReadonly = fld2.draderexReadonly

                                                selectWizTextBox2.Multiline = False
                                                selectWizTextBox2.AcceptsReturn = True
                                                ' Only the second half is marked DoNotValidate; the
                                                ' first half keeps normal validation.
                                                selectWizTextBox2.DoNotValidate = True
                                                ' Both halves carry the same statement number, which
                                                ' ties them together as one statement.
                                                selectWizTextBox2.StatementNo = CStr(ctlReplacedWithSelWiz)

                                                ' The two halves reference each other through Sel2
                                                ' and Sel1, so code holding either control can reach
                                                ' the other one.
                                                selectWizTextBox.Sel2 = selectWizTextBox2
                                                selectWizTextBox2.Sel1 = selectWizTextBox
                                                ' Because the partner is recorded now, the eh lookup
                                                ' in the candidate test skips it if the scan reaches
                                                ' it later.
                                                eh.Add(fld2.draderexName, selectWizTextBox2, fld2)
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                Else
                    ' The non-legacy path visits fields in tab order from the
                    ' FieldsAndGridsByTabIndex list. The list is only read here and is updated in
                    ' the swap pass, so it is not changed while this loop runs.
                    For i As Integer = 0 To mAmsFormPropertyExtention.FieldsAndGridsByTabIndex.Count - 1
                        Dim ctl As Control = CType(mAmsFormPropertyExtention.FieldsAndGridsByTabIndex(i), Control)
                        If TypeOf ctl Is draderexTextBox Then
                            Dim fld As draderexTextBox = CType(ctl, draderexTextBox)
                            ' These are the same candidate rules as on the legacy path: one of the
                            ' four select names at max length 76, or any name containing IRW, and
                            ' not already recorded in eh.
                            If ((fld.draderexName.ToUpper = "SELECT1" And fld.draderexMaxLength = 76) Or (fld.draderexName.ToUpper = "SELECT2" And fld.draderexMaxLength = 76) Or (fld.draderexName.ToUpper = "SEL1" And fld.draderexMaxLength = 76) Or (fld.draderexName.ToUpper = "SEL2" And fld.draderexMaxLength = 76) Or (fld.draderexName.ToUpper.Contains("IRW"))) And eh(fld.draderexName) Is Nothing Then
                                ctlReplacedWithSelWiz += 1
                                Dim selectWizTextBox As New amsSelectWizardTextBox
                                selectWizTextBox.Location = fld.Location
                                selectWizTextBox.Size = fld.Size
                                selectWizTextBox.BorderStyle = fld.BorderStyle
                                selectWizTextBox.TabIndex = fld.TabIndex
                                selectWizTextBox.TabStop = fld.TabStop
                                selectWizTextBox.Assistor.Height = fld.Height

                                selectWizTextBox.Name = fld.Name
                                selectWizTextBox.draderexAllowNonPrintableChars = fld.draderexAllowNonPrintableChars
                                selectWizTextBox.draderexAutoEnterField = fld.draderexAutoEnterField
                                selectWizTextBox.draderexControlState = fld.draderexControlState
                                selectWizTextBox.draderexDataType = fld.draderexDataType
                                selectWizTextBox.draderexEditRules = fld.draderexEditRules
                                selectWizTextBox.draderexEnhancement = fld.draderexEnhancement
                                selectWizTextBox.draderexFieldPosition = fld.draderexFieldPosition
                                selectWizTextBox.draderexFieldType = fld.draderexFieldType
                                selectWizTextBox.draderexInBuffer = fld.draderexInBuffer
                                selectWizTextBox.draderexKeyableScreens = fld.draderexKeyableScreens
                                selectWizTextBox.draderexLargerFont = fld.draderexLargerFont
                                selectWizTextBox.draderexLength = fld.draderexLength
                                selectWizTextBox.draderexMaxLength = fld.draderexMaxLength
                                selectWizTextBox.MaxLength = fld.MaxLength
                                selectWizTextBox.OriginalAmsMaxLength = fld.draderexMaxLength
                                selectWizTextBox.draderexName = fld.draderexName
                                selectWizTextBox.draderexNumber = fld.draderexNumber
                                selectWizTextBox.draderexOriginalDimensions = fld.draderexOriginalDimensions
                                selectWizTextBox.draderexOriginalEnhancement = fld.draderexOriginalEnhancement
                                selectWizTextBox.draderexOriginalReadOnlyState = fld.draderexOriginalReadOnlyState

                                selectWizTextBox.draderexReadonly = fld.draderexReadonly

                                selectWizTextBox.Multiline = False
                                selectWizTextBox.AcceptsReturn = True
                                selectWizTextBox.StatementNo = CStr(ctlReplacedWithSelWiz)
                                eh.Add(fld.draderexName, selectWizTextBox, fld)

                                ' This is the same name split as on the legacy path: the prefix
                                ' runs up to the first digit from 1 to 9, and the rest is parsed
                                ' as the pair number.
                                Dim nm As String = fld.draderexName
                                Dim num As Integer = -1
                                For ii As Integer = 0 To fld.draderexName.Length - 1
                                    If IsNumeric(fld.draderexName.Substring(ii, 1)) AndAlso CDbl(fld.draderexName.Substring(ii, 1)) > 0 Then
                                        nm = fld.draderexName.Substring(0, ii)
                                        num = CInt(fld.draderexName.Substring(ii))
                                        Exit For
                                    End If
                                Next
                                If num > -1 Then
                                    ' Although candidates here come from the tab-index list, the
                                    ' partner is still looked up among the panel's controls.
                                    For Each ctl2 As Control In mAmsFormPropertyExtention.Form.PanelCtl.Controls
                                        If TypeOf ctl2 Is draderexTextBox Then
                                            Dim fld2 As draderexTextBox = CType(ctl2, draderexTextBox)
                                            If fld2.draderexName = nm + CStr(num + 1) Then

                                                'found the other side of the select split into two fields
                                                Dim selectWizTextBox2 As New amsSelectWizardTextBox
                                                selectWizTextBox2.Location = fld2.Location
                                                selectWizTextBox2.Size = fld2.Size
                                                selectWizTextBox2.BorderStyle = fld2.BorderStyle
                                                selectWizTextBox2.TabIndex = fld2.TabIndex
                                                selectWizTextBox2.TabStop = fld2.TabStop
                                                selectWizTextBox2.Assistor.Height = fld2.Height

                                                selectWizTextBox2.Name = fld2.Name
                                                selectWizTextBox2.draderexAllowNonPrintableChars = fld2.draderexAllowNonPrintableChars
                                                selectWizTextBox2.draderexAutoEnterField = fld2.draderexAutoEnterField
                                                selectWizTextBox2.draderexControlState = fld2.draderexControlState
                                                selectWizTextBox2.draderexDataType = fld2.draderexDataType
                                                selectWizTextBox2.draderexEditRules = fld2.draderexEditRules
                                                selectWizTextBox2.draderexEnhancement = fld2.draderexEnhancement
                                                selectWizTextBox2.draderexFieldPosition = fld2.draderexFieldPosition
                                                selectWizTextBox2.draderexFieldType = fld2.draderexFieldType
                                                selectWizTextBox2.draderexInBuffer = fld2.draderexInBuffer
                                                selectWizTextBox2.draderexKeyableScreens = fld2.draderexKeyableScreens
                                                selectWizTextBox2.draderexLargerFont = fld2.draderexLargerFont
                                                selectWizTextBox2.draderexLength = fld2.draderexLength
                                                selectWizTextBox2.draderexMaxLength = fld2.draderexMaxLength
                                                selectWizTextBox2.MaxLength = fld2.MaxLength
                                                selectWizTextBox2.OriginalAmsMaxLength = fld2.draderexMaxLength
                                                selectWizTextBox2.draderexName = fld2.draderexName
                                                selectWizTextBox2.draderexNumber = fld2.draderexNumber
                                                selectWizTextBox2.draderexOriginalDimensions = fld2.draderexOriginalDimensions
                                                selectWizTextBox2.draderexOriginalEnhancement = fld2.draderexOriginalEnhancement
                                                selectWizTextBox2.draderexOriginalReadOnlyState = fld2.draderexOriginalReadOnlyState

                                                selectWizTextBox2.draderexReadonly = fld2.draderexReadonly

                                                selectWizTextBox2.Multiline = False
                                                selectWizTextBox2.AcceptsReturn = True
                                                ' As on the legacy path, validation is switched off
                                                ' for the second half only.
                                                selectWizTextBox2.DoNotValidate = True
                                                selectWizTextBox2.StatementNo = CStr(ctlReplacedWithSelWiz)

                                                selectWizTextBox.Sel2 = selectWizTextBox2
                                                selectWizTextBox2.Sel1 = selectWizTextBox
                                                eh.Add(fld2.draderexName, selectWizTextBox2, fld2)
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            ' This runs after both scans, whether or not the data dictionary was available; with
            ' nothing recorded, it does nothing.
            For Each rc As ReplaceControls.ReplaceControl In eh
                ' Entries with no new control are skipped, leaving their old control untouched.
                If rc.NewControl IsNot Nothing Then
                    ' The old control is removed from the panel before the new one is added, so
                    ' the two never sit there together. BringToFront then puts the new box on top
                    ' of any overlapping controls.
                    mAmsFormPropertyExtention.Form.PanelCtl.Controls.Remove(rc.OldControl)
                    mAmsFormPropertyExtention.Form.PanelCtl.Controls.Add(rc.NewControl)
                    rc.NewControl.Visible = True
                    rc.NewControl.BringToFront()
                    'Add key and mouse event processing
                    AddHandler rc.NewControl.KeyPress, AddressOf AMSFieldKeyPress
                    ' The new control is wired to the same handlers used for ordinary fields. This
                    ' includes the auto-enter, auto-tab and clear-from-this-field events of the
                    ' select wizard box.
                    AddHandler rc.NewControl.Enter, AddressOf AMSFieldEnter
                    AddHandler rc.NewControl.Leave, AddressOf AmsFieldLeave
                    AddHandler rc.NewControl.KeyDown, AddressOf AMSFieldKeyDown
                    AddHandler rc.NewControl.KeyUp, AddressOf AmsFieldKeyUp
                    AddHandler rc.NewControl.MouseUp, AddressOf AmsFieldMouseUp
                    AddHandler rc.NewControl.MouseMove, AddressOf amsFieldMouseMove
                    AddHandler rc.NewControl.AutoEnter, AddressOf AmsFieldAutoEnter
                    AddHandler rc.NewControl.AutoTab, AddressOf AmsFieldAutoTab
                    AddHandler rc.NewControl.ClearFieldsFromThisField, AddressOf ClearAllFieldsFromCurrent
                    ' Every lookup table below is matched by the old control's draderexName. That
                    ' is why the old control is disposed only at the end of this pass.
                    mAmsFormPropertyExtention.FieldsAndGridColsByAmsName(rc.OldControl.draderexName) = rc.NewControl

                    ' Each table scan replaces only the first entry whose name matches, and then
                    ' stops.
                    For ix As Integer = 0 To mAmsFormPropertyExtention.BuffCtlsLefts.Length - 1
                        If mAmsFormPropertyExtention.BuffCtlsLefts(ix) IsNot Nothing Then
                            If CType(mAmsFormPropertyExtention.BuffCtlsLefts(ix), iDraderexControl).draderexName = rc.OldControl.draderexName Then
                                mAmsFormPropertyExtention.BuffCtlsLefts(ix) = rc.NewControl
                                Exit For
                            End If
                        End If
                    Next
                    ' This does the same replacement in the buffer table for tops as in the one
                    ' for lefts above.
                    For ix As Integer = 0 To mAmsFormPropertyExtention.BuffCtlsTops.Length - 1
                        If mAmsFormPropertyExtention.BuffCtlsTops(ix) IsNot Nothing Then
                            If CType(mAmsFormPropertyExtention.BuffCtlsTops(ix), iDraderexControl).draderexName = rc.OldControl.draderexName Then
                                mAmsFormPropertyExtention.BuffCtlsTops(ix) = rc.NewControl
                                Exit For
                            End If
                        End If
                    Next
                    ' The position table is updated so that lookups by field position return the
                    ' new control.
                    For ix As Integer = 0 To mAmsFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                        If mAmsFormPropertyExtention.FieldAndGridsByPosition(ix) IsNot Nothing Then
                            If CType(mAmsFormPropertyExtention.FieldAndGridsByPosition(ix), iDraderexControl).draderexName = rc.OldControl.draderexName Then
                                mAmsFormPropertyExtention.FieldAndGridsByPosition(ix) = rc.NewControl
                                Exit For
                            End If
                        End If
                    Next

                    ' Entries here are read for draderexName directly, without the cast used for
                    ' the other tables.
                    For ix As Integer = 0 To mAmsFormPropertyExtention.FieldsAndGridsByAmsFieldNumber.Count - 1
                        If mAmsFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(ix) IsNot Nothing Then
                            If mAmsFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(ix).draderexName = rc.OldControl.draderexName Then
                                mAmsFormPropertyExtention.FieldsAndGridsByAmsFieldNumber(ix) = rc.NewControl
                                Exit For
                            End If
                        End If
                    Next

                    ' The tab-index list walked in the first pass is repointed here, after that
                    ' walk has finished.
                    For ix As Integer = 0 To mAmsFormPropertyExtention.FieldsAndGridsByTabIndex.Count - 1
                        If mAmsFormPropertyExtention.FieldsAndGridsByTabIndex(ix) IsNot Nothing Then
                            If CType(mAmsFormPropertyExtention.FieldsAndGridsByTabIndex(ix), iDraderexBufferControl).draderexName = rc.OldControl.draderexName Then
                                mAmsFormPropertyExtention.FieldsAndGridsByTabIndex(ix) = rc.NewControl
                                Exit For
                            End If
                        End If
                    Next
                    ' Disposal comes last, after the old control has left the panel and its
                    ' references have been replaced in every lookup table above.
                    rc.OldControl.Dispose()
                End If
            Next

        Catch ex As Exception
            ' The message names the method and passes the exception along, so the error dialog can
            ' show its details.
            GarreFenDlg.ShowError("An error occurred in ReplaceIRWFieldsWithSelectWizard.", ex)
        Finally
        End Try
    End Sub


#End Region


End Class

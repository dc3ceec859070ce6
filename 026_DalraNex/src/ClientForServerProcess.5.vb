' Records each control's starting enhancement and read-only state, then registers edit rules for
' the form's text boxes with the edit-rule handler. ScrnSetOriginalFieldAttributes sets IsJob when
' any text box carries edit rules, and ScrnInitEnvironmentForm reads IsJob to choose its branch,
' so the first needs to run before the second. Both walk FieldAndGridsByPosition by index and test
' each entry's type. Grids are handled through the DraderexGridColumn held in each column's
' UserData. Errors go to GarreFenDlg.ShowError, which also gets the screen name when the form
' extension exists.
Imports System.Text
Imports Draderex.Utils
Imports SoltaVel
Imports C1.Win.C1FlexGrid

Partial Public NotInheritable Class ClientForServerProcess

    Implements IDisposable

#Region "ClientForServerOperations"
    '---------------------------------------------ClientForServerOperations------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------------

#Region "ScrnSetOriginalFieldAttributes"
    ''' <summary>
    ''' Stores each field's current enhancement and read-only state as its original values, and
    ''' turns on IsJob as soon as one text box has non-empty edit rules.
    ''' </summary>
    Private Sub ScrnSetOriginalFieldAttributes()

        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:" & _
                                                        "ScrnSetOriginalFieldAttributes")

            For popv As Integer = 0 To Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                If Not TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv) _
                    Is draderexGrid Then
                    Dim dtpGuiControl As iDraderexBufferControl = Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv)

                    ' Text boxes and other non-grid fields get their original state on the control
                    ' itself, using ReadonlyOf for the read-only flag.
                    dtpGuiControl.draderexOriginalEnhancement = Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv).draderexEnhancement
                    dtpGuiControl.draderexOriginalReadOnlyState = ReadonlyOf(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv))
                    If TypeOf dtpGuiControl Is draderexTextBox Then
                        If Not CType(dtpGuiControl, draderexTextBox).draderexEditRules Is Nothing AndAlso _
                            CType(dtpGuiControl, draderexTextBox).draderexEditRules.ToString.Length > 0 Then
                            ' IsJob is never set back to False here, so a single text box with
                            ' rules is enough to keep the form in job mode.
                            Me.IsJob = True
                        End If
                    End If

                ElseIf TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv) Is draderexGrid Then

                    Dim dtpGrid As draderexGrid
                    dtpGrid = CType(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv), draderexGrid)
                    ' For grids the originals are stored per column, not on the grid control.
                    For Each dtpGridColumn As Column In dtpGrid.Cols
                        ' Columns with no UserData have no DraderexGridColumn attached and are
                        ' skipped.
                        If Not CType(dtpGridColumn, RowCol).UserData Is Nothing Then
                            Dim dtpGridClAttributes As DraderexGridColumn
                            dtpGridClAttributes = CType(CType(dtpGridColumn, RowCol).UserData, DraderexGridColumn)
                            ' Allow base to keep track of these values
                            dtpGridClAttributes.draderexOriginalEnhancement = dtpGridClAttributes.draderexEnhancement
                            dtpGridClAttributes.draderexOriginalReadOnlyState = dtpGridClAttributes.draderexReadonly
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ' The extension can be Nothing when the failure happens early, so the screen name is
            ' passed only when it is available.
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error setting original field enhancements", ex, MenuOption, _
                                      Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting original field enhancements", ex)
            End If
        Finally
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:" & _
                                                        "ScrnSetOriginalFieldAttributes")
        End Try
    End Sub
#End Region


#Region "ScrnInitEnvironmentForm"
    Private Sub ScrnInitEnvironmentForm()
        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:" & _
                                                        "ScrnInitEnvironment")

            ' In job mode every text box is registered with the handler. In other modes the
            ' handler is only initialised.
            If Me.IsJob Then
                Trace.Indent()
                Me.FieldEditRulesHandler.JobInitEditRules()
                ' One builder is reused for all text boxes. It is cleared before each box so that
                ' rules from the previous box do not carry over.
                Dim dtsEditRules As StringBuilder = New StringBuilder(2048)
                For popv As Integer = 0 To Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1

                    If TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv) _
                        Is draderexTextBox Then
                        Dim dtpTxtBox As draderexTextBox = CType(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv), draderexTextBox)

                        If Not dtpTxtBox Is Nothing Then
                            ' A box without rules is still registered below, with an empty rules
                            ' string.
                            dtsEditRules.Remove(0, dtsEditRules.Length)

                            If Not dtpTxtBox.draderexEditRules Is Nothing AndAlso _
                                CType(dtpTxtBox.draderexEditRules, String).Length > 0 Then
                                ' Rules are stored as decimal character codes joined by dashes.
                                ' For example "65-66" splits into 65 and 66 and builds "AB". A
                                ' segment that is not a number, including an empty one from
                                ' "65--66", throws. The Catch below then ends the whole loop.
                                Dim dtsEditRuleCodes As String() = CType(dtpTxtBox.draderexEditRules, String).Split(ChrW(45))                  'chr(45) = - 
                                For dtsLenCount As Integer = 0 To dtsEditRuleCodes.Length - 1
                                    dtsEditRules.Append(Chr(CType(dtsEditRuleCodes(dtsLenCount), Integer)))
                                Next
                            End If
                            ' The handler keys the rules by field number and also receives the
                            ' field and data types.
                            Me.FieldEditRulesHandler.JobSetFieldEditRules(dtpTxtBox.draderexNumber, _
                                dtpTxtBox.draderexFieldType, dtpTxtBox.draderexDataType, dtsEditRules.ToString)
                            If TypeOf dtpTxtBox Is draderexDateBox Then
                                Dim dtpDateBox As draderexDateBox = CType(dtpTxtBox, draderexDateBox)
                                ' Today is allowed only on date boxes of the screen named exactly
                                ' "JOBSCREEN". All other screens turn it off.
                                If Me.DraderexFormPropertyExtention.ScreenName = "JOBSCREEN" Then
                                    dtpDateBox.AllowToday = True
                                Else
                                    dtpDateBox.AllowToday = False
                                End If
                            End If
                        End If
                    End If
                Next
                Trace.Unindent()
                dtsEditRules = Nothing
            Else
                ' Outside job mode no field rules are registered, but date boxes still have
                ' AllowToday cleared so they behave the same way as on non-job screens.
                Me.FieldEditRulesHandler.JobInitEditRules()
                For popv As Integer = 0 To Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1

                    If TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv) _
                        Is draderexDateBox Then
                        Dim dtpDateBox As draderexDateBox = CType(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(popv), draderexDateBox)
                        dtpDateBox.AllowToday = False
                    End If
                Next
            End If
            ' Runs after either branch, so the module name is recorded on the form in both modes.
            ' It is skipped if an earlier step threw.
            Me.DraderexFormPropertyExtention.FormFileName = CrntFormFileInfo.ModName
        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("ClientForServerProcess:" & _
                                      "ScrnInitEnvironmentForm", ex, _
                                      MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("ClientForServerProcess:" & _
                                      "ScrnInitEnvironmentForm", ex)
            End If
        Finally
            If TraceEnabled Then GarreFenDlg.LogMessage("Exiting ClientForServerProcess:" & _
                                                        "ScrnInitEnvironmentForm")
        End Try
    End Sub
#End Region

#End Region

End Class

' Event handlers for an options form covering color schemes, grid colors, retention rules and the
' underline-letters setting. Applying or confirming a scheme calls PutEnvironmentScheme; only if
' it succeeds does the code call EnvParent.UpdateModuleChanges and write the oDS dataset to the
' schemes XML file. A new scheme name comes from GetSchemeName, which prompts in a loop and asks
' SchemeExists about duplicates, and it is the only code here that sets mAddSchemeToList to True.
' The apply and OK handlers clear that flag first. A grid color label click goes through
' SetNewColor, then SetGridColor copies all four label colors into mEnvParent.
Imports Draderex.Utils

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Structures"
    ''' <summary>
    ''' Holds a width and a height as a pair of integers.
    ''' </summary>
    Private Structure FormSizes
        Dim formWidth As Integer
        Dim formHeight As Integer
    End Structure

#End Region

#Region "Declarations"
#End Region

#Region "Color"

    Private Sub cmdColorApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdColorApply.Click

        Try

            ' Cleared so that a True left behind by an earlier GetSchemeName call does not carry
            ' into this apply.
            mAddSchemeToList = False

            ' The empty name is passed unchanged; when PutEnvironmentScheme returns False, nothing
            ' is pushed to modules, the caption is not changed and nothing is written.
            If PutEnvironmentScheme("") = True Then
                EnvParent.UpdateModuleChanges()

                Me.Text = FormCaption & mCurrentSchemeName
                ' WriteSchema puts the dataset's schema into the file next to the data, so the
                ' file can be read back with its table structure.
                oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)
            End If


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cmdColorApply_Click", ex)
        End Try
    End Sub

    Private Sub cmdAddNewScheme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNewScheme.Click

        Try

            ' GetSchemeName returns Nothing on cancel or error and "" for a duplicate name; the
            ' two checks below let only a new, non-empty name through.
            Dim schemeName As String = GetSchemeName()

            If schemeName IsNot Nothing Then
                If schemeName.Length > 0 Then
                    mSchemeDirty = False
                    mCurrentSchemeName = schemeName
                    ' The Boolean result is not checked here; SetAccess runs whether or not the
                    ' scheme was stored.
                    PutEnvironmentScheme(schemeName)

                    Call SetAccess()

                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cmdAddNewScheme_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Asks for a scheme name, prefilled with existingSchemeName, and returns the name only when it
    ''' is new; it shows its own messages for a reserved prefix or a duplicate name.
    ''' </summary>
    Private Function GetSchemeName(Optional ByVal existingSchemeName As String = "") As String

        Try

            If cEnvironment.gTraceEnabled = True Then GarreFenDlg.LogMessage("In frmMain:GetSchemeName")

            'get name right here
            Dim promptAgain As Boolean = True
            Dim schemeName As String

            ' Repeats the prompt until the name does not start with the reserved prefix; a blank
            ' entry leaves the loop at once.
            Do
                schemeName = InputBox("Scheme Name:", "Save Scheme As", existingSchemeName)

                ' InputBox gives an empty string both for Cancel and for a blank entry, so both
                ' count as a cancel.
                If schemeName = "" Then
                    Return Nothing
                End If

                ' The Length > 7 guard keeps Substring(0, 8) from throwing on short names. ToUpper
                ' makes the test ignore case: "Draderex1" is rejected, while "Drade" skips the
                ' Substring.
                If schemeName.Length > 7 AndAlso schemeName.Substring(0, 8).ToUpper = "DRADEREX" Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("User scheme names cannot begin with DRADEREX.  Please select another name.", "Bad Scheme Name!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    promptAgain = False
                End If

            Loop While promptAgain

            'see if exists
            If SchemeExists(schemeName) Then
                ' Returns "" rather than Nothing; the caller's Length check treats it as no name,
                ' after SchemeExists has already told the user why.
                Return ""
            Else
                ' Set only on this path, so that storing the scheme adds a new list entry.
                mAddSchemeToList = True
                Return schemeName
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.GetSchemeName", ex)
        Finally
            If cEnvironment.gTraceEnabled = True Then GarreFenDlg.LogMessage("Leave frmMain:GetSchemeName")
        End Try
        ' Reached only after the catch block, so an error during the prompt acts like a cancel.
        Return Nothing

    End Function

    ''' <summary>
    ''' Looks for schemeName among mESFiles, but only when ConvertedToSchemeFiles is True; otherwise
    ''' it always reports False. A match shows its own warning. On an exception the function ends
    ''' without a Return and gives the Boolean default, False.
    ''' </summary>
    Private Function SchemeExists(ByVal schemeName As String) As Boolean

        Try
            If cEnvironment.gTraceEnabled = True Then GarreFenDlg.LogMessage("In frmMain:SchemeExists")
            'first see if in our es files object
            If EnvParent.ConvertedToSchemeFiles = True Then
                For Each scheme As cEnvironment In mESFiles
                    If scheme.SchemeName = schemeName Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("Scheme already exists. Choose a different name.", "Save Scheme", MessageBoxButtons.OK, MessageBoxIcon.Question)
                        Return True
                    End If
                Next
            End If

            Return False

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SchemeExists", ex)
        Finally
            If cEnvironment.gTraceEnabled = True Then GarreFenDlg.LogMessage("Leave frmMain:SchemeExists")
        End Try

    End Function

    Private Sub tvMenuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DevExpress.XtraEditors.XtraMessageBox.Show("This functionality has been disabled and is to be determined.", "Not Finished!", MessageBoxButtons.OK)

    End Sub

    ''' <summary>
    ''' This and the three handlers below follow one pattern: the grid colors are updated only when
    ''' SetNewColor returns True.
    ''' </summary>
    Private Sub lblBGGridColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBGGridColor.Click

        If SetNewColor(CType(sender, Label)) = True Then
            SetGridColor()
        End If

    End Sub

    Private Sub lblFGGridLineColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFGGridLineColor.Click

        If SetNewColor(CType(sender, Label)) = True Then
            SetGridColor()
        End If

    End Sub

    Private Sub lblBGGridHeading_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBGGridHeading.Click

        If SetNewColor(CType(sender, Label)) = True Then
            SetGridColor()
        End If

    End Sub

    Private Sub lblFGGridHeading_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFGGridHeading.Click

        If SetNewColor(CType(sender, Label)) = True Then
            SetGridColor()
        End If

    End Sub

    ''' <summary>
    ''' The four labels' BackColor values hold the chosen colors, so each call rewrites all four
    ''' grid color properties, not only the one that was clicked.
    ''' </summary>
    Private Sub SetGridColor()

        Try

            mEnvParent.ColorBGGrid = lblBGGridColor.BackColor
            mEnvParent.ColorFGGridLines = lblFGGridLineColor.BackColor
            mEnvParent.ColorBGGRidFixed = lblBGGridHeading.BackColor
            mEnvParent.ColorFGGridFixed = lblFGGridHeading.BackColor

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetGridColor", ex)
        End Try

    End Sub

    Private Sub cmdRetentionOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRetentionOK.Click

        ' SaveRetentionRules handles its own errors, so the form closes even when saving fails.
        SaveRetentionRules()
        Close()

    End Sub

    Private Sub cmdRetentionCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRetentionCancel.Click

        Close()

    End Sub
    Private Sub SaveRetentionRules()

        Try
            ' Non-numeric text makes CInt throw; the catch then reports it, and none of the later
            ' assignments or UpdateDeliveryRetentionRules run.
            mEnvParent.RetentionRulesInbox = CInt(updnInbox.Text)
            mEnvParent.RetentionRulesDeleted = CInt(updnDeleted.Text)

            mEnvParent.DisableDocumentCache = chkDisableDocumentCache.Checked
            mEnvParent.UpdateDeliveryRetentionRules()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SaveRetentionRules.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both retention fields: only digits and Backspace get through. Any other key, such
    ''' as '-', is marked handled so it is dropped, and a beep sounds.
    ''' </summary>
    Private Sub updnInbox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles updnInbox.KeyPress, updnDeleted.KeyPress

        Try

            If Char.IsDigit(e.KeyChar) = False And e.KeyChar <> ControlChars.Back Then
                e.Handled = True
                Beep()
            End If


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in updnInbox or updnDeleted keyPress.", ex)
        End Try

    End Sub

    Private Sub updnInbox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnInbox.Leave

        Try
            ' A value above Maximum is pulled back to Maximum when focus leaves; for example, 999
            ' with a Maximum of 365 becomes 365.
            If updnInbox.Value > updnInbox.Maximum Then
                updnInbox.Value = updnInbox.Maximum
                DevExpress.XtraEditors.XtraMessageBox.Show("Valid values are between 1 and " & updnInbox.Maximum, "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in updnInbox_Leave.", ex)
        End Try

    End Sub

    Private Sub updnDeleted_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnDeleted.Leave

        Try
            ' Same upper-bound clamp as the inbox field, applied to the deleted-items value.
            If updnDeleted.Value > updnDeleted.Maximum Then
                updnDeleted.Value = updnDeleted.Maximum
                DevExpress.XtraEditors.XtraMessageBox.Show("Valid values are between 1 and " & updnDeleted.Maximum, "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in updnDeleted_Leave.", ex)
        End Try

    End Sub

#End Region

#Region "Scheme Handling"

    Private Sub cmdOKColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOKColor.Click

        Dim bSave As Boolean

        mAddSchemeToList = False 'don't add to scheme list if ok here

        ' A dirty scheme is saved only if the user answers Yes. A scheme that is changed but not
        ' dirty is saved without asking. When neither flag is set, nothing is written.
        If mSchemeDirty = True Then
            bSave = (DevExpress.XtraEditors.XtraMessageBox.Show("Changes were made to your color scheme. Do you want to save these changes?", "Save Scheme Changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes)
            If bSave Then
                If PutEnvironmentScheme("") = True Then
                    EnvParent.UpdateModuleChanges()
                    oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)
                End If
            End If
        ElseIf mSchemeHasChanged = True Then
            If PutEnvironmentScheme("") = True Then
                EnvParent.UpdateModuleChanges()
                oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)
            End If
        End If

        Me.Text = FormCaption & mCurrentSchemeName

        ' Reuses the general OK handler to finish the close after the scheme work is done.
        Call cmdOk_Click(sender, e)

    End Sub

#End Region

#Region "Show Underline Letters"
    Private Sub chkShowUnderlineLetters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowUnderlineLetters.CheckedChanged

        ' Only records that the setting changed; nothing is applied in this handler.
        mUpdateShowUnderLineLetters = True

    End Sub
#End Region

End Class

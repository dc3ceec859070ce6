' Event handlers for a settings form that edits the shared environment object
' (EnvParent/mEnvParent) through checkboxes, up-down controls and color labels. Color labels call
' SetNewColor and, when it reports a change, push label colors into the environment. Color schemes
' are switched in cboScheme, saved through PutEnvironmentScheme, and written with the dataset oDS
' to the schemes XML file. Font-size up-downs change live font indexes only after
' mScreenHasBeenInitialized is set, and the cancel buttons rebuild those indexes from numbers kept
' when the form opened. Retention settings have their own OK path through SaveRetentionRules.
Imports System.Data
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils
Imports Draderex.Utils.cEnvironment
Imports DevExpress.XtraEditors

Partial Class frmZalsaVioSettings
    Inherits System.Windows.Forms.Form

#Region "Variables"

    Private Structure FormSizes
        Dim formWidth As Integer
        Dim formHeight As Integer
    End Structure

#End Region

#Region "General"

    Private Sub SetNodeColor(ByVal node As TreeNode, ByVal foreColor As Boolean)

        ' A new dialog is made on each call, but its custom colors are read from and written back
        ' to custColors, so colors the user defines carry over to later calls.
        Dim col As New ColorDialog

        Try
            If gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:SetNodeColor")
            With col
                .AllowFullOpen = True
                .CustomColors = custColors
                If foreColor Then
                    .Color = node.ForeColor
                    ' The dialog result is not checked. On Cancel, .Color keeps the value loaded
                    ' from the node, so assigning it back leaves the node unchanged.
                    .ShowDialog()
                    node.ForeColor = .Color
                Else
                    .Color = node.BackColor
                    .ShowDialog()
                    node.BackColor = .Color
                End If
                custColors = .CustomColors
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetNodeColor", ex)
        Finally
            If gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:SetNodeColor")
        End Try

    End Sub

#End Region

#Region "cmdCancel_Click"
    ''' <summary>
    ''' One handler serves all four cancel buttons. It undoes the live font previews and the left
    ''' pane changes, then closes without applying anything.
    ''' </summary>
    Private Sub cmdCancelMain_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click, cmdCancelMain.Click, cmdFieldCancel.Click, cmdSizeCancel.Click
        ' Each index is rebuilt with the same Count-minus-value formula the ValueChanged handlers
        ' use, from the number kept at open. With 10 fonts and a kept value of 3, the index goes
        ' back to 7.
        cUtils.MenuFontIndex = FontInfoList.Count - mCurrentMenuFontIndex
        StdGridFontIndex = GridFontList.Count - mCurrentGridFontIndex
        ' The menu tree and favorites use the count of GridFontList, not FontInfoList, matching
        ' their own ValueChanged handlers.
        TreeViewControl.FontIndex = GridFontList.Count - mCurrentMenuTreeFontIndex
        FavoritesControl.FontIndex = GridFontList.Count - mCurrentFavoritesFontIndex
        RestoreLeftPanelTabControlState()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Undoes the visibility and tab changes that the menu-size, menu-tree and favorites handlers
    ''' make for preview.
    ''' </summary>
    Private Sub RestoreLeftPanelTabControlState()

        LeftPaneTabControl.Visible = mLeftPaneTabControlCurrentVisible
        LeftPaneTabControl.SelectedIndex = mLeftPaneTabControlCurrentSelectedIndex

    End Sub
#End Region

#Region "cmdApply_Click"
    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click, cmdFieldApply.Click
        Try
            If gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:cmdApply_click")
            ' Copies each option control into the environment, then applies them all with one
            ' UpdateMainAppChanges call. The tree colors are fixed values, and AllowBeeping and
            ' ShowFavorites are set regardless of the controls. As a result, the value
            ' chkBeeping_CheckedChanged stored becomes False on every Apply.
            With EnvParent
                .TreeForeColor = Color.Black
                .TreeBackColor = Color.AliceBlue
                .ShowTime = chkShowTime.Checked
                .ShowDate = chkShowDate.Checked
                .ShowStatusBar = chkShowCommandBar.Checked
                .ShowToolbar = chkShowToolBar.Checked
                .UseSelectWizard = chkUseSelectWizard.Checked
                .ShowMenuTree = chkShowMenus.Checked
                .ShowHelp = chkShowHelp.Checked
                .InsertStartUpMode = chkInsertKey.Checked
                .AutoTab = chkMaxCharTab.Checked
                .ArrowTab = chkArrowTab.Checked
                .SelectOn = chkSelectText.Checked
                .RecentItemsToShow = nudRecentItems.Value
                .RecentDeliveriesToShow = nudDeliveries.Value
                .HistoryItemsToShow = nudHistory.Value
                .AllowBeeping = False   'chkBeeping true key beep
                .ShowFavorites = True
                .MapPlusKeyToTabKey = chkPlusKeyToTab.Checked
                .ShowUnderLineLetters = chkShowUnderlineLetters.Checked
                .DisableDocumentCache = chkDisableDocumentCache.Checked
                .ShowKeyboardIcon = chkShowKeyboardIcon.Checked
                .ShowKeyboardOnFieldTouch = chkShowKeyboardOnFieldTouch.Checked
                .StartInAutoFullScreenMode = chkStartInAutoFullscreenMode.Checked
                .UpdateMainAppChanges()
                ' The underline keys are refreshed only when chkShowUnderlineLetters changed since
                ' the last Apply. Clearing the flag keeps later Applies from repeating the
                ' refresh.
                If mUpdateShowUnderLineLetters = True Then
                    .UpdateShowUnderLineKeys()
                    mUpdateShowUnderLineLetters = False
                End If

            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cmdApply_Click", ex)
        Finally
            If gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:cmdApply_click")
        End Try
    End Sub

#End Region

#Region "ShowOptions"

    Private Sub chkShowCommandBar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowCommandBar.CheckedChanged
        Try
            ' Date and time can only be chosen while the status bar box, which becomes
            ' ShowStatusBar on Apply, is checked.
            chkShowDate.Enabled = chkShowCommandBar.Checked
            chkShowTime.Enabled = chkShowCommandBar.Checked
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.chkShowCommandBar_CheckedChanged", ex)
        End Try
    End Sub

#End Region

#Region "cmdFKey_Click"

    Private Sub cmdFKey_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SSTab1.TabIndex = 2 'Color Scheme Tab
    End Sub

#End Region

#Region "Set Colors"

#Region "FieldHeadingsColor"

    Private Sub lblFieldHeadings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFieldHeadings.Click
        If SetNewColor(lblFieldHeadings) Then SetFieldHeadingsColor()
    End Sub

#End Region

#Region "UnderlineColor"

    Private Sub lblUnderline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblUnderline.Click
        If SetNewColor(lblUnderline) Then SetUnderlineColor()
    End Sub

#End Region

#Region "LinesColor"

    Private Sub lblLines_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLines.Click
        If SetNewColor(lblLines) Then SetLineColor()
    End Sub

#End Region

#End Region

#Region "cboScheme_SelectedIndexChanged"
    Private Sub cboScheme_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboScheme.SelectedIndexChanged
        Try
            If gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:cboScheme_SelectedIndexChanged")
            ' A name beginning with DRADEREXKey, compared in upper case, marks a built-in scheme
            ' whose colors cannot be changed. GetSchemeName uses the same prefix test to refuse
            ' such names.
            If cboScheme.Text.ToUpper.StartsWith(DRADEREXKey) Then
                lblColorDesc.Text = "You may not change the colors of the Draderex Schemes. If you wish to change your screen colors, select an alternate scheme or click the Add new scheme button."
                mUsingAMSScheme = True
            Else
                lblColorDesc.Text = "To change your screen colors select the Color Scheme you want to change, then click on the colored box next to the item you want to change."
                mUsingAMSScheme = False
            End If
            ' Selection changes made by code during saving or default-making must not prompt or
            ' reload, nor does a list left with nothing selected (cmdDelete_Click removing the
            ' selected scheme before it selects the first one).
            If mPuttingEnvironment Or mMakingDefaultScheme Or cboScheme.SelectedIndex = -1 Then Exit Sub
            ' A switch counts as a change only once mSchemeLoaded is set. It then sets
            ' mSchemeHasChanged, which makes cmdOKColor_Click save the scheme without asking.
            If mSchemeLoaded Then
                If (mSchemeDirty) Then
                    ' The save prompt comes before LoadEnvironmentScheme and before the current
                    ' name moves to the new selection, so unsaved edits are offered for saving
                    ' into the scheme they were made to.
                    If XtraMessageBox.Show("Changes were made to the Color Scheme " & mCurrentSchemeName & ". Do you want to save these changes?", "Save Scheme Changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        PutEnvironmentScheme()
                    End If
                    ' Cleared whether or not the user saved, so declined edits are not offered
                    ' again once the new scheme loads.
                    mSchemeDirty = False
                End If
                mSchemeHasChanged = True
            End If
            mCurrentSchemeName = CType(cboScheme.SelectedItem, cEnvironment).SchemeName
            ' The scheme file sits next to the executable: a scheme named Night gives
            ' StartupPath\Night.DraderexESF.
            mCrntSchemeFile = Application.StartupPath & "\" & mCurrentSchemeName & ".DraderexESF"
            SetAccess()
            ' SetAccess and the load both run after the current name and file have moved to the
            ' new selection.
            LoadEnvironmentScheme(CType(cboScheme.SelectedItem, cEnvironment).SchemeName)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cboScheme_SelectedIndexChanged", ex)
        Finally
            If gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:cboScheme_SelectedIndexChanged")
        End Try
    End Sub

#End Region

#Region "ErrorColors"

    Private Sub lblErrorText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblErrorText.Click
        If SetNewColor(lblErrorText) Then SetErrorColor()
    End Sub

    Private Sub lblErrorBG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblErrorBG.Click
        If SetNewColor(lblErrorBG) Then SetErrorColor()
    End Sub
#End Region

#Region "MessageColors"

    Private Sub lblMessageBG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMessageBG.Click
        If SetNewColor(lblMessageBG) Then SetMessageColor()
    End Sub

#End Region

#Region "FieldColors"

#Region "KeyableBackground"
    Private Sub lblKeyableBG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblKeyableBG.Click
        If SetNewColor(lblKeyableBG) Then SetFieldColors()
    End Sub

    Private Sub chkDefaultScheme_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mDefaultChanged = True
    End Sub

#End Region
    Private Sub lblFgFkeyColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFgFkeyColor.Click
        If SetNewColor(lblFgFkeyColor) Then SetFKeyColor()
    End Sub

    Private Sub chkBeeping_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBeeping.CheckedChanged
        ' Writes straight to the environment on each change instead of waiting for Apply.
        EnvParent.AllowBeeping = chkBeeping.Checked
    End Sub
#End Region

#Region "OK, Cancel, and Update Buttons"

#Region "cmdColorApply_Click"
    Private Sub cmdColorApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdColorApply.Click
        Try
            ' Clears the flag that GetSchemeName sets, so this save of the current scheme runs
            ' without it.
            mAddSchemeToList = False
            ' The dataset is written with its schema to the schemes XML file only when
            ' PutEnvironmentScheme reports success. On failure nothing is written here.
            If PutEnvironmentScheme() Then
                EnvParent.UpdateModuleChanges()
                oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cmdColorApply_Click", ex)
        End Try

    End Sub

#End Region

#Region "AddNewScheme"
    Private Sub cmdAddNewScheme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNewScheme.Click
        Try
            ' Nothing means the prompt was cancelled or left empty, and an empty string means the
            ' name already exists. Both cases leave the current scheme untouched.
            Dim strScheme As String = GetSchemeName()
            If strScheme IsNot Nothing Then
                If strScheme.Length > 0 Then
                    ' The dirty flag is cleared and the current name moved before the save, so the
                    ' pending edits go into the new scheme. They are then not offered for saving
                    ' on the next switch.
                    mSchemeDirty = False
                    mCurrentSchemeName = strScheme
                    PutEnvironmentScheme(strScheme)
                    SetAccess()
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cmdAddNewScheme_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks again until the name passes the prefix check (DRADEREXKey, the name in upper case).
    ''' On success mAddSchemeToList is set True for the following save.
    ''' </summary>
    Private Function GetSchemeName(Optional ByVal existingSchemeName As String = "") As String
        Dim badScheme As Boolean
        Dim sn As String
        Try
            If gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:GetSchemeName")
            badScheme = True
            Do While badScheme
                ' InputBox gives an empty string on Cancel, which ends the loop with Nothing. Any
                ' other name is asked for again only while it starts with the reserved prefix.
                sn = InputBox("Scheme Name:", "Save Scheme As", existingSchemeName)
                If sn = "" Then Return Nothing
                If sn.ToUpper.StartsWith(DRADEREXKey) Then
                    XtraMessageBox.Show("User scheme names cannot begin with DRADEREX.  Please select another name.", "Bad Scheme Name!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    badScheme = False
                End If
            Loop
            ' SchemeExists reports a duplicate, which is returned as an empty string that callers
            ' can tell apart from Nothing. mAddSchemeToList is left as it was.
            If SchemeExists(sn) Then Return ""
            mAddSchemeToList = True
            Return sn
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.GetSchemeName", ex)
        Finally
            If gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:GetSchemeName")
        End Try
        Return Nothing
    End Function

    Private Function SchemeExists(ByVal schemeName As String) As Boolean
        ' With no match, or after an exception has been shown, the function ends without a Return
        ' and yields False, the Boolean default.
        Try
            If gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:SchemeExists")
            ' Compares with = against the names in mESFiles. The message is shown here, so callers
            ' do not show their own.
            For Each e As cEnvironment In mESFiles
                If e.SchemeName = schemeName Then
                    XtraMessageBox.Show("Scheme already exists. Choose a different name.", "Save Scheme", MessageBoxButtons.OK, MessageBoxIcon.Question)
                    Return True
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SchemeExists", ex)
        Finally
            If gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:SchemeExists")
        End Try
    End Function

#End Region

#End Region

#Region "MenuTreeOptions"

    Private Sub tvMenuOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        DevExpress.XtraEditors.XtraMessageBox.Show("This functionality has been disabled and is to be determined.", "Not Finished!", MessageBoxButtons.OK)
    End Sub

#End Region

#Region "AutoSizing Grid Font Options"

#Region "Set Grid Color"

#Region "BG Grid Color"

    Private Sub lblBGGridColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBGGridColor.Click
        ' sender is the clicked label, the same one named in Handles.
        If SetNewColor(sender) Then SetGridColor()
    End Sub

#End Region

#Region "FG Grid Line Color"

    Private Sub lblFGGridLineColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFGGridLineColor.Click

        If SetNewColor(sender) Then SetGridColor()

    End Sub

#End Region

#Region "BG Grid Heading Color"

    Private Sub lblBGGridHeading_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBGGridHeading.Click
        If SetNewColor(sender) Then SetGridColor()
    End Sub

#End Region

#Region "FG Grid Heading Color"

    Private Sub lblFGGridHeading_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFGGridHeading.Click
        If SetNewColor(sender) Then SetGridColor()
    End Sub

#End Region

    ''' <summary>
    ''' Writes all four grid colors from the labels' BackColor each time, so a click on any of the
    ''' four labels refreshes every grid color.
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

#End Region

#End Region

#Region "Auto Cancel Prints in X minutes - Backlog of Editions"

    Private Sub cmdRetentionOK_Click(sender As Object, e As EventArgs) Handles cmdRetentionOK.Click
        SaveRetentionRules()
        Me.Close()
    End Sub

    Private Sub cmdRetentionCancel_Click(sender As Object, e As EventArgs) Handles cmdRetentionCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' CInt throws on empty or non-numeric Text. ShowError then reports it, and the later
    ''' assignments and UpdateDeliveryRetentionRules do not run.
    ''' </summary>
    Private Sub SaveRetentionRules()
        Try
            mEnvParent.RetentionRulesInbox = CInt(updnInbox.Text)
            mEnvParent.RetentionRulesDeleted = CInt(updnDeleted.Text)
            ' DisableDocumentCache is saved here as well as in cmdApply_Click, from the same
            ' checkbox.
            mEnvParent.DisableDocumentCache = chkDisableDocumentCache.Checked
            mEnvParent.UpdateDeliveryRetentionRules()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SaveRetentionRules.", ex)
        Finally
        End Try
    End Sub

    Private Sub updnInbox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles updnInbox.KeyPress, updnDeleted.KeyPress
        Try
            ' Only digits and Backspace reach the control. Any other key is swallowed with a beep,
            ' so the up-downs never take typed letters or signs.
            If Char.IsDigit(e.KeyChar) = False And e.KeyChar <> ControlChars.Back Then

                e.Handled = True
                Beep()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in updnInbox or updnDeleted keyPress.", ex)
        End Try
    End Sub

    Private Sub updnInbox_Leave(sender As Object, e As EventArgs) Handles updnInbox.Leave
        Try
            ' A typed value above Maximum is set back to Maximum and the user is shown the range.
            If updnInbox.Value > updnInbox.Maximum Then
                updnInbox.Value = updnInbox.Maximum
                XtraMessageBox.Show("Valid values are between 1 and " & updnInbox.Maximum, "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in updnInbox_Leave.", ex)
        End Try
    End Sub

    Private Sub updnDeleted_Leave(sender As Object, e As EventArgs) Handles updnDeleted.Leave

        Try
            If updnDeleted.Value > updnDeleted.Maximum Then
                updnDeleted.Value = updnDeleted.Maximum
                XtraMessageBox.Show("Valid values are between 1 and " & updnDeleted.Maximum, "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in updnDeleted_Leave.", ex)
        End Try
    End Sub

    Private Sub cmdOKColor_Click(sender As Object, e As EventArgs) Handles cmdOKColor.Click
        mAddSchemeToList = False
        ' Unsaved edits are saved only if the user agrees. With no edits, an earlier scheme switch
        ' (mSchemeHasChanged) is saved without a prompt. Either save writes the dataset only on
        ' success.
        If mSchemeDirty Then
            If XtraMessageBox.Show("Changes were made to your color scheme. Do you want to save these changes?", "Save Scheme Changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If PutEnvironmentScheme() Then
                    EnvParent.UpdateModuleChanges()
                    oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)
                End If
            End If
        Else
            If mSchemeHasChanged Then
                If PutEnvironmentScheme() Then
                    EnvParent.UpdateModuleChanges()
                    oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)
                End If
            End If
        End If
        ' cmdOk_Click runs in every case, after any save.
        cmdOk_Click(sender, e)
    End Sub

#Region "mixed stuff"
    Private Sub chkShowUnderlineLetters_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowUnderlineLetters.CheckedChanged
        ' Only raises the flag; cmdApply_Click acts on it.
        mUpdateShowUnderLineLetters = True
    End Sub

    Private Sub updnSizeOfMenuToolbarStatusBar_ValueChanged(sender As Object, e As EventArgs) Handles updnSizeOfMenuToolbarStatusBar.ValueChanged
        ' The guard keeps values set while the form is being filled from changing live fonts.
        If mScreenHasBeenInitialized Then
            ' Hides the left pane while the menu size changes. RestoreLeftPanelTabControlState
            ' puts it back on cancel.
            LeftPaneTabControl.Visible = False
            ' The index counts down as the value rises: with 10 entries in FontInfoList, a value
            ' of 4 gives index 6.
            cUtils.MenuFontIndex = FontInfoList.Count - updnSizeOfMenuToolbarStatusBar.Value
        End If
    End Sub

    Private Sub updnSizeOfStandardAutoSizeGridFont_ValueChanged(sender As Object, e As EventArgs) Handles updnSizeOfStandardAutoSizeGridFont.ValueChanged
        If mScreenHasBeenInitialized Then
            StdGridFontIndex = GridFontList.Count - updnSizeOfStandardAutoSizeGridFont.Value
        End If
    End Sub

    Private Sub updnFontSizeInMenuTree_ValueChanged(sender As Object, e As EventArgs) Handles updnTextSizeInMenuTree.ValueChanged
        If mScreenHasBeenInitialized Then
            ' Shows the left pane on the tab for this list (0 here, 1 for favorites) so the new
            ' size can be seen.
            LeftPaneTabControl.SelectedIndex = 0
            LeftPaneTabControl.Visible = True
            TreeViewControl.FontIndex = GridFontList.Count - updnTextSizeInMenuTree.Value
        End If
    End Sub

    Private Sub updnFontSizeInFavoritesList_ValueChanged(sender As Object, e As EventArgs) Handles updnTextSizeInFavoritesList.ValueChanged
        If mScreenHasBeenInitialized Then
            LeftPaneTabControl.SelectedIndex = 1
            LeftPaneTabControl.Visible = True
            FavoritesControl.FontIndex = GridFontList.Count - updnTextSizeInFavoritesList.Value
        End If
    End Sub
#End Region

#End Region


End Class

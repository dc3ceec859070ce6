' Edits display-color schemes and general application settings for one company and user, with the
' colored swatch labels serving as the working copy of the scheme being edited. frmMain_Load fills
' the checkboxes and counters from EnvParent, makes sure the scheme files exist, and selects the
' user's default scheme in cboScheme. LoadEnvironmentScheme copies a scheme's colors from mESFiles
' into the swatches, and PutEnvironmentScheme copies them back into the default scheme, writes its
' scheme file and then saves oDS to EnvParent.SchemesXmlFile. The flags mSchemeLoaded,
' mSchemeDirty, mAddSchemeToList and mLastSchemeChanged decide when colors are applied to the
' preview and when the user is asked to confirm. The DataSet oDS is shared by every save path.
Imports Draderex.Utils
Imports DevExpress.XtraEditors

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Properties"

    ''' <summary>
    ''' Exposes oDS, whose MainAppSettings, UserSchemes and UserSchemeFiles tables are read during
    ''' load and written back to EnvParent.SchemesXmlFile by the delete and save paths.
    ''' </summary>
    Public Property DS() As DataSet
        Get
            Return oDS
        End Get
        Set(ByVal value As DataSet)
            oDS = value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the form loads, because frmMain_Load and every routine it calls read
    ''' settings and colors from this object.
    ''' </summary>
    Public Property EnvParent() As cEnvironment
        Get
            Return mEnvParent
        End Get
        Set(ByVal Value As cEnvironment)
            mEnvParent = Value
        End Set
    End Property

    ''' <summary>
    ''' SetAccess and PutEnvironmentScheme both reset this flag to False, and PutEnvironmentScheme
    ''' asks for confirmation only while it is True.
    ''' </summary>
    Public Property SchemeDirty() As Boolean
        Get
            Return mSchemeDirty
        End Get
        Set(ByVal Value As Boolean)
            mSchemeDirty = Value
        End Set
    End Property

#End Region
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Removes the selected user scheme everywhere it is recorded: the XML entry kept by EnvParent,
    ''' mESFiles, its file on disk and the combo. It then persists oDS. Schemes whose name starts
    ''' with the built-in prefix are refused before any change is made.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click

        Try

            ' The length test guards Substring(0, 8), which throws for text shorter than eight
            ' characters. ToUpper makes the prefix match case-insensitive, so any mixed-case
            ' spelling of the prefix is also refused.
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:cmdDelete_click")

            'First we must make sure that the user is not trying to delete an Draderex Scheme
            If cboScheme.Text.Length > 7 AndAlso cboScheme.Text.Substring(0, 8).ToUpper = "DRADEREX" Then

                XtraMessageBox.Show("Can't Delete DRADEREX Schemes. Only user created schemes can be deleted.", "Delete Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return

            End If
            ' The confirmation text uses mCurrentSchemeName, while the deletion acts on
            ' cboScheme.SelectedItem, so both must refer to the same scheme when this runs.
            Dim selectedScheme As cEnvironment
            'If the scheme is not the DRADEREX Scheme then continue processing
            If XtraMessageBox.Show("Deleting the Scheme '" & mCurrentSchemeName & "' may affect other Companies who use this Scheme on this workstation. " & vbCrLf & _
                                    "This Scheme will be replaced with the DRADEREXDefault Scheme. You may need to sign out of other companies that use this scheme and back on for these changes to take place." & vbCrLf & _
                                    "Do you want to do this?", "Delete Scheme?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Return
            End If

            ' The combo items are cEnvironment objects, so the selected item carries the user and
            ' company that identify the XML entry to remove.
            selectedScheme = cboScheme.SelectedItem
            ' The path passed here and deleted below is mCrntSchemeFile and is not built from
            ' selectedScheme, so it must already name the selected scheme's file.
            EnvParent.DeleteSchemeFileFromXml(selectedScheme.UserName, selectedScheme.CompanyName, mCrntSchemeFile)
            mESFiles.Remove(selectedScheme)
            ' The existence check means a scheme whose file is already gone is still removed from
            ' the list and the XML without an error.
            If System.IO.File.Exists(mCrntSchemeFile) Then
                System.IO.File.Delete(mCrntSchemeFile)
            End If
            cboScheme.Items.Remove(cboScheme.SelectedItem)
            mSchemeHasChanged = True

            'Reset combo to first position
            cboScheme.SelectedIndex = 0
            ' Writing with XmlWriteMode.WriteSchema puts the DataSet schema inline, so the file
            ' can be read back with its tables and column types.
            oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)

        Catch ex As Exception
            ' Any failure part-way through leaves the earlier removal steps in place. Only the
            ' message is shown, and nothing is rolled back.
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cmdDelete_Click.", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:cmdDelete_click")
        End Try
    End Sub

    Private Sub cmdLoad_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Casts the selected combo item to cEnvironment and loads the scheme with that name into
        ' the swatches.
        LoadEnvironmentScheme(DirectCast(cboScheme.SelectedItem, cEnvironment).SchemeName)
    End Sub

    ''' <summary>
    ''' Sets up the form in a fixed order: labels and limits, then the Enter and Escape buttons,
    ''' then size presets, app settings, current colors, and the scheme files. After that it chooses
    ''' the default scheme and fills the retention days and item counts. Errors are reported and the
    ''' form stays open.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            Const InboxDefault As Integer = 45
            Const DeletedDefault As Integer = 45
            Dim amsDefaultIndex As Integer
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:frmMain_Load")
            Dim dr As DataRow
            Dim CurrentScheme As Integer
            Me.Cursor = Cursors.WaitCursor
            lblColorDesc.Text = "You may not change the colors of the DraderexDefault Scheme. If you wish to change your screen colors select an alternate scheme or click the Add new scheme button."
            lblRetentionInfo.Text = "Files in the Inbox Grid that are no longer useful can be moved from the Inbox Grid to the Deleted Grid after the days specified below." & vbCrLf & vbCrLf & _
                                    "Files in the Deleted Grid are moved to the Recycle Bin when they are removed from the Deleted Grid after the days specified below." & vbCrLf & vbCrLf & _
                                    "Valid ranges are between 1 and 180 days."


            ' The 180-day maximum matches the range stated in lblRetentionInfo. The 1-day minimum
            ' is not set here.
            updnInbox.Maximum = 180
            updnDeleted.Maximum = 180
            'Create 2 buttons that have the DialogResults set properly.
            'This makes the enter key work like the 'accept button' and the escape the 'cancel button'
            Dim btnCancel As New Button
            ' These two buttons exist only so the form has a CancelButton and an AcceptButton.
            ' Escape reaches CloseForm and Enter reaches OkForm, which forwards to cmdOk_Click.
            btnCancel.DialogResult = DialogResult.Cancel
            Me.Controls.Add(btnCancel)
            CancelButton = btnCancel
            AddHandler btnCancel.Click, AddressOf CloseForm

            Dim btnOk As New Button
            btnOk.DialogResult = DialogResult.OK
            Me.Controls.Add(btnOk)
            AcceptButton = btnOk
            AddHandler btnOk.Click, AddressOf OkForm

            cmdDelete.Enabled = False

            ' FormSize entries 0 to 5 each hold a width and height pair, growing from 527 x 442 to
            ' 873 x 733.
            FormSize(0).formWidth = 527
            FormSize(0).formHeight = 442


            FormSize(1).formWidth = 585
            FormSize(1).formHeight = 491


            FormSize(2).formWidth = 650
            FormSize(2).formHeight = 546


            FormSize(3).formWidth = 722
            FormSize(3).formHeight = 585


            FormSize(4).formWidth = 794
            FormSize(4).formHeight = 667

            FormSize(5).formWidth = 873
            FormSize(5).formHeight = 733

            ' Checkbox and counter values come first. The scheme colors follow only when EnvParent
            ' is set.
            LoadMainAppSettings()

            If Not EnvParent Is Nothing Then
                LoadCurrentScheme()
            End If

            ' On first use the schemes are converted to scheme files. The new flag is then stored
            ' in row 0 of MainAppSettings, which must exist or Rows(0) throws and the load is
            ' reported as failed. AcceptChanges marks the row unchanged.
            If EnvParent.ConvertedToSchemeFiles Then
                LoadEnvironmentSchemeFiles()
            Else

                EnvParent.ConvertUserSchemesToSchemeFiles()
                dr = oDS.Tables("MainAppSettings").Rows(0)
                dr("ConvertedToSchemeFiles") = EnvParent.ConvertedToSchemeFiles
                oDS.Tables("MainAppSettings").AcceptChanges()
                LoadEnvironmentSchemeFiles()
            End If

            ' mSchemeLoaded turns True only after the scheme files are loaded. Later calls to
            ' LoadEnvironmentScheme therefore also repaint the preview through the Set* routines.
            mSchemeDirty = False
            mSchemeLoaded = True
            Dim dt As DataTable
            ' Clearing the name first means that a user without a UserSchemeFiles row falls
            ' through to the built-in default below.
            mESFiles.DefaultSchemeName = ""
            Dim drs() As DataRow
            dt = oDS.Tables("UserSchemeFiles")
            ' Single quotes are doubled so that a name like A'B becomes 'A''B' inside the Select
            ' filter string. Only the first matching row is used.
            drs = dt.Select("Company = '" & Replace(EnvParent.CompanyName, "'", "''") & "' And UserName = '" & Replace(EnvParent.UserName, "'", "''") & "'")
            If drs.Length > 0 Then
                ' The stored SchemeFile path is reduced by oUtils.StripFileNameFromPath. The
                ' result is compared with each combo item's ToString below, so the two must
                ' produce the same text.
                mESFiles.DefaultSchemeName = oUtils.StripFileNameFromPath(drs(0)("SchemeFile"))
            End If

            'Find draderex default and current scheme
            For CurrentScheme = 0 To cboScheme.Items.Count - 1
                ' This match is case-insensitive, but the default-scheme match below is
                ' case-sensitive. amsDefaultIndex stays 0 when no such item exists, so the fallback is
                ' then the first item.
                If cboScheme.Items.Item(CurrentScheme).ToString.ToUpper = "AMSDEFAULT" Then
                    amsDefaultIndex = CurrentScheme
                End If
                ' This comparison is exact and case-sensitive. Exit For stops at the first match,
                ' so with duplicate names the earliest item is selected.
                If cboScheme.Items.Item(CurrentScheme).ToString = mESFiles.DefaultSchemeName Then
                    cboScheme.SelectedIndex = CurrentScheme
                    Exit For
                End If
            Next

            'If there was no default scheme created by user 
            'assign the default DRADEREX scheme
            If mESFiles.DefaultSchemeName.Length = 0 _
              Or cboScheme.SelectedIndex = -1 Then
                ' This runs when no default name was found or when no item matched it. The
                ' selection then falls back to amsDefaultIndex, and the default name is set to the
                ' built-in scheme name.
                cboScheme.SelectedIndex = amsDefaultIndex
                mESFiles.DefaultSchemeName = "DRADEREXDefault"
            End If

            ' A stored value of 0 or less counts as unset. For example, RetentionRulesInbox 0
            ' shows 45, while 30 shows 30.
            If mEnvParent.RetentionRulesInbox > 0 Then
                updnInbox.Text = mEnvParent.RetentionRulesInbox
            Else
                ' default is 45 days
                updnInbox.Text = InboxDefault.ToString
            End If

            If mEnvParent.RetentionRulesDeleted > 0 Then
                updnDeleted.Text = mEnvParent.RetentionRulesDeleted
            Else
                ' default is 45 days
                updnDeleted.Text = DeletedDefault.ToString
            End If

            chkShowUnderlineLetters.Checked = mEnvParent.ShowUnderLineLetters
            chkDisableDocumentCache.Checked = mEnvParent.DisableDocumentCache
            chkShowHelp.Visible = False

            ' All three counters share the same MinimumItemsToShow and MaximumItemsToShow limits
            ' from the environment.
            nudRecentItems.Value = mEnvParent.RecentItemsToShow
            nudRecentItems.Maximum = mEnvParent.MaximumItemsToShow
            nudRecentItems.Minimum = EnvParent.MinimumItemsToShow
            nudDeliveries.Value = mEnvParent.RecentDeliveriesToShow
            nudDeliveries.Maximum = mEnvParent.MaximumItemsToShow
            nudDeliveries.Minimum = mEnvParent.MinimumItemsToShow
            nudHistory.Value = mEnvParent.HistoryItemsToShow
            nudHistory.Maximum = mEnvParent.MaximumItemsToShow
            nudHistory.Minimum = mEnvParent.MinimumItemsToShow


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.frmMain_Load", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:frmMain_Load")
            ' The cursor is restored in Finally, so a failed load does not leave the wait cursor
            ' showing.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub CloseForm(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    Private Sub OkForm(ByVal sender As Object, ByVal e As EventArgs)
        ' Routes the hidden Accept button to the same code as the visible OK button.
        cmdOk_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Copies the colors EnvParent is using now into the swatch labels, then applies the edit rules
    ''' through SetAccess. The grid swatches are not set here.
    ''' </summary>
    Private Sub LoadCurrentScheme()
        Try

            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:LoadCurrentScheme")
            Dim rgb As System.Drawing.Color

            ' Each swatch's BackColor is the stored value that PutEnvironmentScheme later copies
            ' into the scheme, so the label is both the display and the data.
            lblPanelColor.BackColor = EnvParent.ColorBgPanel

            lblFieldHeadings.BackColor = EnvParent.ColorFGFieldHeadings

            lblUnderline.BackColor = EnvParent.ColorFGUnderLine

            lblLines.BackColor = EnvParent.ColorFGLines

            lblFormColor.BackColor = EnvParent.ColorBgForm

            lblNonKeyableText.BackColor = EnvParent.ColorFgNonKeyable

            lblKeyableText.BackColor = EnvParent.ColorFgKeyable

            lblKeyableBG.BackColor = EnvParent.ColorBgKeyable

            lblErrorText.BackColor = EnvParent.ColorFgError

            lblErrorBG.BackColor = EnvParent.ColorBgError

            lblMessageText.BackColor = EnvParent.ColorFgMessage

            lblMessageBG.BackColor = EnvParent.ColorBgMessage

            lblBgFKeyColor.BackColor = EnvParent.ColorBgFKeys

            lblFgFkeyColor.BackColor = EnvParent.ColorFgFKeys

            SetAccess()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.LoadCurrentScheme", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:LoadCurrentScheme")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors EnvParent's flags onto the checkboxes. Some control names differ from their source:
    ''' chkShowCommandBar shows ShowStatusBar and chkShowMenus shows ShowMenuTree.
    ''' </summary>
    Private Sub LoadMainAppSettings()
        Try

            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:LoadMainAppSettings")
            chkInsertKey.Checked = EnvParent.InsertStartUpMode
            chkArrowTab.Checked = EnvParent.ArrowTab
            chkMaxCharTab.Checked = EnvParent.AutoTab
            chkSelectText.Checked = EnvParent.SelectOn
            chkShowTime.Checked = EnvParent.ShowTime
            chkShowDate.Checked = EnvParent.ShowDate
            chkShowToolBar.Checked = EnvParent.ShowToolbar
            chkUseSelectWizard.Checked = EnvParent.UseSelectWizard
            chkShowCommandBar.Checked = EnvParent.ShowStatusBar
            chkShowMenus.Checked = EnvParent.ShowMenuTree
            ' chkShowHelp receives its value here even though frmMain_Load later hides the
            ' control.
            chkShowHelp.Checked = EnvParent.ShowHelp
            chkUseSelectWizard.Checked = EnvParent.UseSelectWizard
            chkBeeping.Checked = EnvParent.AllowBeeping
            chkPlusKeyToTab.Checked = EnvParent.MapPlusKeyToTabKey

            nudRecentItems.Value = mEnvParent.RecentItemsToShow
            nudDeliveries.Value = mEnvParent.RecentDeliveriesToShow
            nudHistory.Value = mEnvParent.HistoryItemsToShow

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.LoadMainAppSettings", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:LoadMainAppSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Closing is never cancelled here. The handler only shows the wait cursor while the form
    ''' closes.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim Cancel As Short = eventArgs.Cancel

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

    End Sub

    Private Sub lblbgFKeyColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblBgFKeyColor.Click
        ' The preview routine runs only when SetNewColor returns True, so the swatch and the
        ' preview change together. The two handlers below follow the same pattern.
        If SetNewColor(lblBgFKeyColor) Then SetFKeyColor()
    End Sub

    Private Sub lblFormColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblFormColor.Click
        If SetNewColor(lblFormColor) Then SetFormColor()
    End Sub

    Private Sub lblPanelColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblPanelColor.Click
        If SetNewColor(lblPanelColor) Then SetPanelColor()
    End Sub

#End Region

    ''' <summary>
    ''' Loads the selected scheme's colors. Once the schemes have been converted to files, it hands
    ''' off to LoadEnvironmentScheme. Otherwise it reads the UserSchemes row keyed by
    ''' cboScheme.SelectedValue and that row's first child row through oDS.Relations(0).
    ''' </summary>
    Private Sub zzGetEnvironmentScheme()
        Try

            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:GetEnvironmentScheme")
            Dim dr As DataRow
            Dim drs() As DataRow
            Dim rgb As System.Drawing.Color

            'if the converted to scheme files flag is true then open
            'the scheme file and load the settings from it.
            If EnvParent.ConvertedToSchemeFiles Then
                LoadEnvironmentScheme(DirectCast(cboScheme.SelectedItem, cEnvironment).SchemeName)
                Exit Sub
            End If
            dr = oDS.Tables("UserSchemes").Rows.Find(cboScheme.SelectedValue)
            ' A missing parent row exits quietly, and SetAccess is not run.
            If dr Is Nothing Then Exit Sub
            drs = dr.GetChildRows(oDS.Relations(0))
            dr = drs(0)

            If dr Is Nothing Then
                XtraMessageBox.Show("Couldn't find the row to load.", "Error: GetEnvironmentScheme", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' NOTE: following code converts from win32 color value to .net color value
            lblFormColor.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorBgForm"))

            lblPanelColor.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorBgPanel"))

            lblFieldHeadings.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFGFieldHeadings"))

            lblUnderline.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFGUnderLine"))

            lblLines.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFGLines"))

            lblKeyableText.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFgKeyable"))


            lblKeyableBG.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorBgKeyable"))


            lblNonKeyableText.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFGNonKeyable"))

            lblErrorText.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFgError"))

            lblErrorBG.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorBgError"))

            lblMessageText.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFgMessage"))

            lblMessageBG.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorBgMessage"))

            lblBgFKeyColor.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorBgFKeys"))

            lblFgFkeyColor.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFgFkeys"))

            lblBGGridColor.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorBGGrid"))

            lblFGGridLineColor.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFGGridLines"))

            lblBGGridHeading.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorBGGridHeading"))

            lblFGGridHeading.BackColor = System.Drawing.ColorTranslator.FromWin32(dr("ColorFGGridHeading"))
            ' The preview is repainted only after frmMain_Load has finished. During load, only the
            ' swatches are filled.
            If mSchemeLoaded Then

                SetFormColor()
                SetPanelColor()
                SetMessageColor()
                SetFKeyColor()
                SetFieldColors()
                SetLabelColors()
                SetLineColor()
                SetErrorColor()
                SetUnderlineColor()
                SetGridColor()

            End If
            SetAccess()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.GetEnvironmentScheme", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:GetEnvironmentScheme")
        End Try
    End Sub

    ''' <summary>
    ''' Searches mESFiles for the scheme whose SchemeName equals SchemeName exactly. That scheme
    ''' becomes mCrntScheme, its colors go into every swatch, and the edit rules are reapplied. If
    ''' no scheme matches, nothing changes, including the caption and the frame access.
    ''' </summary>
    Private Sub LoadEnvironmentScheme(ByVal SchemeName As String)
        Dim es As cEnvironment
        Dim f As cEnvironment
        Dim rgb As System.Drawing.Color

        Try
            For Each es In mESFiles
                f = es

                ' Exit For at the end of this branch means the first scheme with a given name wins
                ' if names repeat.
                If es.SchemeName = SchemeName Then
                    mCrntScheme = es

                    lblFormColor.BackColor = f.ColorBgForm

                    lblPanelColor.BackColor = f.ColorBgPanel

                    lblFieldHeadings.BackColor = f.ColorFGFieldHeadings

                    lblUnderline.BackColor = f.ColorFGUnderLine

                    lblLines.BackColor = f.ColorFGLines


                    lblKeyableText.BackColor = f.ColorFgKeyable


                    lblKeyableBG.BackColor = f.ColorBgKeyable


                    lblNonKeyableText.BackColor = f.ColorFgNonKeyable

                    lblErrorText.BackColor = f.ColorFgError

                    lblErrorBG.BackColor = f.ColorBgError

                    lblMessageText.BackColor = f.ColorFgMessage

                    lblMessageBG.BackColor = f.ColorBgMessage

                    lblBgFKeyColor.BackColor = f.ColorBgFKeys

                    lblFgFkeyColor.BackColor = f.ColorFgFKeys

                    lblBGGridColor.BackColor = f.ColorBGGrid

                    lblFGGridLineColor.BackColor = f.ColorFGGridLines

                    ' The grid heading swatches read the ColorBGGRidFixed and ColorFGGridFixed
                    ' properties. PutEnvironmentScheme writes these same two properties back.
                    lblBGGridHeading.BackColor = f.ColorBGGRidFixed

                    lblFGGridHeading.BackColor = f.ColorFGGridFixed
                    ' This applies the same mSchemeLoaded gate as the older loader, so choosing a
                    ' scheme during load does not repaint the preview.
                    If mSchemeLoaded Then

                        SetFormColor()
                        SetPanelColor()
                        SetMessageColor()
                        SetFKeyColor()
                        SetFieldHeadingsColor()
                        SetFieldColors()
                        SetLabelColors()
                        SetLineColor()
                        SetErrorColor()
                        SetUnderlineColor()
                        SetGridColor()

                    End If
                    SetAccess()
                    Exit For
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in LoadEnvironmentScheme.", ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Editing is allowed only for a scheme that isn't the DRADEREX one, and only while the combo
    ''' holds items. The grid frame is always disabled.
    ''' </summary>
    Private Sub SetAccess()
        Try
            cmdDelete.Enabled = Not mUsingDRADEREXScheme

            ' The caption is FormCaption followed by mCurrentSchemeName, so it changes whenever
            ' that field changes before this call.
            Me.Text = FormCaption & mCurrentSchemeName
            fraError.Enabled = (Not mUsingDRADEREXScheme) And (cboScheme.Items.Count > 0)
            fraFields.Enabled = (Not mUsingDRADEREXScheme) And (cboScheme.Items.Count > 0)
            fraFKeys.Enabled = (Not mUsingDRADEREXScheme) And (cboScheme.Items.Count > 0)
            fraForm.Enabled = (Not mUsingDRADEREXScheme) And (cboScheme.Items.Count > 0)
            fraLabels.Enabled = (Not mUsingDRADEREXScheme) And (cboScheme.Items.Count > 0)
            fraMessage.Enabled = (Not mUsingDRADEREXScheme) And (cboScheme.Items.Count > 0)
            fraGrids.Enabled = False

            ' Every scheme load ends here. Colors copied in by a load therefore do not count as
            ' user edits.
            mSchemeDirty = False

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetAccess", ex)
        End Try
    End Sub

    Private Sub zzMakeDefaultScheme()
        Try
            Dim dr As DataRow
            ' The flag stays True only while this routine runs. Finally clears it even when the
            ' write fails.
            mMakingDefaultScheme = True
            For Each dr In oDS.Tables("UserSchemes").Rows
            Next dr
            ' Saves oDS, with its schema, to the same file the other save paths use.
            oDS.WriteXml(EnvParent.SchemesXmlFile, System.Data.XmlWriteMode.WriteSchema)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.MakeDefaultScheme", ex)
        Finally
            mMakingDefaultScheme = False
        End Try
    End Sub

    ''' <summary>
    ''' Saves the swatch colors into the default scheme and returns True on success. It returns
    ''' False when the user declines or an error occurs. With mAddSchemeToList set, it first clones
    ''' EnvParent into a new scheme called sSchemeName, adds it to mESFiles and the combo, and
    ''' selects it.
    ''' </summary>
    Private Function PutEnvironmentScheme(Optional ByVal sSchemeName As String = "") As Boolean
        Dim dr As DataRow
        Dim dt As DataTable
        Dim drs() As DataRow
        Dim es As cEnvironment
        Dim sFilename As String
        Dim newScheme As cEnvironment

        Try
            ' mPuttingEnvironment is True only for the duration of the save. Finally resets it on
            ' every exit path, including the early Return.
            mPuttingEnvironment = True

            If mAddSchemeToList Then
                newScheme = EnvParent.Clone
                newScheme.DefaultScheme = True
                newScheme.SchemeName = sSchemeName
                mESFiles.DefaultSchemeName = sSchemeName
                mESFiles.Create(newScheme)
                cboScheme.Items.Add(newScheme)
                ' Add and make it the current scheme
                cboScheme.SelectedIndex = cboScheme.Items.Count - 1
            Else
                ' When no scheme is being added, the scheme shown in the form becomes the default
                ' scheme that receives the colors.
                mESFiles.DefaultSchemeName = mCurrentSchemeName
            End If

            ' If not adding a scheme, the scheme is not the last one changed and it has changed then ask the user
            ' if they want to apply the changes
            If Not mAddSchemeToList And (mLastSchemeChanged <> mESFiles.DefaultSchemeName) And mSchemeDirty Then
                If XtraMessageBox.Show("The proposed changes will be applied to Companies who use this Scheme on this workstation. " & vbCrLf & _
                                      "You may need to sign out of other companies that use this scheme and back on for these changes to take place." & vbCrLf & _
                                      "Do you want to do this?", "Apply Changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    ' Declining returns before any flag is cleared, so mSchemeDirty stays True and
                    ' a later save asks again.
                    Return False
                End If
            End If


            If mSchemeDirty Then mLastSchemeChanged = mESFiles.DefaultSchemeName

            ' The Scheme is no longer dirty
            mAddSchemeToList = False
            mSchemeDirty = False
            mSchemeHasChanged = False

            ' Update the scheme files
            For Each es In mESFiles

                If es.SchemeName <> mESFiles.DefaultSchemeName Then
                    ' Other schemes lose their default mark only in memory. Their files are not
                    ' rewritten on this pass.
                    es.DefaultScheme = False
                Else
                    With es
                        .DefaultScheme = True

                        .ColorBgForm = lblFormColor.BackColor

                        .ColorBgPanel = lblPanelColor.BackColor

                        .ColorFGFieldHeadings = lblFieldHeadings.BackColor

                        .ColorFGUnderLine = lblUnderline.BackColor

                        .ColorFGLines = lblLines.BackColor


                        .ColorFgKeyable = lblKeyableText.BackColor


                        .ColorBgKeyable = lblKeyableBG.BackColor


                        .ColorFgNonKeyable = lblNonKeyableText.BackColor

                        .ColorFgError = lblErrorText.BackColor

                        .ColorBgError = lblErrorBG.BackColor

                        .ColorFgMessage = lblMessageText.BackColor

                        .ColorBgMessage = lblMessageBG.BackColor

                        .ColorBgFKeys = lblBgFKeyColor.BackColor

                        .ColorFgFKeys = lblFgFkeyColor.BackColor

                        .ColorBGGrid = lblBGGridColor.BackColor

                        .ColorFGGridLines = lblFGGridLineColor.BackColor

                        .ColorBGGRidFixed = lblBGGridHeading.BackColor

                        .ColorFGGridFixed = lblFGGridHeading.BackColor

                    End With

                    ' The file name is built from the raw scheme name. Scheme "Blue" gives
                    ' StartupPath\Blue.DraderexESF, and characters not allowed in file names make
                    ' the write throw.
                    sFilename = Application.StartupPath & "\" & es.SchemeName & ".DraderexESF"
                    dt = oDS.Tables("UserSchemeFiles")
                    ' Each company and user pair has one UserSchemeFiles row. An existing row gets
                    ' its SchemeFile updated; otherwise a new row is added.
                    drs = dt.Select("Company = '" & Replace(es.CompanyName, "'", "''") & "' And UserName = '" & Replace(es.UserName, "'", "''") & "'")
                    If drs.Length > 0 Then
                        drs(0)("SchemeFile") = sFilename
                    Else
                        dr = dt.NewRow
                        dr("Company") = es.CompanyName
                        dr("UserName") = es.UserName
                        dr("SchemeFile") = sFilename
                        dt.Rows.Add(dr)
                    End If

                    sFilename = Application.StartupPath & "\" & es.SchemeName & ".DraderexESF"

                    ' Writes the default scheme's settings file with the colors just copied from
                    ' the swatches.
                    EnvParent.WriteEnvironmentSettingsFile(sFilename, es.CompanyName, es.UserName, es.DefaultScheme, es)

                End If

            Next es
            ' The schemes XML is saved only after the loop finishes. If any earlier write throws,
            ' the UserSchemeFiles changes are not persisted and the function returns False.
            oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)
            Return True

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.PutEnvironmentScheme", ex)
        Finally
            mPuttingEnvironment = False
        End Try

    End Function

End Class

' Lets the user view and change environment settings: color schemes, retention days, keyboard and
' display options, recent-item counts and font sizes. The Load handler copies current values from
' EnvParent into the controls, fills the scheme combo, and selects the user's scheme from the
' UserSchemeFiles table in the DataSet. Color swatches are labels whose BackColor holds each
' color. Clicking a swatch runs SetNewColor and then a matching Set*Color routine. Deleting a
' scheme removes it from the XML row, the mESFiles collection, the disk file and the combo, then
' rewrites the DataSet to EnvParent.SchemesXmlFile. Load reads DS, EnvParent, TreeViewControl,
' FavoritesControl and LeftPaneTabControl, so callers set them before the form is shown.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports Draderex.Utils
Imports SoltaVel
Imports Microsoft.VisualBasic.FileIO
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Partial Friend Class frmZalsaVioSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order of steps matters here. LoadMainAppSettings and LoadCurrentScheme fill the
    ''' checkboxes and swatches from EnvParent. LoadEnvironmentSchemeFiles then fills cboScheme, and
    ''' only after that does the selection loop search the combo items. Any exception is reported
    ''' through ShowError, and the Finally still restores the cursor.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:frmMain_Load")

            ' With no control box there is no title-bar close button, so the form closes through
            ' the Cancel and OK buttons created below.
            Me.ControlBox = False
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            lblColorDesc.Text = "You may not change the colors of the AmsDefault Scheme." & _
                " If you wish to change your screen colors select an alternate scheme" & _
                " or click the Add new scheme button."

            lblRetentionInfo.Text = _
               "Files in the Inbox Grid that are no longer useful can be moved from the Inbox Grid to the Deleted Grid after the days specified below." & vbCrLf & vbCrLf & _
               "Files in the Deleted Grid are moved to the Recycle Bin when they are removed from the Deleted Grid after the days specified below." & vbCrLf & vbCrLf & _
               "Valid ranges are between 1 and 180 days."

            updnInbox.Maximum = 180
            updnDeleted.Maximum = 180

            'added this aug 2003
            Dim btnCancel As New Button
            ' The Cancel button is built in code and registered as CancelButton, so pressing
            ' Escape raises its Click and runs CloseForm.
            btnCancel.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Controls.Add(btnCancel)
            CancelButton = btnCancel
            AddHandler btnCancel.Click, AddressOf Me.CloseForm

            Dim btnOk As New Button
            ' Registering it as AcceptButton makes Enter raise its Click. OkForm then passes the
            ' click on to cmdOk_Click.
            btnOk.DialogResult = DialogResult.OK
            Me.Controls.Add(btnOk)
            AcceptButton = btnOk
            AddHandler btnOk.Click, AddressOf Me.OkForm

            cmdDelete.Enabled = False
            ' Indexes 0 through 5 hold dimensions that grow with the index, from 527 x 442 up to
            ' 873 x 733.
            FormSize(0).formWidth = 527 'Small
            FormSize(0).formHeight = 442
            FormSize(1).formWidth = 585 'Med
            FormSize(1).formHeight = 491
            FormSize(2).formWidth = 650 'Large
            FormSize(2).formHeight = 546
            FormSize(3).formWidth = 722 'XLarge
            FormSize(3).formHeight = 585
            FormSize(4).formWidth = 794
            FormSize(4).formHeight = 667
            FormSize(5).formWidth = 873
            FormSize(5).formHeight = 733

            LoadMainAppSettings()
            If EnvParent IsNot Nothing Then
                LoadCurrentScheme()
            End If
            LoadEnvironmentSchemeFiles()

            ' The dirty flag starts cleared once the initial fill is done. mSchemeLoaded is set
            ' before the combo selection below, so later scheme loads also apply the Set*Color
            ' routines.
            mSchemeDirty = False
            mSchemeLoaded = True
            Dim nAmsSchemeFileIndex As Integer
            ' Only a UserSchemeFiles row for this company and user can set the name again.
            ' Otherwise the DraderexDefault fallback below applies.
            mESFiles.DefaultSchemeName = ""      'Clear this to force lookup of the users root scheme file 
            Dim oUserScheme As DataTable
            oUserScheme = oDS.Tables("UserSchemeFiles")
            Dim oFoundRows() As DataRow
            ' Single quotes are doubled inside the filter expression, so a company or user name
            ' that contains an apostrophe does not break DataTable.Select. Only the first matching
            ' row is used, and its path is cut down to the file name so it can be compared with
            ' the combo item text.
            oFoundRows = oUserScheme.Select("Company" & " = '" & _
                                               Replace(EnvParent.CompanyName, "'", "''") & "' And " & _
                                               "UserName" & " = '" & _
                                               Replace(EnvParent.UserName, "'", "''") & "'")
            If oFoundRows.Length > 0 Then
                mESFiles.DefaultSchemeName = oUtils.StripFileNameFromPath(CStr(oFoundRows(0)("SchemeFile")))
            End If
            Dim n As Integer
            ' The DraderexDefault match ignores case, while the user scheme match is exact. If no item
            ' is DraderexDefault, nAmsSchemeFileIndex stays 0 and the fallback below picks the first
            ' item.
            For n = 0 To cboScheme.Items.Count - 1
                ' search of the "DraderexDefault" scheme                 '1513
                If cboScheme.Items(n).ToString.ToUpper = "DRADEREXDEFAULT" Then
                    nAmsSchemeFileIndex = n
                End If
                If cboScheme.Items(n).ToString = mESFiles.DefaultSchemeName Then
                    cboScheme.SelectedIndex = n
                    Exit For
                End If
            Next n
            ' The fallback runs when no row was found or no combo item equalled the name. For
            ' example, with items "Blue" and "DRADEREXDEFAULT" and no user row, index 1 is
            ' selected and the name becomes DraderexDefault.
            If mESFiles.DefaultSchemeName.Length = 0 Or cboScheme.SelectedIndex = -1 Then
                'make amsDefault the default screen scheme '!513
                cboScheme.SelectedIndex = nAmsSchemeFileIndex
                mESFiles.DefaultSchemeName = "DraderexDefault"                                      '1513
            End If

            ' A stored value of zero or less is shown as 45 days. The maximum of 180 was set
            ' earlier.
            If mEnvParent.RetentionRulesInbox > 0 Then
                updnInbox.Text = CStr(mEnvParent.RetentionRulesInbox)
            Else
                updnInbox.Text = "45"
            End If
            If mEnvParent.RetentionRulesDeleted > 0 Then
                updnDeleted.Text = CStr(mEnvParent.RetentionRulesDeleted)
            Else
                updnDeleted.Text = "45"
            End If

            chkShowUnderlineLetters.Checked = mEnvParent.ShowUnderLineLetters
            chkDisableDocumentCache.Checked = mEnvParent.DisableDocumentCache
            chkShowKeyboardIcon.Checked = cUtils.KeyboardIconShouldBeVisible
            chkShowKeyboardOnFieldTouch.Checked = cUtils.ShowKeyboardWhenFieldTouched

            chkShowHelp.Visible = False

            ' Value is assigned before Maximum and Minimum. A NumericUpDown throws when Value
            ' falls outside its range at that moment, and the Catch would then report it. Setting
            ' a Maximum below the current Value pulls Value down to it.
            nudRecentItems.Value = mEnvParent.RecentItemsToShow
            nudRecentItems.Maximum = mEnvParent.MaximumItemsToShow
            nudRecentItems.Minimum = EnvParent.MinimumItemsToShow

            nudDeliveries.Value = mEnvParent.RecentDeliveriesToShow
            nudDeliveries.Maximum = mEnvParent.MaximumItemsToShow
            nudDeliveries.Minimum = mEnvParent.MinimumItemsToShow

            nudHistory.Value = mEnvParent.HistoryItemsToShow
            nudHistory.Maximum = mEnvParent.MaximumItemsToShow
            nudHistory.Minimum = mEnvParent.MinimumItemsToShow

            ' The spinner shows the font list count minus the font index, so a lower index gives a
            ' higher spinner value. For example, with 20 entries and MenuFontIndex 5 the spinner
            ' gets 15. If Minimum were 16, the clamp below raises it to 16.
            updnSizeOfMenuToolbarStatusBar.Minimum = Common.FontInfoList.Count - Common.GetFontIndexBasedOnPercentScreenHeight(0.01F)    '1409
            updnSizeOfMenuToolbarStatusBar.Maximum = Common.FontInfoList.Count - Common.GetFontIndexBasedOnPercentScreenHeight(0.036F)  '1409
            mCurrentMenuFontIndex = Common.FontInfoList.Count - cUtils.MenuFontIndex
            If CDec(mCurrentMenuFontIndex) < updnSizeOfMenuToolbarStatusBar.Minimum Then
                mCurrentMenuFontIndex = updnSizeOfMenuToolbarStatusBar.Minimum
            ElseIf CDec(mCurrentMenuFontIndex) > updnSizeOfMenuToolbarStatusBar.Maximum Then
                mCurrentMenuFontIndex = updnSizeOfMenuToolbarStatusBar.Maximum
            End If
            updnSizeOfMenuToolbarStatusBar.Value = mCurrentMenuFontIndex                          '1409

            ' New code for setting the font of the menu tree, 1537
            updnTextSizeInMenuTree.Minimum = 1
            updnTextSizeInMenuTree.Maximum = Common.GridFontList.Count
            mCurrentMenuTreeFontIndex = Common.GridFontList.Count - TreeViewControl.FontIndex
            If CDec(mCurrentMenuTreeFontIndex) < updnTextSizeInMenuTree.Minimum Then
                mCurrentMenuTreeFontIndex = updnTextSizeInMenuTree.Minimum
            ElseIf CDec(mCurrentMenuTreeFontIndex) > updnTextSizeInMenuTree.Maximum Then
                mCurrentMenuTreeFontIndex = updnTextSizeInMenuTree.Maximum
            End If
            updnTextSizeInMenuTree.Value = mCurrentMenuTreeFontIndex

            ' New code for setting the font of the favoriteslist, 1537
            updnTextSizeInFavoritesList.Minimum = 1
            updnTextSizeInFavoritesList.Maximum = Common.GridFontList.Count
            ' This uses the same inversion and clamp as the menu tree, based on the favorites
            ' control's FontIndex.
            mCurrentFavoritesFontIndex = Common.GridFontList.Count - FavoritesControl.FontIndex
            If CDec(mCurrentFavoritesFontIndex) < updnTextSizeInFavoritesList.Minimum Then
                mCurrentFavoritesFontIndex = updnTextSizeInFavoritesList.Minimum
            ElseIf CDec(mCurrentFavoritesFontIndex) > updnTextSizeInFavoritesList.Maximum Then
                mCurrentFavoritesFontIndex = updnTextSizeInFavoritesList.Maximum
            End If
            updnTextSizeInFavoritesList.Value = mCurrentFavoritesFontIndex


            ' Records the left pane's visibility and selected tab as they were when the form
            ' opened.
            mLeftPaneTabControlCurrentVisible = LeftPaneTabControl.Visible
            mLeftPaneTabControlCurrentSelectedIndex = LeftPaneTabControl.SelectedIndex

            ' The minimum adds the offset MinAutoFontIndex minus StdGridFontIndex. For example,
            ' with 12 entries, a 1% index of 10, MinAuto 3 and Std 5, the result is 12 - 10 + (3 -
            ' 5) = 0.
            updnSizeOfStandardAutoSizeGridFont.Minimum = Common.GridFontList.Count - Common.GetGridFontIndexBasedOnPercentScreenHeight(0.01F) + (Common.MinAutoFontIndex - Common.StdGridFontIndex) '1409
            updnSizeOfStandardAutoSizeGridFont.Maximum = Common.GridFontList.Count - Common.GetGridFontIndexBasedOnPercentScreenHeight(0.028F)  '1409
            mCurrentGridFontIndex = Common.GridFontList.Count - Common.StdGridFontIndex
            If CDec(mCurrentGridFontIndex) < updnSizeOfStandardAutoSizeGridFont.Minimum Then
                mCurrentGridFontIndex = updnSizeOfStandardAutoSizeGridFont.Minimum
            ElseIf CDec(mCurrentGridFontIndex) > updnSizeOfStandardAutoSizeGridFont.Maximum Then
                mCurrentGridFontIndex = updnSizeOfStandardAutoSizeGridFont.Maximum
            End If
            updnSizeOfStandardAutoSizeGridFont.Value = mCurrentGridFontIndex              '1409

            ckUnlockGridAutoSize.Checked = UserSettingsSavedInDatabaseOnServer.UserSettings.UnlockGridAutoSize

        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.frmMain_Load", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:frmMain_Load")
            Cursor = System.Windows.Forms.Cursors.Default
            ' This is set in Finally, so the screen counts as initialized even when loading failed
            ' partway.
            mScreenHasBeenInitialized = True
        End Try
    End Sub

    Private Sub CloseForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim cEns As cEnvironment
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:cmdDelete_click")

            ' The combo text is upper-cased before StartsWith, so this check matches only when
            ' DRADEREXKey is itself upper case.
            If cboScheme.Text.ToUpper.StartsWith(DRADEREXKey) Then
                DevExpress.XtraEditors.XtraMessageBox.Show("Can't Delete AMS Schemes. Only user created schemes can be deleted.", "Delete Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If (DevExpress.XtraEditors.XtraMessageBox.Show("Deleting the Scheme '" & mCurrentSchemeName & "' may affect other Companies who use this Scheme on this workstation. " & vbCrLf & _
                                                "This Scheme will be replaced with the AMSDefault Scheme. You may need to sign out of other companies that use this scheme and back on for these changes to take place." & vbCrLf & _
                                                "Do you want to do this?", "Delete Scheme?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No) Then
                Exit Sub
            End If

            ' Remove the scheme file 
            cEns = DirectCast(cboScheme.SelectedItem, cEnvironment)
            EnvParent.DeleteSchemeFileFromXml(cEns.UserName, cEns.CompanyName, mCrntSchemeFile)

            mESFiles.Remove(cEns)
            If IO.File.Exists(mCrntSchemeFile) Then IO.File.Delete(mCrntSchemeFile)
            cboScheme.Items.Remove(cboScheme.SelectedItem)
            ' Selecting index 0 afterwards throws when the combo has become empty, and the Catch
            ' reports it. The DataSet is written with its schema so the file can be read back with
            ' the same table structure.
            mSchemeHasChanged = True

            cboScheme.SelectedIndex = 0
            oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)

        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cmdDelete_Click.", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:cmdDelete_click")
        End Try
    End Sub

    Private Sub cmdLoad_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' The scheme is looked up by the SchemeName of the selected item, not by its file, through
        ' LoadEnvironmentScheme.
        LoadEnvironmentScheme(DirectCast(cboScheme.SelectedItem, cEnvironment).SchemeName)
    End Sub


    Private Sub OkForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Passes the runtime OK button's Click on to cmdOk_Click with the same sender and
        ' arguments.
        cmdOk_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Only the 14 non-grid swatches are filled here, while LoadEnvironmentScheme also fills the
    ''' grid swatches.
    ''' </summary>
    Private Sub LoadCurrentScheme()
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:LoadCurrentScheme")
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
            ' SetAccess also clears mSchemeDirty, so loading the current scheme never leaves it
            ' marked as changed.
            SetAccess()
        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.LoadCurrentScheme", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:LoadCurrentScheme")
        End Try
    End Sub

    Private Sub LoadMainAppSettings()
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:LoadMainAppSettings")
            ' Each checkbox mirrors one EnvParent flag. The three NumericUpDown values set here
            ' are assigned again, together with their ranges, later in Load.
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
            chkShowHelp.Checked = EnvParent.ShowHelp
            chkUseSelectWizard.Checked = EnvParent.UseSelectWizard
            chkBeeping.Checked = EnvParent.AllowBeeping
            chkPlusKeyToTab.Checked = EnvParent.MapPlusKeyToTabKey
            nudRecentItems.Value = mEnvParent.RecentItemsToShow
            nudDeliveries.Value = mEnvParent.RecentDeliveriesToShow
            nudHistory.Value = mEnvParent.HistoryItemsToShow
            chkStartInAutoFullscreenMode.Checked = mEnvParent.StartInAutoFullScreenMode

        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.LoadMainAppSettings", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:LoadMainAppSettings")
        End Try
    End Sub

    Private Sub frmMain_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) _
        Handles Me.Closing

        ' Only the cursor changes on closing. The close is never cancelled here.
        Cursor = System.Windows.Forms.Cursors.WaitCursor
    End Sub

    Private Sub lblbgFKeyColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles lblBgFKeyColor.Click

        ' The preview is applied only when SetNewColor returns True. The other swatch handlers
        ' follow the same pattern.
        If SetNewColor(lblBgFKeyColor) Then
            SetFKeyColor()
        End If
    End Sub

    Private Sub lblFormColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles lblFormColor.Click

        If SetNewColor(lblFormColor) Then
            SetFormColor()
        End If
    End Sub

    Private Sub lblPanelColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles lblPanelColor.Click

        If SetNewColor(lblPanelColor) Then
            SetPanelColor()
        End If
    End Sub

    'The filename does not need to be stored if the scheme name is known.
    Private Sub LoadEnvironmentScheme(ByVal SchemeName As String)
        ' The search is linear and uses exact, case-sensitive name equality. The first match
        ' becomes mCrntScheme and Exit For stops the search, so a duplicate name later in mESFiles
        ' is never used. When no scheme matches, the swatches and mCrntScheme stay unchanged.
        Dim e As cEnvironment
        Try
            For Each e In mESFiles
                With e
                    If .SchemeName = SchemeName Then
                        mCrntScheme = e
                        lblFormColor.BackColor = e.ColorBgForm
                        lblPanelColor.BackColor = e.ColorBgPanel
                        lblFieldHeadings.BackColor = e.ColorFGFieldHeadings

                        lblUnderline.BackColor = e.ColorFGUnderLine
                        lblLines.BackColor = e.ColorFGLines

                        lblKeyableText.BackColor = e.ColorFgKeyable
                        lblKeyableBG.BackColor = e.ColorBgKeyable
                        lblNonKeyableText.BackColor = e.ColorFgNonKeyable

                        lblErrorText.BackColor = e.ColorFgError
                        lblErrorBG.BackColor = e.ColorBgError
                        lblMessageText.BackColor = e.ColorFgMessage
                        lblMessageBG.BackColor = e.ColorBgMessage
                        lblBgFKeyColor.BackColor = e.ColorBgFKeys
                        lblFgFkeyColor.BackColor = e.ColorFgFKeys

                        ' Only this path fills the four grid swatches. LoadCurrentScheme leaves
                        ' them as they were.
                        lblBGGridColor.BackColor = e.ColorBGGrid
                        lblFGGridLineColor.BackColor = e.ColorFGGridLines
                        lblBGGridHeading.BackColor = e.ColorBGGRidFixed
                        lblFGGridHeading.BackColor = e.ColorFGGridFixed

                        ' The Set*Color routines run only after Load has set mSchemeLoaded. Before
                        ' that, only the swatch labels are filled.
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

                End With
            Next

        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in LoadEnvironmentScheme.", ex)
        Finally

        End Try
    End Sub

    Private Sub SetAccess()
        Try
            ' The Delete button depends only on mUsingAMSScheme. The edit frames also need at
            ' least one combo item. The grids frame is always disabled, and the dirty flag is
            ' cleared at the end.
            cmdDelete.Enabled = Not mUsingAMSScheme      '1453
            fraError.Enabled = Not mUsingAMSScheme And cboScheme.Items.Count > 0 '1453
            fraFields.Enabled = Not mUsingAMSScheme And cboScheme.Items.Count > 0 '1453
            fraFKeys.Enabled = Not mUsingAMSScheme And cboScheme.Items.Count > 0 '1453
            fraForm.Enabled = Not mUsingAMSScheme And cboScheme.Items.Count > 0 '1453
            fraLabels.Enabled = Not mUsingAMSScheme And cboScheme.Items.Count > 0 '1453
            fraMessage.Enabled = Not mUsingAMSScheme And cboScheme.Items.Count > 0 '1453
            fraGrids.Enabled = False
            mSchemeDirty = False

        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetAccess", ex)
        End Try
    End Sub

    Private Sub zzMakeDefaultScheme()
        Try
            ' The flag stays raised while the DataSet is written to the schemes file. Finally
            ' clears it even when WriteXml throws.
            mMakingDefaultScheme = True
            For Each r As DataRow In oDS.Tables("UserSchemes").Rows
            Next

            ' Update the schemes file on disk
            oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)

        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.MakeDefaultScheme", ex)
        Finally
            mMakingDefaultScheme = False
        End Try
    End Sub

#Region "Property procedures"
    ' The DataSet that stores the schemes and XML file
    Public Property DS() As DataSet
        Get
            ' The DataSet holds the UserSchemeFiles table that Load queries, so it must be
            ' assigned before the form loads.
            Return oDS
        End Get
        Set(ByVal value As DataSet)
            oDS = value
        End Set
    End Property

    ' Parent Environment object
    Public Property EnvParent() As cEnvironment
        Get
            ' Load reads the company, user, retention and item-count values from this object.
            Return mEnvParent
        End Get
        Set(ByVal value As cEnvironment)
            mEnvParent = value
        End Set
    End Property

    ' Scheme dirty flag
    Public Property SchemeDirty() As Boolean
        Get
            ' Both Load and SetAccess reset this flag to False.
            Return mSchemeDirty
        End Get
        Set(ByVal value As Boolean)
            mSchemeDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Load reads this control's Visible and SelectedIndex, and the next two controls' FontIndex,
    ''' so all three must be assigned before the form is shown.
    ''' </summary>
    Public Property LeftPaneTabControl() As amsTab

    Public Property TreeViewControl() As draderexTreeViewCtl

    Public Property FavoritesControl() As draderexOutlookBar

#End Region


End Class     'End of frmMain

' Manages color scheme files for a settings form. LoadEnvironmentSchemeFiles reads each scheme
' file in the startup folder through AddEnvironmentSettingsFilesToCollection, which adds every
' parsed scheme to both mESFiles and cboScheme. Each color label's BackColor holds one scheme
' color. A label click opens SetNewColor, and a matching Set method then copies the new color into
' the live EnvParent settings. PutEnvironmentScheme reads the labels back into the default scheme,
' writes its file and saves the shared dataset oDS. cmdOk_Click stores the check box and font
' settings and then closes the form. The flags mSchemeDirty, mAddSchemeToList and
' mLastSchemeChanged link color editing to the save prompt.
Option Strict On

Imports Draderex.Utils

Partial Friend Class frmZalsaVioSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves the label colors into the scheme named by mESFiles.DefaultSchemeName and clears the
    ''' default mark on every other loaded scheme. It records that scheme's file path for the
    ''' company and user in UserSchemeFiles, then writes oDS to SchemesXmlFile. sSchemeName is used
    ''' only when mAddSchemeToList is set. Returns True when saved. Returns False when the user
    ''' declines, or after an error is shown, because the function then ends without a Return.
    ''' </summary>
    Private Function PutEnvironmentScheme(Optional ByVal sSchemeName As String = "") As Boolean
        Dim drVec() As DataRow
        Dim dtSchemes As DataTable
        Dim env As cEnvironment
        Dim settingsFile As String
        Dim csNew As cEnvironment
        Try
            ' Set for the whole save and cleared in Finally, which also runs after the early
            ' Return False.
            mPuttingEnvironment = True

            ' A new scheme is cloned from the live EnvParent settings, so it starts from the
            ' current values. It is marked default, registered with mESFiles, then appended to
            ' cboScheme and selected.
            If mAddSchemeToList Then
                csNew = CType(EnvParent.Clone(), cEnvironment)
                csNew.DefaultScheme = True
                csNew.SchemeName = sSchemeName
                mESFiles.DefaultSchemeName = sSchemeName
                mESFiles.Create(csNew)

                cboScheme.Items.Add(csNew)
                cboScheme.SelectedIndex = cboScheme.Items.Count - 1
            Else
                ' When no scheme is being added, the save targets the scheme current in the form.
                mESFiles.DefaultSchemeName = mCurrentSchemeName
            End If

            If Not mAddSchemeToList And mLastSchemeChanged <> mESFiles.DefaultSchemeName And mSchemeDirty Then
                If DevExpress.XtraEditors.XtraMessageBox.Show("The proposed changes will be applied to Companies who use this Scheme on this workstation. " & vbCrLf &
                                                              "You may need to sign out of other companies that use this scheme and back on for these changes to take place." & vbCrLf &
                                                              "Do you want to do this?",
                                                              "Apply Changes?",
                                                              MessageBoxButtons.YesNo,
                                                              MessageBoxIcon.Question) = DialogResult.No Then
                    Return False
                End If
            End If

            If mSchemeDirty Then
                mLastSchemeChanged = mESFiles.DefaultSchemeName
            End If

            ' Flags are cleared only once the save is going ahead, so a declined save keeps them
            ' for the next attempt.
            mAddSchemeToList = False
            mSchemeDirty = False
            mSchemeHasChanged = False

            ' Only a scheme whose name equals the default name gets the label colors and the table
            ' and file updates. Every other scheme only has DefaultScheme set to False.
            For Each env In mESFiles
                If env.SchemeName <> mESFiles.DefaultSchemeName Then
                    env.DefaultScheme = False
                    ' If we don't mark these files as NOT the default connection data file, SBPRO will crash
                    ' when you start SBPRO.
                    ' It appears that only .AMSESF files have the DefaultScheme XML node and the DefaultScheme was found to be TRUE.
                    ' It was in the ConnectionData files'
                Else

                    ' The labels here are the same 18 colors that
                    ' AddEnvironmentSettingsFilesToCollection reads from a scheme file, so a saved
                    ' scheme reloads with the same values.
                    With env ' do not write out .DraderexCDF File.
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

                    ' For example, a scheme named Blue gives "<StartupPath>\Blue.DraderexESF".
                    settingsFile = Application.StartupPath & "\" & env.SchemeName & ".DraderexESF"

                    dtSchemes = oDS.Tables("UserSchemeFiles")
                    ' Single quotes are doubled so a name such as A'B becomes 'A''B' in the filter
                    ' expression and cannot end the string literal early.
                    drVec = dtSchemes.Select("Company = '" _
                                             & Replace(env.CompanyName, "'", "''") & "' And UserName = '" _
                                             & Replace(env.UserName, "'", "''") & "'")

                    ' When several rows match company and user, only the first gets the new path.
                    ' With no match, a new row is added for them.
                    If drVec.Length > 0 Then
                        drVec(0).Item("SchemeFile") = settingsFile
                    Else
                        Dim newRow As DataRow
                        newRow = dtSchemes.NewRow()
                        newRow.Item("Company") = env.CompanyName
                        newRow.Item("UserName") = env.UserName
                        newRow.Item("SchemeFile") = settingsFile
                        dtSchemes.Rows.Add(newRow)
                    End If

                    ' The scheme is still recorded in the XML above, but its file is not
                    ' rewritten. The match needs DRADEREXKey to be upper case, because only the
                    ' scheme name is upper-cased.
                    If Not env.SchemeName.ToUpper.StartsWith(DRADEREXKey) Then
                        ' Prevents overwriting the Key File
                        settingsFile = Application.StartupPath & "\" & env.SchemeName & ".DraderexESF"
                        ' Writes to the same path stored in SchemeFile above, so the table entry
                        ' and the written file agree.
                        EnvParent.WriteEnvironmentSettingsFile(settingsFile, env.CompanyName, env.UserName, env.DefaultScheme, env)

                    End If
                End If
            Next

            ' Written once after the loop with its schema, so every row change made above is saved
            ' in a single file write.
            oDS.WriteXml(EnvParent.SchemesXmlFile, System.Data.XmlWriteMode.WriteSchema)

            Return True

        Catch ex As Exception
            ' No Return follows, so the function yields False after the error is shown.
            GarreFenDlg.ShowError("An error occurred in Environment.Main.PutEnvironmentScheme", ex)
        Finally
            mPuttingEnvironment = False
        End Try

    End Function

    ''' <summary>
    ''' Reads a scheme file as plain text: a first line, then 18 lines, each a Win32 color integer
    ''' in fixed order. Company and user come from EnvParent, and the scheme name comes from the
    ''' file path. On a missing file only an error is shown. On any other failure, such as a line
    ''' that is not a number making CInt throw, the file is set aside as corrupt and nothing is
    ''' added.
    ''' </summary>
    Private Sub AddEnvironmentSettingsFilesToCollection(ByVal Filename As String)
        Dim fs As System.IO.FileStream = Nothing
        Dim r As System.IO.StreamReader = Nothing
        Dim csNew As cEnvironment

        Try
            ' FileShare.Read lets other readers open the file while it is loaded.
            fs = New System.IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            r = New System.IO.StreamReader(fs)

            ' Consumes the first line so the color values begin on the second line.
            Dim sSchemeName As String = r.ReadLine

            csNew = New cEnvironment
            With csNew
                .CompanyName = EnvParent.CompanyName
                .UserName = EnvParent.UserName
                .SchemeName = oUtils.StripFileNameFromPath(Filename)

                ' FromWin32 takes a value whose low byte is red, so a line of 255 gives pure red
                ' and 16711680 gives pure blue. This line order differs from the order of the With
                ' block in PutEnvironmentScheme: non-keyable text comes before the keyable pair,
                ' and each error and message background comes before its text.
                .ColorBgForm = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorBgPanel = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFGFieldHeadings = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFGUnderLine = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFGLines = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFgNonKeyable = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorBgKeyable = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFgKeyable = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorBgError = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFgError = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorBgMessage = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFgMessage = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorBgFKeys = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFgFKeys = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))

                .ColorBGGrid = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFGGridLines = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorBGGRidFixed = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
                .ColorFGGridFixed = System.Drawing.ColorTranslator.FromWin32(CInt(r.ReadLine))
            End With

            ' Reached only after all 18 colors parse, so a partly read file adds nothing to either
            ' list.
            mESFiles.Create(csNew)
            cboScheme.Items.Add(csNew)

        Catch ex As System.IO.FileNotFoundException
            GarreFenDlg.ShowError("An error occurred in AddEnvironmentSettingsFilesToCollection reading Scheme File '" & Filename & "'. The File is missing!", ex)
        Catch ex As Exception
            ' Setting the variables to Nothing after closing makes the Finally block skip a second
            ' close.
            If Not r Is Nothing Then
                r.Close()
                r = Nothing
            End If

            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If

            ' The streams are closed above first because File.Delete fails while this file is
            ' still open. The copy overwrites any older "-corrupt" file, and the delete keeps the
            ' next load from reading this file again. If the copy or delete throws, the error is
            ' shown and the caller goes on loading the other files.
            Try
                System.IO.File.Copy(Filename, Filename & "-corrupt", True)
                System.IO.File.Delete(Filename)
                GarreFenDlg.ShowError("An error occurred in AddEnvironmentSettingsFilesToCollection reading Scheme File '" & Filename & "'. The File may be corrupt and has been renamed to '" & Filename & "-corrupt'.", ex)
            Catch exMove As Exception
                GarreFenDlg.ShowError("An error occurred in AddEnvironmentSettingsFilesToCollection reading Scheme File '" & Filename & "'. The File may be corrupt and could not be renamed.", ex)
            End Try
        Finally
            ' Closes the file on success and after a missing-file error. Closing the reader also
            ' closes its underlying stream.
            If Not r Is Nothing Then
                r.Close()
            End If

            If Not fs Is Nothing Then
                fs.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds both scheme lists from every file with the scheme extension in the startup folder.
    ''' They are cleared first, so a reload does not duplicate entries. Files that fail to load are
    ''' simply absent, and combo order follows the order GetFiles returns.
    ''' </summary>
    Friend Sub LoadEnvironmentSchemeFiles()
        Try
            Dim schemeFiles() As String
            Dim i As Integer

            schemeFiles = System.IO.Directory.GetFiles(Application.StartupPath, "*.DraderexESF")

            cboScheme.Items.Clear()
            mESFiles.Clear()

            For i = 0 To schemeFiles.Length - 1
                AddEnvironmentSettingsFilesToCollection(schemeFiles(i))
            Next i

            ' Items are cEnvironment objects, so the combo shows each one's SchemeName property.
            cboScheme.DisplayMember = "SchemeName"

            ' SetAccess runs only when no scheme file was loaded.
            If cboScheme.Items.Count = 0 Then
                SetAccess()
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in LoadEnvironmentSchemeFiles.", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' This and the Set methods below copy label colors into the live EnvParent settings only. They
    ''' neither mark the scheme dirty nor write files; PutEnvironmentScheme does the saving.
    ''' </summary>
    Private Sub SetPanelColor()
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:SetPanelColor")

            EnvParent.ColorBgPanel = lblPanelColor.BackColor
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetPanelColor", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:SetPanelColor")
        End Try
    End Sub

    Private Sub SetFormColor()
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:SetFormColor")
            EnvParent.ColorBgForm = lblFormColor.BackColor

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetFormColor", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:SetFormColor")
        End Try
    End Sub

    Private Sub SetFKeyColor()
        Try
            ' The pair is applied together and only when the two colors differ. On equal colors a
            ' message is shown and EnvParent keeps its old pair. Background is passed first here,
            ' which is harmless because the check is symmetric.
            If ForegroundBackgroundColorsAreValid(lblBgFKeyColor.BackColor, lblFgFkeyColor.BackColor) Then
                EnvParent.ColorBgFKeys = lblBgFKeyColor.BackColor
                EnvParent.ColorFgFKeys = lblFgFkeyColor.BackColor
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetFkeyColor", ex)
        End Try
    End Sub

    Private Sub SetFieldColors()
        Try
            If ForegroundBackgroundColorsAreValid(lblKeyableBG.BackColor, lblKeyableText.BackColor) Then
                EnvParent.ColorBgKeyable = lblKeyableBG.BackColor
                EnvParent.ColorFgKeyable = lblKeyableText.BackColor
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetFieldColors", ex)
        End Try
    End Sub

    Private Sub SetFieldHeadingsColor()
        Try
            ' Field headings, underline, lines and non-keyable text have no paired color, so they
            ' are copied without a check.
            EnvParent.ColorFGFieldHeadings = lblFieldHeadings.BackColor

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetFieldHeadingsColor", ex)
        End Try
    End Sub

    Private Sub SetUnderlineColor()
        Try
            EnvParent.ColorFGUnderLine = lblUnderline.BackColor
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetUnderlineColor", ex)
        End Try

    End Sub

    Private Sub SetLineColor()
        Try
            EnvParent.ColorFGLines = lblLines.BackColor
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetLineColor", ex)
        End Try

    End Sub

    Private Sub SetLabelColors()
        Try
            EnvParent.ColorFgNonKeyable = lblNonKeyableText.BackColor
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetLabelColors", ex)
        End Try

    End Sub

    Private Sub SetMessageColor()
        Try
            If ForegroundBackgroundColorsAreValid(lblMessageText.BackColor,
                                                  lblMessageBG.BackColor) Then
                EnvParent.ColorFgMessage = lblMessageText.BackColor
                EnvParent.ColorBgMessage = lblMessageBG.BackColor
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetMessageColor", ex)
        End Try

    End Sub

    Private Sub SetErrorColor()
        Try
            If ForegroundBackgroundColorsAreValid(lblErrorText.BackColor,
                                                  lblErrorBG.BackColor) Then
                EnvParent.ColorFgError = lblErrorText.BackColor
                EnvParent.ColorBgError = lblErrorBG.BackColor
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetErrorColor", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Shows an information message and returns False when the two colors have the same ARGB value;
    ''' otherwise it returns True.
    ''' </summary>
    Private Function ForegroundBackgroundColorsAreValid(ByVal ForeColor As System.Drawing.Color,
                                                        ByVal BackColor As System.Drawing.Color) As Boolean
        Try
            ' Colors are compared by ARGB value, so a named color and an unnamed color with the
            ' same ARGB count as the same. The check is symmetric, so argument order does not
            ' matter.
            If ForeColor.ToArgb = BackColor.ToArgb Then
                DevExpress.XtraEditors.XtraMessageBox.Show("The Foreground and Background colors cannot be the same or the Text will not show up.",
                           "Colors must be different",
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Information)
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ForegroundBackgroundColorsAreValid.", ex)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Opens the shared ColorDialog1 preset to the label's color. Returns True only when a
    ''' different color was chosen and its text and background pair still differ. It then sets
    ''' mSchemeDirty, so PutEnvironmentScheme will ask before applying. The caller's Set method
    ''' applies the color to EnvParent.
    ''' </summary>
    Private Function SetNewColor(ByRef crntLabel As Label) As Boolean
        Dim bgColor As System.Drawing.Color
        Dim colorDlg As ColorDialog
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:SetNewColor")

            bgColor = crntLabel.BackColor

            colorDlg = ColorDialog1
            colorDlg.Color = bgColor
            colorDlg.AllowFullOpen = True
            colorDlg.FullOpen = True
            colorDlg.AnyColor = True
            ' The dialog result is not checked. On Cancel the Color property keeps the preset
            ' value, so the comparison below sees no change.
            colorDlg.ShowDialog()

            ' Choosing the color already shown returns False, and nothing is marked dirty.
            If colorDlg.Color.ToArgb <> bgColor.ToArgb Then
                crntLabel.BackColor = colorDlg.Color
                ' A text color equal to its background is put back to the starting color.
                If Not PairedColorsAreValid(crntLabel) Then
                    crntLabel.BackColor = bgColor
                    Return False
                End If
                mSchemeDirty = True
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.SetNewColor", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:SetNewColor")
        End Try

    End Function

    ''' <summary>
    ''' Finds the label's partner among the four text and background pairs (message, error, keyable,
    ''' function keys) and checks the pair. Any other label, such as form, panel or grid colors, has
    ''' no partner and passes.
    ''' </summary>
    Private Function PairedColorsAreValid(ByVal lbl As Label) As Boolean
        If lbl Is lblMessageText OrElse lbl Is lblMessageBG Then
            Return ForegroundBackgroundColorsAreValid(lblMessageText.BackColor, lblMessageBG.BackColor)
        End If
        If lbl Is lblErrorText OrElse lbl Is lblErrorBG Then
            Return ForegroundBackgroundColorsAreValid(lblErrorText.BackColor, lblErrorBG.BackColor)
        End If
        If lbl Is lblKeyableText OrElse lbl Is lblKeyableBG Then
            Return ForegroundBackgroundColorsAreValid(lblKeyableBG.BackColor, lblKeyableText.BackColor)
        End If
        If lbl Is lblBgFKeyColor OrElse lbl Is lblFgFkeyColor Then
            Return ForegroundBackgroundColorsAreValid(lblBgFKeyColor.BackColor, lblFgFkeyColor.BackColor)
        End If
        Return True
    End Function

    Private Sub lblKeyableText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblKeyableText.Click
        Try
            Dim Index As Short
            Dim MyLabel As System.Windows.Forms.Label
            MyLabel = CType(sender, System.Windows.Forms.Label)
            Index = CShort(GetIndexFromName(MyLabel))
            ' SetFieldColors then applies both keyable colors, the text chosen here and the
            ' current background.
            If SetNewColor(CType(sender, Label)) Then SetFieldColors()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.lblKeyableText_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Joins every digit character of the control name in order and converts the result. Example: a
    ''' name lbl1x2 yields "12" and returns 12, because the digits need not be adjacent.
    ''' </summary>
    Private Function GetIndexFromName(ByVal ctl As Windows.Forms.Control) As Integer
        Try
            Dim i As Integer
            Dim sTmp As String

            For i = 0 To ctl.Name.Length - 1
                If IsNumeric(ctl.Name.Substring(i, 1)) Then
                    sTmp = sTmp & ctl.Name.Substring(i, 1)
                End If
            Next

            Return CInt(sTmp)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.GetIndexFromName", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:GetIndexFromName")
        End Try

    End Function

    Private Sub lblNonKeyableText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblNonKeyableText.Click
        ' Non-keyable text has no paired background, so SetNewColor returns True for any new color
        ' and SetLabelColors copies it.
        If SetNewColor(CType(sender, Label)) Then SetLabelColors()

    End Sub

    Private Sub lblMessageText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMessageText.Click
        ' The message text and background pair is checked in SetNewColor and again in
        ' SetMessageColor before both colors are applied.
        If SetNewColor(CType(sender, Label)) Then SetMessageColor()
    End Sub

    Private Sub chkSelectText_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectText.CheckedChanged
        Try
            ' These check boxes change EnvParent at once. They reach the MainAppSettings row only
            ' when cmdOk_Click runs.
            EnvParent.SelectOn = chkSelectText.Checked

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.chkSelectText_CheckedChanged", ex)
        End Try

    End Sub

    Private Sub chkArrowTab_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkArrowTab.CheckedChanged
        EnvParent.ArrowTab = chkArrowTab.Checked

    End Sub

    Private Sub chkMaxCharTab_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMaxCharTab.CheckedChanged
        EnvParent.AutoTab = chkMaxCharTab.Checked

    End Sub

    ''' <summary>
    ''' Shared by three OK buttons. Copies the check boxes into the first MainAppSettings row,
    ''' writes oDS, runs the apply handler, stores font size choices in the server-saved user
    ''' settings and closes. Closing is the last step, so on an error the form stays open with the
    ''' error shown.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click, cmdFieldOK.Click, cmdSizeOk.Click
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In frmMain:cmdOk_click")
            Dim MyRow As DataRow = oDS.Tables("MainAppSettings").Rows(0)
            If MyRow Is Nothing Then Throw New Exception("MainAppSettings row not found!")

            MyRow.Item("ShowStatusBar") = chkShowCommandBar.Checked
            MyRow.Item("ShowToolBar") = chkShowToolBar.Checked
            MyRow.Item("ShowMenuTree") = chkShowMenus.Checked
            MyRow.Item("UseSelectWizard") = chkUseSelectWizard.Checked
            MyRow.Item("ShowHelp") = chkShowHelp.Checked
            MyRow.Item("ShowTime") = chkShowTime.Checked
            MyRow.Item("ShowDate") = chkShowDate.Checked
            MyRow.Item("AutoTab") = chkMaxCharTab.Checked
            MyRow.Item("ArrowTab") = chkArrowTab.Checked
            MyRow.Item("SelectMode") = chkSelectText.Checked
            MyRow.Item("AllowBeep") = chkBeeping.Checked
            MyRow.Item("InsertStartUpMode") = chkInsertKey.Checked

            ' Always stored as True, whatever the form shows.
            MyRow.Item("ShowFavorites") = True

            ' The dataset is written before cmdApply_Click runs, so the row values above are on
            ' disk first.
            oDS.WriteXml(EnvParent.SchemesXmlFile, System.Data.XmlWriteMode.WriteSchema)

            cmdApply_Click(sender, e)

            ' Converted only when the spin value differs from mCurrentMenuFontIndex. The spin
            ' value counts opposite to the list index: with 10 fonts and a value of 3, index 7 is
            ' passed.
            If updnSizeOfMenuToolbarStatusBar.Value <> mCurrentMenuFontIndex Then
                UserSettingsSavedInDatabaseOnServer.UserSettings.SizeOfMenuToolbarStatusBar =
                    Common.GetPercentScreenHeightBasedOnFontIndex(
                        Convert.ToInt32(Common.FontInfoList.Count - updnSizeOfMenuToolbarStatusBar.Value))
            End If

            If updnSizeOfStandardAutoSizeGridFont.Value <> mCurrentGridFontIndex Then
                ' Same inversion as the menu size, using GridFontList: with 8 grid fonts and a
                ' value of 2, index 6 is passed.
                UserSettingsSavedInDatabaseOnServer.UserSettings.SizeOfStandardAutoSizeGridFont =
                    Common.GetPercentScreenHeightBasedOnGridFontIndex(
                        Convert.ToInt32(Common.GridFontList.Count - updnSizeOfStandardAutoSizeGridFont.Value))
            End If

            UserSettingsSavedInDatabaseOnServer.UserSettings.UnlockGridAutoSize = ckUnlockGridAutoSize.Checked

            RestoreLeftPanelTabControlState()
            Me.Close()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Main.cmdOk_Click", ex)
        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave frmMain:cmdOk_clcik")
        End Try
    End Sub

End Class

' Lets the user edit screen color schemes and general environment options, pushing each value into
' EnvParent. Clicking a color swatch label runs SetNewColor, which opens ColorDialog1, rejects a
' text color equal to its partner background and sets mSchemeDirty; the matching Set*Color method
' then copies the label's BackColor into EnvParent. Apply copies the option controls into
' EnvParent and calls UpdateMainAppChanges, while OK first writes them to the MainAppSettings row
' and the XML file. Scheme files (*.DraderexESF) in the startup folder are parsed into
' cEnvironment objects listed in cboScheme. Choosing another scheme offers to save unsaved color
' edits before loading the new one.
#Region " Imports "
Imports System.IO
Imports VelbeDor.cEnvironment
Imports Microsoft.Win32
Imports Draderex.Utils
Imports DevExpress.XtraEditors
#End Region

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

#Region " Private Method Setters - Alphebetized "

#Region " Font "
#End Region

#Region " Form "

#Region " Menu "
#End Region

#Region " Toolbar & Command Bar "
#End Region

#End Region

#Region " Color "

#Region " Panels / Containers "

	''' <summary>
	''' Copies the panel swatch label's color into EnvParent; any error is shown to the user and not
	''' rethrown, and trace messages bracket the call when gTraceEnabled is set.
	''' </summary>
	Private Sub SetPanelColor()

		Try
			If gTraceEnabled Then LogMessage("In frmMain:SetPanelColor")
			EnvParent.ColorBgPanel = lblPanelColor.BackColor
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetPanelColor", ex)
		Finally
			If gTraceEnabled Then LogMessage("Leave frmMain:SetPanelColor")
		End Try

	End Sub

#End Region

#Region " Form / Tree View "

	''' <summary>
	''' Same pattern as SetPanelColor, for the form background color.
	''' </summary>
	Private Sub SetFormColor()

		Try
			If gTraceEnabled Then LogMessage("In frmMain:SetFormColor")
			EnvParent.ColorBgForm = lblFormColor.BackColor
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetFormColor", ex)
		Finally
			If gTraceEnabled Then LogMessage("Leave frmMain:SetFormColor")
		End Try

	End Sub

#End Region

#Region " Function Keys "

	''' <summary>
	''' Runs only after SetNewColor has accepted the new color, so this repeat pair check normally
	''' passes. Both function key colors are stored together or neither is.
	''' </summary>
	Private Sub SetFKeyColor()

		Try
			If ForegroundBackgroundColorsAreValid(lblBgFKeyColor.BackColor, lblFgFkeyColor.BackColor) Then
				EnvParent.ColorBgFKeys = lblBgFKeyColor.BackColor
				EnvParent.ColorFgFKeys = lblFgFkeyColor.BackColor
			End If
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetFkeyColor", ex)
		End Try

	End Sub

#End Region

#Region " Fields "

	Private Sub SetFieldColors()

		Try
			' The background label is passed as the ForeColor argument here, which does not matter
			' because ForegroundBackgroundColorsAreValid only tests equality.
			If ForegroundBackgroundColorsAreValid(lblKeyableBG.BackColor, lblKeyableText.BackColor) Then
				EnvParent.ColorBgKeyable = lblKeyableBG.BackColor
				EnvParent.ColorFgKeyable = lblKeyableText.BackColor
			End If
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetFieldColors", ex)
		End Try

	End Sub

	''' <summary>
	''' Field headings, underline, line and non-keyable colors have no partner label, so their
	''' setters store the color without a pair check.
	''' </summary>
	Private Sub SetFieldHeadingsColor()

		Try
			EnvParent.ColorFGFieldHeadings = lblFieldHeadings.BackColor
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetFieldHeadingsColor", ex)
		End Try

	End Sub

	Private Sub SetUnderlineColor()

		Try
			EnvParent.ColorFGUnderLine = lblUnderline.BackColor
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetUnderlineColor", ex)
		End Try

	End Sub

	Private Sub SetLineColor()

		Try
			EnvParent.ColorFGLines = lblLines.BackColor
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetLineColor", ex)
		End Try

	End Sub

	Private Sub SetLabelColors()

		Try
			EnvParent.ColorFgNonKeyable = lblNonKeyableText.BackColor
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetLabelColors", ex)
		End Try

	End Sub

	''' <summary>
	''' Message text and background are stored as a pair, only when they differ.
	''' </summary>
	Private Sub SetMessageColor()

		Try
			If ForegroundBackgroundColorsAreValid(lblMessageText.BackColor, lblMessageBG.BackColor) Then
				EnvParent.ColorFgMessage = lblMessageText.BackColor
				EnvParent.ColorBgMessage = lblMessageBG.BackColor
			End If
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetMessageColor", ex)
		End Try

	End Sub

	''' <summary>
	''' Error text and background are stored as a pair, only when they differ.
	''' </summary>
	Private Sub SetErrorColor()

		Try
			If ForegroundBackgroundColorsAreValid(lblErrorText.BackColor, lblErrorBG.BackColor) Then
				EnvParent.ColorFgError = lblErrorText.BackColor
				EnvParent.ColorBgError = lblErrorBG.BackColor
			End If
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetErrorColor", ex)
		End Try

	End Sub

#End Region

#Region " Grids "
#End Region

#Region " Trees "
#End Region

#End Region

#Region " Miscellaneous "

#Region " Grid Help "
#End Region

#Region " Text "
#End Region

#End Region

#End Region

#Region " Private Functions "

#Region " Font "
#End Region

#Region " Form "

#Region " Tree View "
#End Region

#Region " Colors "

	''' <summary>
	''' Only equality is checked, so argument order does not matter to the result. If an
	''' exception is caught, this returns the default False.
	''' </summary>
	Private Function ForegroundBackgroundColorsAreValid(ByVal ForeColor As Drawing.Color, ByVal BackColor As Drawing.Color) As Boolean
		Try
			' Comparing ToArgb values ignores the color's name, so Color.Red and
			' Color.FromArgb(255, 0, 0) count as the same color here even though Color equality
			' would treat them as different.
			If ForeColor.ToArgb = BackColor.ToArgb Then
				DevExpress.XtraEditors.XtraMessageBox.Show("The Foreground and Background colors cannot be the same or the Text will not show up.", "Colors must be different", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Return False
			End If
			Return True
		Catch ex As Exception
			ShowError("An error occurred in ForegroundBackgroundColorsAreValid.", ex)
		Finally
		End Try
	End Function

	''' <summary>
	''' Opens the shared ColorDialog1 seeded with the label's current color, with the full custom
	''' panel shown. It returns True only when the picked color differs from the old one and passes
	''' the pair check. A picked color equal to the old one returns False, so the caller stores
	''' nothing and the scheme is not marked dirty.
	''' </summary>
	Private Function SetNewColor(ByRef crntLabel As Label) As Boolean

		Try
			Dim newColor As Drawing.Color
			If gTraceEnabled Then LogMessage("In frmMain:SetNewColor")

			Dim oldColor As Drawing.Color = crntLabel.BackColor
			With ColorDialog1
				.Color = oldColor
				.AllowFullOpen = True
				.FullOpen = True
				.AnyColor = True
				.ShowDialog()
				newColor = .Color
				' Example: message text is black, its background is white, and the user picks
				' white for the text. The label turns white, PairedColorsAreValid fails, the label
				' goes back to black, and False is returned.
				If newColor.ToArgb <> oldColor.ToArgb Then
					crntLabel.BackColor = .Color
					' A text colour equal to its background is put back to the starting colour.
					If Not PairedColorsAreValid(crntLabel) Then
						crntLabel.BackColor = oldColor
						Return False
					End If
					' cboScheme_SelectedIndexChanged reads this flag to decide whether to offer
					' saving the scheme before another scheme is loaded.
					mSchemeDirty = True
					Return True
				Else
					Return False
				End If
			End With

		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.SetNewColor", ex)
		Finally
			If gTraceEnabled Then LogMessage("Leave frmMain:SetNewColor")
		End Try

	End Function

	''' <summary>
	''' Finds the partner of a text or background label and checks the current BackColor of both.
	''' SetNewColor assigns the new color before calling this, so the check sees the proposed pair.
	''' Labels with no partner always pass.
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


#End Region

#End Region

#End Region

#Region " Private Event Handlers - Alphebetized "

#Region " Fonts "
#End Region

#Region " Form "

	''' <summary>
	''' Passes sender itself to SetNewColor. The assignment to lblCurSender relies on implicit
	''' conversion, so a sender that is not a Label throws and is reported by the Catch.
	''' </summary>
	Private Sub lblKeyableText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblKeyableText.Click
		Dim lblCurSender As Label
		Dim labelIndex As Short

		Try
			lblCurSender = sender
			labelIndex = GetIndexFromName(lblCurSender)
			If SetNewColor(sender) Then SetFieldColors()

		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.lblKeyableText_Click", ex)
		End Try

	End Sub

	''' <summary>
	''' Joins every digit character of the control's name in order, wherever it appears, and returns
	''' the string through implicit conversion to Integer. For example, "lblColor12" gives "12",
	''' which becomes 12.
	''' </summary>
	Private Function GetIndexFromName(ByVal ctl As Control) As Integer

		Dim strNum As String

		Try
			For y As Integer = 0 To ctl.Name.Length - 1
				If IsNumeric(ctl.Name.Substring(y, 1)) Then
					strNum = strNum & ctl.Name.Substring(y, 1)
				End If
			Next

			Return strNum


		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.GetIndexFromName", ex)
		Finally
			If gTraceEnabled Then LogMessage("Leave frmMain:GetIndexFromName")
		End Try


	End Function

	Private Sub lblNonKeyableText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblNonKeyableText.Click

		If SetNewColor(sender) Then SetLabelColors()

	End Sub

	Private Sub lblMessageText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMessageText.Click

		If SetNewColor(sender) Then SetMessageColor()

	End Sub

	''' <summary>
	''' These check box handlers write to EnvParent as soon as the box changes, without waiting for
	''' Apply. Cancel therefore closes the form with these changes still in place.
	''' </summary>
	Private Sub chkSelectText_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectText.CheckedChanged

		Try
			EnvParent.SelectOn = chkSelectText.Checked
		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.chkSelectText_CheckedChanged", ex)
		End Try

	End Sub

	Private Sub chkArrowTab_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkArrowTab.CheckedChanged

		EnvParent.ArrowTab = chkArrowTab.Checked

	End Sub

	Private Sub chkMaxCharTab_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMaxCharTab.CheckedChanged

		EnvParent.AutoTab = chkMaxCharTab.Checked

	End Sub

	''' <summary>
	''' Serves both OK buttons. It saves the options to the first MainAppSettings row, writes the
	''' whole dataset with its schema to EnvParent.SchemesXmlFile, then applies and closes. If
	''' saving throws, the Catch skips the apply and the form stays open.
	''' </summary>
	Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click, cmdFieldOK.Click

		Dim row As DataRow

		Try
			If gTraceEnabled Then LogMessage("In frmMain:cmdOk_click")
			row = oDS.Tables.Item("MainAppSettings").Rows(0)
			If row Is Nothing Then Throw New Exception("MainAppSettings row not found!")
			'Save Settings
			row("ShowStatusBar") = chkShowCommandBar.Checked
			row("ShowToolBar") = chkShowToolBar.Checked
			row("ShowMenuTree") = chkShowMenus.Checked
			row("UseSelectWizard") = chkUseSelectWizard.Checked
			row("ShowHelp") = chkShowHelp.Checked
			row("ShowTime") = chkShowTime.Checked
			row("ShowDate") = chkShowDate.Checked
			row("AutoTab") = chkMaxCharTab.Checked
			row("ArrowTab") = chkArrowTab.Checked
			row("SelectMode") = chkSelectText.Checked
			row("AllowBeep") = chkBeeping.Checked
			row("InsertStartUpMode") = chkInsertKey.Checked
			' ShowFavorites is always saved as True, whatever the controls show.
			row("ShowFavorites") = True
			' The recent, delivery and history counts are not stored in the row. They reach
			' EnvParent only through cmdApply_Click.
			oDS.WriteXml(EnvParent.SchemesXmlFile, XmlWriteMode.WriteSchema)

			cmdApply_Click(sender, e)
			Close()

		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.cmdOk_Click", ex)
		Finally
			If gTraceEnabled Then LogMessage("Leave frmMain:cmdOk_clcik")
		End Try

	End Sub

#End Region

#Region " Colors "

	''' <summary>
	''' A new dialog is used on each call, but custColors is passed in and read back afterwards.
	''' This keeps the user's custom palette across calls.
	''' </summary>
	Private Sub SetNodeColor(ByVal node As TreeNode, ByVal foreColor As Boolean)

		Dim dlgColor As New ColorDialog

		Try

			If gTraceEnabled Then LogMessage("In frmMain:SetNodeColor")

			With dlgColor
				.AllowFullOpen = True
				.CustomColors = custColors
				If foreColor Then
					.Color = node.ForeColor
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
			ShowError("An error occurred in Environment.Main.SetNodeColor", ex)
		Finally
			If gTraceEnabled Then LogMessage("Leave frmMain:SetNodeColor")
		End Try

	End Sub

#End Region

#Region " Command Buttons "

	''' <summary>
	''' All three cancel buttons close the form without running Apply or saving the settings row.
	''' </summary>
	Private Sub cmdCancelMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelMain.Click,
		 cmdCancel.Click, cmdFieldCancel.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Serves both Apply buttons. Tree colors, AllowBeeping and ShowFavorites are set to fixed
	''' values here, not read from controls. The rest are copied from the check boxes and numeric
	''' controls, and UpdateMainAppChanges is then called once for the whole batch.
	''' </summary>
	Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click, cmdFieldApply.Click

		Try
			If gTraceEnabled Then LogMessage("In frmMain:cmdApply_click")
			With EnvParent
				.TreeForeColor = System.Drawing.Color.Black
				.TreeBackColor = System.Drawing.Color.AliceBlue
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
				.AllowBeeping = False
				.ShowFavorites = True
				.MapPlusKeyToTabKey = chkPlusKeyToTab.Checked
				.ShowUnderLineLetters = chkShowUnderlineLetters.Checked
				.DisableDocumentCache = chkDisableDocumentCache.Checked
				.UpdateMainAppChanges()
				' The underline key refresh runs only when the flag is set. Clearing the flag
				' afterwards means a later Apply does not repeat the refresh unless the flag is
				' set again.
				If mUpdateShowUnderLineLetters Then
					.UpdateShowUnderLineKeys()
					mUpdateShowUnderLineLetters = False
				End If
			End With

		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.cmdApply_Click", ex)
		Finally
			If gTraceEnabled Then LogMessage("Leave frmMain:cmdApply_click")
		End Try

	End Sub

#End Region

#Region " Check Boxes "

	''' <summary>
	''' The date and time boxes can only be changed while the command bar box is checked; this box's
	''' value is saved as ShowStatusBar.
	''' </summary>
	Private Sub chkShowCommandBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowCommandBar.CheckedChanged


		Try

			chkShowDate.Enabled = chkShowCommandBar.Checked
			chkShowTime.Enabled = chkShowCommandBar.Checked

		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.chkShowCommandBar_CheckedChanged", ex)
		End Try

	End Sub

#End Region

#Region " TabStrip "


	''' <summary>
	''' Has no Handles clause, so it runs only if wired up elsewhere with AddHandler. It assigns
	''' SSTab1's TabIndex property.
	''' </summary>
	Private Sub cmdFKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		SSTab1.TabIndex = 2

	End Sub

#End Region

#Region " Panels "

#End Region

#Region " Field Colors "

	''' <summary>
	''' These handlers pass the label field directly instead of sender.
	''' </summary>
	Private Sub lblFieldHeadings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFieldHeadings.Click

		If SetNewColor(lblFieldHeadings) Then SetFieldHeadingsColor()

	End Sub

	Private Sub lblUnderline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblUnderline.Click

		If SetNewColor(lblUnderline) Then SetUnderlineColor()

	End Sub

	Private Sub lblLines_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLines.Click

		If SetNewColor(lblLines) Then SetLineColor()

	End Sub

#End Region

#Region " Tree View "

	''' <summary>
	''' Scheme names that start with "DRADEREX", in any case, set mUsingDRADEREXScheme and show text
	''' saying those schemes cannot be recolored.
	''' </summary>
	Private Sub cboScheme_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboScheme.SelectedIndexChanged
		Dim schemeChanged As Boolean

		Try
			If gTraceEnabled Then LogMessage("In frmMain:cboScheme_SelectedIndexChanged")
			If cboScheme.Text.ToUpper.StartsWith("DRADEREX") Then
				lblColorDesc.Text = "You may not change the colors of the Draderex Schemes. If you wish to change your screen colors, select an alternate scheme or click the Add new scheme button."
				mUsingDRADEREXScheme = True
			Else
				lblColorDesc.Text = "To change your screen colors select the Color Scheme you want to change, then click on the colored box next to the item you want to change."
				mUsingDRADEREXScheme = False
			End If

			' While a scheme is being written or a default is being made, selection changes must
			' not prompt, save or reload, nor does a list left with nothing selected (cmdDelete_Click
			' removing the selected scheme before it selects the first one).
			If mPuttingEnvironment Or mMakingDefaultScheme Or cboScheme.SelectedIndex = -1 Then Exit Sub

			' Example: for scheme "Blue", mCrntSchemeFile becomes the startup folder followed by
			' "\Blue.DraderexESF".
			mCurrentSchemeName = CType(cboScheme.SelectedItem, cEnvironment).SchemeName
			mCrntSchemeFile = System.Windows.Forms.Application.StartupPath & "\" & mCurrentSchemeName & ".DraderexESF"

			' The save prompt only appears after a scheme has already been loaded. It runs before
			' LoadEnvironmentScheme so the edits are dealt with before the next scheme's colors
			' replace them. mSchemeDirty is cleared for both Yes and No, so answering No drops the
			' edits.
			If mSchemeLoaded Then
				mSchemeHasChanged = True
				If mSchemeDirty Then
					schemeChanged = DevExpress.XtraEditors.XtraMessageBox.Show("Changes were made to the Color Scheme " & mCurrentSchemeName & ". Do you want to save these changes?", _
					"Save Scheme Changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
					If schemeChanged Then
						PutEnvironmentScheme("")
					End If
					mSchemeDirty = False
				End If
			End If

			SetAccess()

			LoadEnvironmentScheme(CType(cboScheme.SelectedItem, cEnvironment).SchemeName)

		Catch ex As Exception
			ShowError("An error occurred in Environment.Main.cboScheme_SelectedIndexChanged", ex)
		Finally
			If gTraceEnabled Then LogMessage("Leave frmMain:cboScheme_SelectedIndexChanged")
		End Try

	End Sub

#End Region

#Region " Messages "

	Private Sub lblErrorText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblErrorText.Click

		If SetNewColor(lblErrorText) Then SetErrorColor()

	End Sub

	''' <summary>
	''' Each background label handler stores its pair through the same setter as its text label.
	''' </summary>
	Private Sub lblErrorBG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblErrorBG.Click

		If SetNewColor(lblErrorBG) Then SetErrorColor()

	End Sub

	Private Sub lblMessageBG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMessageBG.Click

		If SetNewColor(lblMessageBG) Then SetMessageColor()

	End Sub

	Private Sub lblKeyableBG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblKeyableBG.Click

		If SetNewColor(lblKeyableBG) Then SetFieldColors()

	End Sub

#End Region

#Region " Options "

	''' <summary>
	''' Has no Handles clause; it only records that the default scheme choice changed.
	''' </summary>
	Private Sub chkDefaultScheme_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		mDefaultChanged = True
	End Sub

#End Region

#Region " Function Keys "

	Private Sub lblFgFkeyColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFgFkeyColor.Click

		If SetNewColor(lblFgFkeyColor) Then SetFKeyColor()

	End Sub

#End Region

	''' <summary>
	''' Like the other option check boxes, this takes effect in EnvParent at once.
	''' </summary>
	Private Sub chkBeeping_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBeeping.CheckedChanged
		EnvParent.AllowBeeping = chkBeeping.Checked
	End Sub
#End Region

#Region " Environment File (.ESF File) "

	''' <summary>
	''' Reads one scheme file and adds it to mESFiles and cboScheme. The first line is read and not
	''' used. The next 18 lines each hold a Win32 color integer, turned into a Color by
	''' ColorTranslator.FromWin32, in the fixed order of the assignments below. The scheme is added
	''' only after every line has parsed, so a partly read scheme never appears in the list.
	''' </summary>
	Private Sub AddEnvironmentSettingsFilesToCollection(ByVal Filename As String)

		Dim theScheme As cEnvironment

		Dim theFile As FileStream
		Dim strInput As String
		Dim sr As StreamReader
		Try
			theFile = New FileStream(Filename, FileMode.Open, FileAccess.Read, FileShare.Read)
			sr = New StreamReader(theFile)
			strInput = sr.ReadLine
			theScheme = New cEnvironment
			With theScheme
				' Company and user names come from EnvParent, not from the file. The scheme name
				' comes from oUtils.StripFileNameFromPath.
				.CompanyName = EnvParent.CompanyName
				.UserName = EnvParent.UserName
				.SchemeName = oUtils.StripFileNameFromPath(Filename)
				.ColorBgForm = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorBgPanel = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFGFieldHeadings = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFGUnderLine = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFGLines = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFgNonKeyable = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorBgKeyable = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFgKeyable = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorBgError = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFgError = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorBgMessage = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFgMessage = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorBgFKeys = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFgFKeys = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorBGGrid = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFGGridLines = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorBGGRidFixed = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
				.ColorFGGridFixed = Drawing.ColorTranslator.FromWin32(CInt(sr.ReadLine))
			End With
			mESFiles.Create(theScheme)
			cboScheme.Items.Add(theScheme)
		Catch ex1 As FileNotFoundException
			ShowError("An error occurred in AddEnvironmentSettingsFilesToCollection reading Scheme File '" & Filename & "'. The File is missing!", ex1)
		Catch ex As Exception
			' The streams are closed before the copy and delete, because File.Delete fails while
			' this process still has the file open. Setting them to Nothing stops the Finally
			' block from closing them a second time.
			If Not sr Is Nothing Then
				sr.Close()
				sr = Nothing
			End If
			If Not theFile Is Nothing Then
				theFile.Close()
				theFile = Nothing
			End If
			Try
				' Example: "Blue.DraderexESF" is copied to "Blue.DraderexESF-corrupt", replacing
				' any earlier copy, and the original is deleted. The new name no longer matches
				' the *.DraderexESF search, so the next load skips it.
				File.Copy(Filename, Filename & "-corrupt", True)
				File.Delete(Filename)
				ShowError("An error occurred in AddEnvironmentSettingsFilesToCollection reading Scheme File '" & Filename & "'. The File may be corrupt and has been renamed to '" & Filename & "-corrupt'.", ex)
			Catch exMove As Exception
				ShowError("An error occurred in AddEnvironmentSettingsFilesToCollection reading Scheme File '" & Filename & "'. The File may be corrupt and could not be renamed.", ex)
			End Try
		Finally
			If Not sr Is Nothing Then sr.Close()
			If Not theFile Is Nothing Then theFile.Close()
		End Try
	End Sub


	''' <summary>
	''' Rebuilds the scheme list from every *.DraderexESF file in the startup folder, in the order
	''' GetFiles returns them. Both collections are cleared first, so a reload does not duplicate
	''' entries.
	''' </summary>
	Friend Sub LoadEnvironmentSchemeFiles()

		Dim strFile() As String
		Dim y As Integer

		Try

			strFile = IO.Directory.GetFiles(Application.StartupPath, "*.DraderexESF")

			cboScheme.Items.Clear()
			mESFiles.Clear()

			For y = 0 To strFile.Length - 1
				AddEnvironmentSettingsFilesToCollection(strFile(y))
			Next

			' cboScheme shows each cEnvironment by its SchemeName.
			cboScheme.DisplayMember = "SchemeName"
			' With no schemes there is nothing to select, so the selection handler never runs.
			' SetAccess is called here instead.
			If cboScheme.Items.Count = 0 Then SetAccess()
		Catch ex As Exception
			ShowError("An error occurred in LoadEnvironmentSchemeFiles.", ex)
		Finally

		End Try

	End Sub
#End Region

End Class

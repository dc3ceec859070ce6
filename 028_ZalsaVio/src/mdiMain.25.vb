#If VERS = "11.0" Then
Imports System.Runtime.InteropServices
#End If
Imports System.Management
Imports Draderex.Utils
Imports Draderex.Utils.Constants
Imports SolvoVia.SolvoVia
Imports ChartFx.WinForms
#If VERS = "11.0" Then
Imports ChartFx.WinForms.Adapters
#End If


Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevComponents.DotNetBar

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "+ Load Defaults +"
    Public Sub ConfigureClientFromUsersSavedSettings()
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:LoadSchemes")

            mSettingUpMdiForm = True

            oEnv.Resources = oResources
            oEnv.ScreenResHeight = Screen.PrimaryScreen.Bounds.Height
            oEnv.ScreenResWidth = Screen.PrimaryScreen.Bounds.Width

            ' Settings must be loaded before any oEnv value below is read.
            oEnv.GetAppSettings(oConn.Company, oConn.UserID, mServerName)
            ' Per-user folder layout: Users\<user>\<server>\<company>\DataSource.
            oEnv.DataSourcePath = appsPath.Directory & "\Users\" & oConn.UserID & "\" & mServerName & "\" & oConn.Company & "\DataSource"
            oEnv.InboxPath = appsPath.Directory & "\Users\" & oConn.UserID & "\" & mServerName & "\" & oConn.Company & "\Inbox"

            '********************************************************************************
            '   DRADEREX settings, fonts, buttons, checkbox options.
            '********************************************************************************

            tvMenu.BackColor = oEnv.TreeBackColor  'in LoadSchemes
            tvMenu.Indent = 9                      'in LoadSchemes
            tvMenu.ShowPlusMinus = True            'LoadSchemes
            oEnv.TraceEnabled = traceApp           'in LoadSchemes

            If oEnv.InsertStartUpMode Then
                oEnv.InsertMode = True
            Else
                oEnv.InsertMode = False      'Normal startup mode
            End If

            UserSettingsClassInst = New UserSettingsSavedInDatabaseOnServer(oConn, oAcntDb)
            With UserSettingsClassInst
                .GetUserSettings()
            End With

            ' Read the shared UserSettings only after GetUserSettings has filled it.
            UserSettingsSavedInDb = UserSettingsSavedInDatabaseOnServer.UserSettings

            Dim fi As Integer
            Dim fs As Single
            Dim gfo As Common.GridFontInfo
            'Menu font size and index
            If oEnv.TreeViewFontSize > 0 Then fs = oEnv.TreeViewFontSize Else fs = UserSettingsSavedInDb.TreeViewFontSize
            ' A size below the last list entry, including an unset 0, is replaced by the menu font
            ' size before the search.
            If fs < Common.GridFontList(Common.GridFontList.Count - 1).RegFont.Size Then
                fs = Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL.Size
            End If

            ' Scans from the last font toward index 0 and stops at the first one at least fs. If
            ' none matches, the loop ends with fi = -1, which is clamped to 0.
            For fi = Common.GridFontList.Count - 1 To 0 Step -1
                gfo = CType(Common.GridFontList.Item(fi), Common.GridFontInfo)
                If gfo.RegFont.Size >= fs Then Exit For
            Next
            If fi < 0 Then fi = 0
            tvMenu.FontIndex = fi

            'Favorites font size and index
            If oEnv.FavoritesFontSize > 0 Then
                fs = oEnv.FavoritesFontSize
            Else
                fs = UserSettingsSavedInDb.FavoritesFontSize
            End If
            If fs < Common.GridFontList(Common.GridFontList.Count - 1).RegFont.Size Then
                fs = Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL.Size
            End If

            For fi = Common.GridFontList.Count - 1 To 0 Step -1
                gfo = CType(Common.GridFontList.Item(fi), Common.GridFontInfo)
                If gfo.RegFont.Size >= fs Then Exit For
            Next
            If fi < 0 Then fi = 0
            AmsFavorites.FontIndex = fi

            If UserSettingsSavedInDb.ShowUnderLineLetters Then
                If System.Windows.Forms.SystemInformation.MenuAccessKeysUnderlined = False Then
                    ' &H100B is SPI_SETKEYBOARDCUES. A return of 0 means the call failed, and only
                    ' that is logged.
                    If Win32.SystemParametersInfo(&H100B, 0, -1, 0) = 0 Then
                        GarreFenDlg.LogMessage("Failed to set keyboard cues for keyboard underline nav keys. LoadSchemes.")
                    End If
                End If
            End If

            Dim envTmp As cEnvironment
            envTmp = oEnv
            LeftPaneTabControl.Visible = envTmp.ShowMenuTree
            LeftPaneTabControl.SelectedIndex = UserSettingsSavedInDb.TabToShowOnStartup

            ' Index 0 is the menu tab, 1 favorites, 2 files. Any other index leaves the width
            ' unchanged.
            Select Case LeftPaneTabControl.SelectedIndex
                Case 0
                    LeftPaneTabControl.Width = UserSettingsSavedInDb.MenuTabWidth
                Case 1
                    LeftPaneTabControl.Width = UserSettingsSavedInDb.FavoritesTabWidth
                Case 2
                    LeftPaneTabControl.Width = UserSettingsSavedInDb.FilesTabWidth
            End Select

            'See if this is the first time DRADEREX started on this computer or if 
            '    the UserSettings were set when you were set up as a user.
            '    The UserSettings override settings in App.Config so you only
            '    get settings from there if this is the first time on this
            '    computer.
            Try 'Use this for oEnv settings because it seems that this is 
                'the form we use for all other settings but these values
                'default to zero if they have not been set.
                meNormalWindowStateBounds.X = Convert.ToInt32(envTmp.MdiWindowLeftPercent * Screen.PrimaryScreen.WorkingArea.Width)
                meNormalWindowStateBounds.Y = Convert.ToInt32(envTmp.MdiWindowTopPercent * Screen.PrimaryScreen.WorkingArea.Height)
                meNormalWindowStateBounds.Width = Convert.ToInt32(envTmp.MdiWindowWidthPercent * Screen.PrimaryScreen.WorkingArea.Width)
                meNormalWindowStateBounds.Height = Convert.ToInt32(envTmp.MdiWindowHeightPercent * Screen.PrimaryScreen.WorkingArea.Height)

            Catch ex As Exception ' in case user got stupid with user config files
                ' The fallback is a window inset 10% with 80% width and height.
                meNormalWindowStateBounds.X = Convert.ToInt32(0.1 * Screen.PrimaryScreen.WorkingArea.Width)
                meNormalWindowStateBounds.Y = Convert.ToInt32(0.1 * Screen.PrimaryScreen.WorkingArea.Height)
                meNormalWindowStateBounds.Width = Convert.ToInt32(0.8 * Screen.PrimaryScreen.WorkingArea.Width)
                meNormalWindowStateBounds.Height = Convert.ToInt32(0.8 * Screen.PrimaryScreen.WorkingArea.Height)
            End Try

            Dim scrn As Screen
            Dim bLeftDone As Boolean = False
            Dim bTopDone As Boolean = False
            Dim bRectOK As Boolean = (meNormalWindowStateBounds.Width > 100) AndAlso (meNormalWindowStateBounds.Height > 100)

            If bRectOK Then
                For Each scrn In Screen.AllScreens
                    ' Counts the left edge as visible if it lies at least 50 px inside a screen's
                    ' right side, or the right edge lies at least 30 px past its left side. Any
                    ' one screen passing is enough.
                    If (meNormalWindowStateBounds.Left >= scrn.Bounds.Left AndAlso meNormalWindowStateBounds.Left <= scrn.Bounds.Right - 50) _
                    OrElse (meNormalWindowStateBounds.Right >= scrn.Bounds.Left + 30 AndAlso meNormalWindowStateBounds.Right <= scrn.Bounds.Right) Then bLeftDone = True
                    ' The top must leave most of the caption bar (80% of CaptionHeight) on a
                    ' screen, so the window can still be dragged.
                    If (meNormalWindowStateBounds.Top + (SystemInformation.CaptionHeight * 0.8) >= scrn.Bounds.Top AndAlso meNormalWindowStateBounds.Top <= scrn.Bounds.Bottom - 50) Then bTopDone = True
                Next
            End If

            ' When the saved rectangle is too small or off every screen, the form keeps its
            ' current bounds.
            If bLeftDone = False OrElse bTopDone = False Then
                meNormalWindowStateBounds = Me.Bounds
            End If

            If envTmp.MdiWindowState = FormWindowState.Maximized Then
                'determine maximum size
                Dim maxscreen As Integer, area As Integer, max As Integer = 0
                Dim workingBounds As Rectangle
                Dim thisScreen As Integer
                For I As Integer = 0 To Screen.AllScreens.Length - 1
                    scrn = Screen.AllScreens(I)
                    ' thisScreen stays 0 when no screen fully contains the current bounds, so a
                    ' window that spans two monitors counts as being on screen 0.
                    If scrn.Bounds.Contains(Me.Bounds) Then thisScreen = I
                    ' Picks the screen with the largest overlap with the saved rectangle. A
                    ' rectangle that overlaps nothing leaves maxscreen at 0.
                    workingBounds = Rectangle.Intersect(scrn.Bounds, meNormalWindowStateBounds)
                    area = workingBounds.Width * workingBounds.Height
                    If area > max Then
                        max = area
                        maxscreen = I
                    End If
                Next

                'If maximized and the user is currently in a window to the left, set
                'meNormalWindowStateBounds recangle to fill that screen and start in
                'that screen. This is important only when the computer has more than
                'one monitor. 1/9/2016
                If Not maxscreen = thisScreen Then
                    ' Move to the saved rectangle before maximizing, so the window maximizes on
                    ' the screen that holds most of it rather than the one it is on now.
                    Me.Bounds = meNormalWindowStateBounds
                End If
                Me.WindowState = envTmp.MdiWindowState
            Else
                Me.Bounds = meNormalWindowStateBounds
                Me.WindowState = envTmp.MdiWindowState
            End If

            'center the Connecting window in the new bounds of the DRADEREX client Main window.
            If (Not mFrmConnecting Is Nothing) AndAlso mFrmConnecting.Visible Then
                mFrmConnecting.Location = New Point(CType(((Me.ClientRectangle.Width - mFrmConnecting.Width) / 2), Integer), CType(((Me.ClientRectangle.Height - mFrmConnecting.Height) / 2), Integer))
            End If

            ' force a redraw and empty the caption/buffer so we avoid display issues
            '  where portions of the surface are decorations. 
            Me.Invalidate()
            Me.Refresh()
            '***********************************************************************

            Dim pagewidth As Integer = CInt(Me.Width * 0.85)
            ' Caps the left pane at 85% of the form width. For example, a 1000 px form gives at
            ' most 850 px.
            If LeftPaneTabControl.Width > pagewidth Then LeftPaneTabControl.Width = pagewidth
            tsmiViewMenus.Checked = envTmp.ShowMenuTree
            StatusBarMdiMain1.Visible = envTmp.ShowStatusBar
            tsmiViewStatusbar.Checked = envTmp.ShowStatusBar

            ToolStripPanel1.Visible = envTmp.ShowToolbar
            tsmiViewToolbar.Checked = envTmp.ShowToolbar
            CType(tsMain.Items(tsMain.GetButtonIndex("TreeView")), ToolStripButton).Checked = envTmp.ShowMenuTree
            cUtils.KeyboardIconShouldBeVisible = envTmp.ShowKeyboardIcon
            cUtils.ShowKeyboardWhenFieldTouched = envTmp.ShowKeyboardOnFieldTouch
            envTmp.RetentionRulesInbox = UserSettingsSavedInDb.RetentionDaysInbox
            envTmp.RetentionRulesDeleted = UserSettingsSavedInDb.RetentionDaysDeleted
            envTmp.ShowUnderLineLetters = UserSettingsSavedInDb.ShowUnderLineLetters
            envTmp.DisableDocumentCache = UserSettingsSavedInDb.DisableDocumentCache
            envTmp.RecentItemsToShow = UserSettingsSavedInDb.RecentItemsToShow
            envTmp.RecentDeliveriesToShow = UserSettingsSavedInDb.RecentDeliveriesToShow
            envTmp.HistoryItemsToShow = UserSettingsSavedInDb.HistoryItemsToShow

            If Screen.AllScreens.Length = 1 Then
                If envTmp.StartInAutoFullScreenMode Then
                    AutoFullScreenOn()
                ElseIf Not envTmp.AutoFullScreenWasForcedOn AndAlso ForceOnAutoFullscreenMode() Then
                    envTmp.StartInAutoFullScreenMode = True
                    envTmp.AutoFullScreenWasForcedOn = True
                    AutoFullScreenOn()
                End If
            End If

            ' This clears only the local reference. oEnv keeps its changes.
            envTmp = Nothing

            If oEnv.SizeOfMenuToolbarStatusBar > 0 Then
                fs = oEnv.SizeOfMenuToolbarStatusBar
            Else
                fs = UserSettingsSavedInDb.SizeOfMenuToolbarStatusBar
            End If
            ' A saved percentage sets the font index. Otherwise the current index is stored back
            ' as a percentage, so the setting is always filled.
            If fs > 0 Then
                cUtils.MenuFontIndex = Common.GetFontIndexBasedOnPercentScreenHeight(fs)
            Else
                UserSettingsSavedInDb.SizeOfMenuToolbarStatusBar = Common.GetPercentScreenHeightBasedOnFontIndex(cUtils.MenuFontIndex)
            End If
            If oEnv.SizeOfStandardAutoSizeGridFont > 0 Then
                fs = oEnv.SizeOfStandardAutoSizeGridFont
            Else
                fs = UserSettingsSavedInDb.SizeOfStandardAutoSizeGridFont
            End If
            If fs > 0 Then
                Common.StdGridFontIndex = Common.GetGridFontIndexBasedOnPercentScreenHeight(fs)
            Else
                UserSettingsSavedInDb.SizeOfStandardAutoSizeGridFont = Common.GetPercentScreenHeightBasedOnGridFontIndex(Common.StdGridFontIndex)
            End If

            ' Company and user are shown only when both the tunnel and the menu channel are
            ' connected.
            If Not TunnelMgr Is Nothing AndAlso TunnelMgr.TunnelConnectionState = TunnelManager.ConnectionState.connected AndAlso
                Not MenuChannel Is Nothing AndAlso MenuChannel.ChannelConnectionState = ClientChannelManager.ConnectionState.connected Then
                StatusBarMdiMain1.AmsCompany = oConn.Company.ToUpper
                StatusBarMdiMain1.AmsUser = oConn.UserID.ToUpper
            Else
                StatusBarMdiMain1.AmsCompany = ""
                StatusBarMdiMain1.AmsUser = ""
            End If

            mSettingUpMdiForm = False

            'If the MenuTree is not showing in the Tree on the left when this form is loaded 
            'then tbcMenus_SelectedIndexChanged(sender... does not set the DockStyle to DockStyle.Fill.
            'This line added so the dock style will be set correctly 2/6/2015
            If LeftPaneTabControl.SelectedIndex <> MENU_TAB_INDEX Then tbcMenus_SelectedIndexChanged(Nothing, Nothing)

        Catch ex As Exception
            ShowError("Client Error in mdiMain:LoadSchemes", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:LoadSchemes")
        End Try
    End Sub

    Private Function ForceOnAutoFullscreenMode() As Boolean
        Dim fname As String
        'Checks to see if this is a device to force AutoFullScreenMode.
        'Known touch devices always use it. Otherwise the registration file
        '    DraderexRegId.Txt 
        'placed in the Draderex working folder or in the root directory of the C: drive is checked. 
        'This is so the device can still work in full screen mode even if the required
        'DLLs fail to register from the client MSI setup for the current release of DRADEREX.

        Dim DevInfo As String = oWin.GetManufacturerInfo().ToUpper
        ' Manufacturer names are matched upper-case, some with a trailing space, as substrings.
        If DevInfo.Contains("MICROSOFT ") OrElse DevInfo.Contains("MOTION ") OrElse DevInfo.Contains("ELO TOUCH") Then Return True

        If System.IO.File.Exists("C:\Windows\System32\Oobe\Info\Surface.bmp") Then Return True

        fname = appsPath.Directory & "\DraderexRegId.TXT"
        ' The file in the application folder takes precedence. C:\ is read only when that file is
        ' absent.
        If Not System.IO.File.Exists(fname) Then
            fname = "C:\DraderexRegId.TXT"
            If Not System.IO.File.Exists(fname) Then Return False
        End If
        Dim fcontent As String = System.IO.File.ReadAllText(fname).Trim
        ' A second field starting with B in any case returns False even if the first field is
        ' filled. An empty file gives one empty field and returns False.
        Dim sary() As String = Split(fcontent, ",")
        If sary.Length > 0 Then
            If sary.Length > 1 Then
                If sary(1).ToUpper.StartsWith("B") Then Return False
            End If
            If sary(0).Length > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub RetentionRulesCheck()
        Try
            If oEnv Is Nothing OrElse oAcntDb Is Nothing OrElse oConn Is Nothing Then
                Exit Sub
            End If

            ' The check runs only when neither retention rule is set. Any old INBOX or DELETED
            ' message then opens settings page 3.
            If oEnv.RetentionRulesInbox < 1 And oEnv.RetentionRulesDeleted < 1 Then
                ' Cutoff is 45 days before now, formatted yyyy-MM-dd so it compares as a date
                ' string in SQL.
                Dim strSQL As String = Format((cUtils.GetDateTime.Subtract(New System.TimeSpan(45, 0, 0, 0))), "yyyy-MM-dd")
                ' Single quotes in the user ID are doubled so they stay inside the SQL literal.
                Dim recCount As Integer = Convert.ToInt32(oPgmsDb.ExecuteScaler("SELECT Count(FileName) AS recCount FROM DeliverDtl where ClientLoc IN ('INBOX', 'DELETED') AND via = '" & oConn.UserID.ToUpper.Replace("'", "''") & "' and SentDate < '" & strSQL & "'"))
                Dim setRRules As Boolean

                If recCount > 0 Then
                    setRRules = True
                End If
                If setRRules Then
                    ShowSettingsForm(Me, LeftPaneTabControl, tvMenu, AmsFavorites, 3)
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in RetentionRulesCheck.", ex)
        Finally
        End Try
    End Sub

#End Region

    Private Sub UpdatePreLoader()
        Try
            Dim fiMainDraderex As New System.IO.FileInfo(appsPath.Directory & "\Draderex.exe")                  'Main Draderex.exe file
            Dim fiNewDraderex As New System.IO.FileInfo(appsPath.Directory & "\Updates\Draderex.exe")           'New version of Draderex.exe
            Dim fiNewPre As New System.IO.FileInfo(appsPath.Directory & "\Updates\Draderex.exeNew")        'New version of Draderex.exeNew (preloader) downloaded at login

            'in the old preLoader, if only Updates\DraderexMain.exeNew did not exist it did not execute Draderex.exe no matter what else was true.
            'In this version Updates\Draderex.exe is checked so there are 3 checks.
            '1. If the preloader is there then Updates\Draderex.exe and Updates\Draderex.exeNew are checked.
            '2. If Updates\Draderex.exe is there but the preloader is not then Updates\Draderex.exeNew does not need to be checked
            '   because if only Updates\Draderex.exe is there it would be the new file or it would be moved to Draderex.exe already.
            '3. If neither of these files are present the application will not be able to run so put up an error msg.
            If fiMainDraderex.Exists Then
                ' Updates\Draderex.exe takes precedence over Draderex.exeNew. Each is copied only
                ' when newer than the current Draderex.exe.
                If fiNewDraderex.Exists Then
                    If (fiNewDraderex.LastWriteTime > fiMainDraderex.LastWriteTime) Then fiNewDraderex.CopyTo(appsPath.Directory & "\Draderex.exe", True) 'Overwrite a tested Draderex.exe
                ElseIf fiNewPre.Exists Then
                    If (fiNewPre.LastWriteTime > fiMainDraderex.LastWriteTime) Then fiNewPre.CopyTo(appsPath.Directory & "\Draderex.exe", True) 'Overwrite a tested Draderex.exe
                End If
            ElseIf fiNewDraderex.Exists Then
                If (fiNewDraderex.LastWriteTime > fiMainDraderex.LastWriteTime) Then fiNewDraderex.CopyTo(appsPath.Directory & "\Draderex.exe", True)
            ElseIf fiNewPre.Exists Then
                If (fiNewPre.LastWriteTime > fiMainDraderex.LastWriteTime) Then fiNewPre.CopyTo(appsPath.Directory & "\Draderex.exe", True)
            Else
                ShowError("A required file 'Draderex.exe' is missing. The DRADEREX Client cannot run without this file. Please send this error to DRADEREX.", Nothing)
                ' Exit Try skips straight to Finally, so nothing else runs.
                Exit Try
            End If

        Catch ex As Exception
            ShowError("An error occurred in mdiMain:UpdatePreLoader", ex)
        Finally
        End Try
    End Sub


    Private Function DeCryptDBInfo(ByVal Encrypted As String) As String
        Try
            Dim vb6Decrypt As New System.Text.StringBuilder()
            Dim i, j As Integer
            For i = 0 To Encrypted.Length - 1
                ' Each character comes from a three-digit group: the char code is 255 minus the
                ' group's position minus the group's value. For example, a group of 100 at
                ' position 2 gives code 153. The loop adds 2 and Next adds 1, so it moves 3
                ' characters per group. A length that is not a multiple of 3 makes Substring
                ' throw, and the function then returns String.Empty.
                vb6Decrypt.Append(Convert.ToChar(255 - j - Convert.ToInt32(Encrypted.Substring(i, 3))))
                i = i + 2 : j += 1
            Next
            Return vb6Decrypt.ToString
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:DeCryptDbInfo", ex)
        Finally
        End Try
        Return String.Empty
    End Function


    Private Sub NotifyDeliveryOfErrorLog()
        ' Throttle sending notices on this.  Doing this because during Outlook and SendMail problems we get a flood of errors that need to be reported in the server's ErrorLog
        If Not mUserSignedIn OrElse mTerminatingCurrentSession Then Exit Sub
        'A new request needs to be initiated by DeliveryComm as the only channel. 
        If DeliveryChannel Is Nothing OrElse DeliveryChannel.ChannelConnectionState <> ClientChannelManager.ConnectionState.connected Then Exit Sub

        ' The lock makes the time check and the timestamp update one step, so concurrent callers
        ' send at most one notice per second.
        SyncLock DeliveryChannel
            If DateDiff(DateInterval.Second, mTimeOfLastNotificationOErrorLog, cUtils.GetDateTime) >= 1 Then
                Dim btcSndE As New ByteConvOut()
                ' Null-terminated request sent as one message over the delivery channel.
                Dim SndOutByt As Byte() = btcSndE.ProcessBytes("GetError" & vbNullChar, "N")
                SendBytesToDeliveryComm(SndOutByt)
                mTimeOfLastNotificationOErrorLog = cUtils.GetDateTime
            End If
        End SyncLock
    End Sub

    Private Sub AddOutPageFavorites(ByVal PageName As String)
        Try
            Dim opg As New outPage
            opg.TabIndex = FAVORITES_TAB_INDEX
            opg.Text = PageName
            opg.Name = opg.Text
            opg.TabStop = True
            ' Each page gets a new GUID, since Name copies the text and can repeat.
            opg.OutPageGuid = System.Guid.NewGuid.ToString
            Dim grd As New FavoritesPage
            grd.BackColor = FavoritesBackColor
            grd.Border.LeftEdge = False
            grd.Border.RightEdge = False
            grd.Border.TopEdge = False
            grd.ButtonLookEnforceVert = True
            grd.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text
            grd.Dock = DockStyle.Fill
            grd.Downloaded = False
            grd.Horizontal = False
            grd.Location = New System.Drawing.Point(0, 0)
            grd.Movable = False
            ' The page's context menu gets delegates back into this form, so it can add further
            ' pages through this same method.
            grd.CtxToolbarMenu.FindInMenuTree = AddressOf FindinMenuTree
            grd.CtxToolbarMenu.AddOutPageFavorites = AddressOf AddOutPageFavorites
            grd.Command1 = C1Command1
            grd.TabStop = True
            opg.Controls.Add(grd)
            AmsFavorites.Pages.Add(opg)
            AddPageToDatabase(opg)

        Catch ex As Exception
            ShowError("An error occurred adding a page.", ex)
        End Try
    End Sub

    Private Sub ClearFavoritesPages()
        Dim pageTorem As C1.Win.C1Command.C1OutPage
        Dim pagesToRemove As New ArrayList
        Try
            For Each pageTorem In AmsFavorites.Pages
                ' Only the My Favorites page survives. Its links are emptied and Downloaded is
                ' reset so it loads again.
                If pageTorem.Text = "My Favorites" Then
                    If pageTorem.Controls.Count > 0 Then
                        For k As Integer = 0 To pageTorem.Controls.Count - 1
                            If TypeOf pageTorem.Controls(k) Is FavoritesPage Then
                                Dim FavPg As FavoritesPage = CType(pageTorem.Controls(k), FavoritesPage)
                                FavPg.CommandLinks.Clear()
                                FavPg.Downloaded = False
                            End If
                        Next
                    End If
                Else
                    ' Pages are collected and removed after the loop, because removing them inside
                    ' For Each would break the enumeration.
                    pagesToRemove.Add(pageTorem)
                End If
            Next
            For j As Integer = 0 To pagesToRemove.Count - 1
                AmsFavorites.Pages.Remove(pagesToRemove(j))
            Next
        Catch ex As Exception
            ShowError("An error occurred clearing favorites pages", ex)
        End Try
    End Sub

End Class

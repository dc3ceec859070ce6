' Handles events on the main MDI form's left pane, toolbars and status bar: the Menu, Favorites
' and Files tabs and their outlook bars, favorites command clicks, the user-defined toolstrip,
' tree-view context menu popups, a byte-count timer, and environment setting changes. On a tab
' change the handler tests the tunnel, checks the sign-in state, creates and downloads pages on
' first use, sizes the pane from saved user settings, and records which tab to show on startup. A
' favorites click becomes a menu option string, which is sent to the server unless the screen is
' already open. The handlers share form state such as mUserSignedIn, mApplicationIsClosingDown,
' TunnelMgr, UserSettingsSavedInDb and mouseLastArgs, and many of them record user activity.
' Option Compare Text makes "=" and Like comparisons on strings in this file case-insensitive.
Option Compare Text

Imports DRADEREX.Utils
Imports SoltaVel
Imports DraderexFax
Imports PelteRel
Imports DalraNex
Imports SolvoVia
Imports TelvaRen.DRADEREXScreenUtilities
Imports TelvaRen.Conversion
Imports C1.Win.C1Command
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports DraderexDocumentProvider
Imports IMainInterface
Imports PelveLix
Imports DevExpress.XtraPdfViewer
Imports DevExpress.Pdf

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "Fields"

#Region "Screen Variables"

#End Region

#Region "Main Screen"

#End Region

#End Region

#Region "Favorites & Files outlook bars"

    ''' <summary>
    ''' Downloads a favorites page's items the first time the page is selected. This happens only
    ''' when the user is signed in and the tunnel reports Connected after a ping test. Otherwise
    ''' nothing is loaded, and a later selection checks again while Downloaded is false.
    ''' </summary>
    Private Sub DraderexOutlookBarFavorites_SelectedPageChanged(ByVal sender As System.Object,
                                                           ByVal e As System.EventArgs) _
        Handles AmsFavorites.SelectedPageChanged
        Try
            ' The wait cursor is restored in Finally, so it returns to default even after
            ' ShowError reports an exception.
            Cursor = Cursors.WaitCursor

            ' Only Controls(0) is inspected. A page with no controls, or whose first control is
            ' not a FavoritesPage, is skipped without notice.
            If AmsFavorites.SelectedPage.Controls.Count > 0 Then
                If TypeOf AmsFavorites.SelectedPage.Controls(0) Is FavoritesPage Then
                    Dim lFavoritesPage As FavoritesPage = DirectCast(AmsFavorites.SelectedPage.Controls(0), FavoritesPage)
                    'Load it if it's not loaded.
                    'This is only used for setting the text/colors/icons/adding things to favorites menu.
                    'Changes made to this screen won't be seen until app is restarted.
                    TestTunnelToSeeIfCanSendPing(False)
                    ' The ping test runs just before this condition, so the connection state read
                    ' here comes after that test rather than from an earlier check.
                    If (Not lFavoritesPage.Downloaded) AndAlso
                       mUserSignedIn AndAlso
                       (TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected _
                        ) Then
                        lFavoritesPage.LoadFavoriteItemsIntoAFavoritesPage()
                    End If
                End If
            End If

        Catch ex As Exception
            ShowError("Error selecting Favorites page.", ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Focus on any of the three outlook bars (Favorites, Files, Menu) only updates the last-active
    ''' timestamp.
    ''' </summary>
    Private Sub DraderexOutlookBarFavorites_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles AmsFavorites.GotFocus
        Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
    End Sub

    Private Sub DraderexOutlookBarFiles_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles AmsFiles.GotFocus
        Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
    End Sub

    Private Sub DraderexOutlookBarMenu_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles AmsMenu.GotFocus
        Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
    End Sub

    ''' <summary>
    ''' Removing a control from the Favorites or Files bar reruns SetOutBarHeight on that bar so the
    ''' remaining pages are laid out again. The sender is cast to C1OutBar, so these handlers fit
    ''' only outlook bars.
    ''' </summary>
    Private Sub DraderexOutlookBarFavorites_ControlRemoved(ByVal sender As Object,
                                                      ByVal e As System.Windows.Forms.ControlEventArgs) _
        Handles AmsFavorites.ControlRemoved
        SetOutBarHeight(CType(sender, C1OutBar))
    End Sub

    Private Sub DraderexOutlookBarFiles_ControlRemoved(ByVal sender As Object,
                                                  ByVal e As System.Windows.Forms.ControlEventArgs) _
        Handles AmsFiles.ControlRemoved
        SetOutBarHeight(CType(sender, C1OutBar))
    End Sub

    ''' <summary>
    ''' Turns a favorites link click into a menu option and sends it to the server. Two link types
    ''' are handled, and any other CallerLink type does nothing except record activity.
    ''' </summary>
    Private Sub C1Command1_Click(ByVal sender As Object, ByVal e As ClickEventArgs) Handles C1Command1.Click
        Try

            Dim lMenuOpt As String
            If TypeOf e.CallerLink Is draderexCommandLink Then
                Dim lCommandLink As draderexCommandLink = DirectCast(e.CallerLink, draderexCommandLink)

                ' Only draderexCommandLink checks for an already open screen. A C1CommandLink click
                ' below always sends a new request.
                If IsMenuOptionLoaded_BringItForward(lCommandLink.TreeNodeTag.MenuOption) = False Then
                    SendMenuOptRequestToServer(lCommandLink.TreeNodeTag.MenuOption)
                End If
            ElseIf TypeOf e.CallerLink Is C1CommandLink Then
                Dim lCommandLink As C1CommandLink = e.CallerLink
                Dim lStr As String = lCommandLink.ToolTipText
                ' The menu option is taken from the last parenthesised part of the tooltip. For
                ' "Customer List (AR.100)" the text after the last "(" is "AR.100)", and removing
                ' ")" leaves "AR.100". With no "(" present, LastIndexOf returns -1, Substring(0)
                ' keeps the whole tooltip, and only the ")" characters are removed.
                Dim lIdx As Integer = lStr.LastIndexOf("(")
                lMenuOpt = lStr.Substring(lIdx + 1).Replace(")", "")
                SendMenuOptRequestToServer(lMenuOpt)
            End If
            ' Reached after either branch, but skipped when an exception jumps to the Catch.
            Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
        Catch ex As Exception
            ShowError("An error occurred sending a favorites menu option to the server", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the user switches among the Menu, Favorites and Files tabs. It loads the chosen
    ''' tab's content on first use, sets the pane width, and stores the tab as the startup tab.
    ''' </summary>
    Private Sub tbcMenus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles LeftPaneTabControl.SelectedIndexChanged

        Try
            ' When a tunnel manager exists, a ping test runs and the handler returns before the
            ' wait cursor is set unless the state is Connected. When TunnelMgr is Nothing this
            ' check is skipped and processing continues.
            If Not TunnelMgr Is Nothing Then
                TestTunnelToSeeIfCanSendPing(False)
                If TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected Then
                    Exit Sub
                End If
            End If

            Cursor = Cursors.WaitCursor

            ' Leaves when the user is not signed in or the application is closing. Finally still
            ' resets the cursor set just above.
            If Not (mUserSignedIn AndAlso (Not mApplicationIsClosingDown)) Then Exit Sub

            ' During form setup the whole block is skipped, including the width changes, the lazy
            ' loads and the TabToShowOnStartup update.
            If Not mSettingUpMdiForm Then
                'Select the correct width tab.

                If LeftPaneTabControl.SelectedIndex = TabType.Menu Then
                    ' Restores the page index remembered in mCrntPageIdx before the pane is sized.
                    AmsMenu.SelectedIndex = AmsMenu.mCrntPageIdx
                    If Not UserSettingsSavedInDb Is Nothing AndAlso UserSettingsSavedInDatabaseOnServer.UserSettings.MenuTabWidth > 0 Then
                        ' Width rule used by all three tabs: a saved width smaller than the form
                        ' is used as is, a saved width at least as wide as the form gives 85% of
                        ' the form, and no saved width (0 or less) gives 15%. With a form 1000
                        ' wide, saved 1200 gives 850, saved 300 gives 300, and saved 0 gives 150.
                        If UserSettingsSavedInDb.MenuTabWidth >= Me.Width Then
                            LeftPaneTabControl.Width = CInt(Me.Width * 0.85)
                        Else
                            LeftPaneTabControl.Width = UserSettingsSavedInDb.MenuTabWidth
                        End If
                    Else
                        LeftPaneTabControl.Width = CInt(Me.Width * 0.15)
                    End If

                ElseIf LeftPaneTabControl.SelectedIndex = TabType.Favorites Then
                    ' The Favorites and Files pages are created on the first visit to either tab,
                    ' while mOutLookPagesLoaded is false.
                    If mUserSignedIn And (Not mOutLookPagesLoaded) Then
                        CreateEmptyFavoritesAndFilesTabPages()
                    End If

                    If AmsFavorites.SelectedPage.Controls.Count > 0 Then
                        If TypeOf AmsFavorites.SelectedPage.Controls(0) Is FavoritesPage Then
                            Dim lFavoritesPage As FavoritesPage = DirectCast(AmsFavorites.SelectedPage.Controls(0), FavoritesPage)
                            'Load it if it's not loaded.
                            'This is only used for setting the text/colors/icons/adding things to favorites menu.
                            'Changes made to this screen won't be seen until app is restarted.
                            TestTunnelToSeeIfCanSendPing(False)
                            If (Not lFavoritesPage.Downloaded) AndAlso
                               mUserSignedIn AndAlso
                               (TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected _
                                ) Then
                                ' C1Command1 is assigned before loading, so the page has this
                                ' form's command, whose clicks C1Command1_Click handles.
                                lFavoritesPage.Command1 = Me.C1Command1
                                lFavoritesPage.LoadFavoriteItemsIntoAFavoritesPage()
                            End If
                        End If
                    End If

                    AmsFavorites.SelectedIndex = AmsFavorites.mCrntPageIdx
                    ' Uses the same width rule as the Menu tab, but reads FavoritesTabWidth.
                    If UserSettingsSavedInDb.FavoritesTabWidth > 0 Then
                        If UserSettingsSavedInDb.FavoritesTabWidth >= Me.Width Then
                            LeftPaneTabControl.Width = CInt(Me.Width * 0.85)
                        Else
                            LeftPaneTabControl.Width = UserSettingsSavedInDb.FavoritesTabWidth
                        End If
                    Else
                        LeftPaneTabControl.Width = CInt(Me.Width * 0.15)
                    End If

                ElseIf LeftPaneTabControl.SelectedIndex = TabType.Files Then
                    If mUserSignedIn AndAlso (Not mOutLookPagesLoaded) Then
                        CreateEmptyFavoritesAndFilesTabPages()
                    End If

                    ' Disables the DeliveryGrid on every Files page except the selected one.
                    ' Controls(0) is read on each of those pages.
                    For Each lPage As C1OutPage In AmsFiles.Pages
                        If AmsFiles.SelectedPage IsNot lPage Then
                            If TypeOf lPage.Controls(0) Is DeliveryGrid Then
                                lPage.Controls(0).Enabled = False
                            End If
                        End If
                    Next

                    If AmsFiles.SelectedPage.Controls.Count > 0 Then
                        If TypeOf AmsFiles.SelectedPage.Controls(0) Is DeliveryGrid Then
                            Dim lDeliveryGrid As DeliveryGrid = DirectCast(AmsFiles.SelectedPage.Controls(0), DeliveryGrid)
                            ' A grid is filled only while DownLoaded is false and the user is
                            ' signed in. mLockDeliveryGrid is True only for the length of the
                            ' UpdateGrid call, so other code can tell that an update is running.
                            If lDeliveryGrid.DownLoaded = False AndAlso mUserSignedIn Then
                                mLockDeliveryGrid = True
                                lDeliveryGrid.UpdateGrid()
                                mLockDeliveryGrid = False
                                ' Only the inbox grid triggers the unsent email and fax check, and
                                ' only right after its update here.
                                If lDeliveryGrid Is grdInbox Then
                                    CheckForUnsentEmailAndFaxes(lDeliveryGrid)
                                End If
                            End If
                        End If
                    End If

                    AmsFiles.SelectedIndex = AmsFiles.mCrntPageIdx
                    If UserSettingsSavedInDb.FilesTabWidth > 0 Then
                        If UserSettingsSavedInDb.FilesTabWidth >= Me.Width Then
                            LeftPaneTabControl.Width = CInt(Me.Width * 0.85)
                        Else
                            LeftPaneTabControl.Width = UserSettingsSavedInDb.FilesTabWidth
                        End If
                    Else
                        LeftPaneTabControl.Width = CInt(Me.Width * 0.15)
                    End If
                End If

                ' Stores the tab the user ends on, so it is saved as TabToShowOnStartup.
                If UserSettingsSavedInDb IsNot Nothing Then
                    UserSettingsSavedInDb.TabToShowOnStartup = LeftPaneTabControl.SelectedIndex
                End If
            End If
        Catch ex As Exception
            ShowError("Error changing tabs in menu tabs.", ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub C1ToolBar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles C1ToolBar2.Click
        Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
    End Sub

    Private Sub toolstrippanel1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripPanel1.Click
        Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
    End Sub

#End Region

#Region "Status Bar Timer Code"

    'Use to send to toolstrip and popup menus.

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub UpdateByteCountTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles mUpdateByteCountTimer.Tick
        ' On each tick, copies the tunnel's running byte totals to the status bar fill value and
        ' to the connection-information sheet. The N0 format adds group separators, so 1234567
        ' shows as "1,234,567" under an en-US culture. DebuggerStepThrough makes the debugger step
        ' over this method.
        Try
            If mApplicationIsClosingDown Then
                Exit Sub
            End If

            If TunnelMgr Is Nothing Then Exit Sub

            'Set the current total in the socket.
            If StatusBarMdiMain1.pbl.FillValue <> TunnelMgr.TotalBytesOverall Then StatusBarMdiMain1.pbl.FillValue = TunnelMgr.TotalBytesOverall
            ' A fill value above Int32.MaxValue is reset to 0, so the bar starts counting again
            ' from zero.
            If StatusBarMdiMain1.pbl.FillValue > Int32.MaxValue Then
                StatusBarMdiMain1.pbl.FillValue = 0
            End If

            'Update the connection info screen, if it's showing.
            mConnectionInfo.SetPropertySheetItem(
                ConnectionInformation.PropertysheetItem.BytesSent, TunnelMgr.TotalBytesSent.ToString("N0"))
            mConnectionInfo.SetPropertySheetItem(
                ConnectionInformation.PropertysheetItem.BytesReceived,
                TunnelMgr.TotalBytesReceived.ToString("N0"))
            mConnectionInfo.SetPropertySheetItem(
                ConnectionInformation.PropertysheetItem.BytesTotal,
                TunnelMgr.TotalBytesOverall.ToString(
                    "N0"))

        Catch exov As OverflowException
            ' An overflow while assigning or formatting the totals also resets the bar to 0. This
            ' case is only logged, while every other exception shows an error dialog.
            StatusBarMdiMain1.pbl.FillValue = 0
            Draderex.Utils.GarreFenDlg.LogMessage("mdiMain.mTimerDelivery_Tick - restting StatusBarMdiMain.pbl.FillValue. - " &
                                             exov.Message)
        Catch ex As Exception
            ShowError("An error occurred updating the status bar's byte count.", ex)
        End Try
    End Sub

#End Region

#Region "oEnv Handlers"

    ''' <summary>
    ''' Pushes a changed environment to every open ClientForServerProcess. Environ is assigned
    ''' before ScrnSetDynamicEnhancements runs, so the enhancements are applied after the process
    ''' holds the new environment. The line color and function-key button color are then copied onto
    ''' each process's form.
    ''' </summary>
    Private Sub oEnv_UpdateModuleSettings(ByVal oEnv As cEnvironment) Handles oEnv.UpdateModuleSettings
        Try
            If TraceApp Then Draderex.Utils.GarreFenDlg.LogMessage("In mdiMain:oEnv_UpdateModuleSettings")
            Cursor = Cursors.WaitCursor
            For Each lClientForServerProcess As ClientForServerProcess In mcolClientForServerProcesss
                lClientForServerProcess.Environ = oEnv
                lClientForServerProcess.ScrnSetDynamicEnhancements()

                lClientForServerProcess.DraderexFormPropertyExtention.Form.LineColor = oEnv.ColorFGLines
                lClientForServerProcess.DraderexFormPropertyExtention.Form.ButtonBackColor = oEnv.ColorBgFKeys
            Next
        Catch ex As Exception
            ShowError("Client Error in mdiMain:UpdateModuleSettings", ex)
        Finally
            If TraceApp Then Draderex.Utils.GarreFenDlg.LogMessage("Leave mdiMain:oEnv_UpdateModuleSettings")
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub oEnv_UpdateShowUnderLineLetters(ByVal oEnv As cEnvironment) Handles oEnv.UpdateShowUnderLineLetters
        Try
            ' The preference is stored first. The Windows call is made only when the system's
            ' current underline setting differs from it.
            UserSettingsSavedInDb.ShowUnderLineLetters = oEnv.ShowUnderLineLetters
            If Not SystemInformation.MenuAccessKeysUnderlined = UserSettingsSavedInDb.ShowUnderLineLetters Then
                'Change the keyboard queues.
                If Draderex.Utils.Win32.SystemParametersInfo(&H100B, 0, UserSettingsSavedInDb.ShowUnderLineLetters, 0) = 0 Then
                    'SystemParametersInfo failed, log it.
                    Draderex.Utils.GarreFenDlg.LogMessage("Failed to set keyboard cues for keyboard undline nav keys. oEnv.UpdateShowUnderlineLetters.")
                End If
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in oEnv_UpdateShowUnderLineLetters.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the inbox and deleted retention days and the document-cache flag into the user
    ''' settings as they are, with no range checks here.
    ''' </summary>
    Private Sub oEnv_UpdateRetentionRules(ByVal oEnv As cEnvironment) Handles oEnv.UpdateRetentionRules
        Try
            UserSettingsSavedInDb.RetentionDaysInbox = oEnv.RetentionRulesInbox
            UserSettingsSavedInDb.RetentionDaysDeleted = oEnv.RetentionRulesDeleted
            UserSettingsSavedInDb.DisableDocumentCache = oEnv.DisableDocumentCache
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in oEnv_UpdateRetentionRules.", ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' This handler and the MouseUp and MouseDown handlers below only keep the latest mouse event
    ''' arguments in mouseLastArgs for other code to read.
    ''' </summary>
    Private Sub tsUserDefined_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles tsUserDefined.MouseMove

        mouseLastArgs = e
    End Sub

    ''' <summary>
    ''' Each ToolStripButton added gets a Click handler, and ItemRemoved detaches the same handler
    ''' so the attachments stay balanced. The first item added joins the toolbar to ToolStripPanel1
    ''' at the right edge of tsMain, after moving tsMain to the left edge.
    ''' </summary>
    Private Sub tsUserDefined_ItemAdded(sender As Object, e As ToolStripItemEventArgs) Handles tsUserDefined.ItemAdded
        If TypeOf e.Item Is ToolStripButton Then AddHandler e.Item.Click, AddressOf tsUserDefined_ButtonClick

        If Not ToolStripPanel1.Contains(tsUserDefined) Then
            tsMain.Left = 0
            ToolStripPanel1.Join(tsUserDefined, tsMain.Right, tsMain.Top)
        End If
        If tsUserDefined.Visible = False Then tsUserDefined.Visible = True
    End Sub

    Private Sub tsUserDefined_ItemRemoved(sender As Object, e As ToolStripItemEventArgs) Handles tsUserDefined.ItemRemoved
        If TypeOf e.Item Is ToolStripButton Then RemoveHandler e.Item.Click, AddressOf tsUserDefined_ButtonClick

        ' When the last item is removed, the toolbar leaves the panel and is hidden. The next
        ' ItemAdded therefore joins it to the panel again.
        If tsUserDefined.Items.Count = 0 Then
            If ToolStripPanel1.Contains(tsUserDefined) Then
                ToolStripPanel1.Controls.Remove(tsUserDefined)
            End If
            tsUserDefined.Visible = False
        End If
    End Sub

    Private Sub tsUserDefined_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles tsUserDefined.MouseUp

        mouseLastArgs = e
    End Sub

    Private Sub tsUserDefined_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles tsUserDefined.MouseDown

        mouseLastArgs = e
    End Sub

    'When a tab page is shrunk (size changed), if one of the children outlook bars are larger than the tab page itself, 
    'then they will grab the top spot.  This is a way to force the outlook bar to sort itself growing from the bottom up.
    Private Sub tpFavorites_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles tpFavorites.SizeChanged
        ' Nothing is done while the application closes. The first child of the tab page is cast to
        ' C1OutBar, and any cast error is shown through ShowError.
        Try
            If mApplicationIsClosingDown Then Exit Sub
            Dim lTabPage As TabPage = CType(sender, TabPage)
            If lTabPage.Controls.Count > 0 Then SetOutBarHeight(CType(lTabPage.Controls(0), C1OutBar))
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in tpFavorites_SizeChanged.", ex)
        End Try
    End Sub

    Private Sub tpFiles_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles tpFiles.SizeChanged
        Try
            If mApplicationIsClosingDown Then Exit Sub
            Dim lTabPage As TabPage = CType(sender, TabPage)
            If lTabPage.Controls.Count > 0 Then SetOutBarHeight(CType(lTabPage.Controls(0), C1OutBar))
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in tpFiles_SizeChanged.", ex)
        End Try
    End Sub

#Region "draderexTreeViewCtl events"

#Region "tvMenu.ContextMenuStrip events"

    ''' <summary>
    ''' Sets which tree context-menu items are enabled before the menu opens. Items 0–5 and 11 are
    ''' always enabled, and item 8 is never changed here. When no node is selected, or its Tag is
    ''' not a TreeNodeTag, items 6, 7, 9 and 10 keep their previous state.
    ''' </summary>
    Private Sub ctxMainMenu_Popup(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            If TraceApp Then Draderex.Utils.GarreFenDlg.LogMessage("In mdiMain:ctxMainMenu_Popup")
            With ctxMainMenu
                .Items(0).Enabled = True
                .Items(1).Enabled = True
                .Items(2).Enabled = True
                .Items(3).Enabled = True
                .Items(4).Enabled = True
                .Items(5).Enabled = True

                If Not mNodeSelected Is Nothing AndAlso TypeOf mNodeSelected.Tag Is TreeNodeTag Then
                    Dim ltnt As TreeNodeTag = CType(mNodeSelected.Tag, TreeNodeTag)
                    ' A node qualifies only if its menu option contains a dot and the node is not
                    ' disabled. For example "AR.100" qualifies and "AR" does not.
                    If ltnt.MenuOption.IndexOf(".") > -1 And (Not ltnt.NodeDisabled) Then
                        .Items(6).Enabled = True
                        .Items(7).Enabled = True
                        ' Items 9 and 10 are opposites. Item 9 is enabled when no process is open
                        ' for the option, and item 10 when one is.
                        .Items(9).Enabled =
                            mcolClientForServerProcesss.Item(
                                CType(mNodeSelected.Tag, Draderex.Utils.TreeNodeTag).MenuOption) Is Nothing
                        .Items(10).Enabled =
                            Not mcolClientForServerProcesss.Item(
                                CType(mNodeSelected.Tag, Draderex.Utils.TreeNodeTag).MenuOption) Is Nothing
                    Else
                        .Items(6).Enabled = False
                        .Items(7).Enabled = False
                        .Items(9).Enabled = False
                        .Items(10).Enabled = False
                    End If
                End If
                .Items(11).Enabled = True
                ' The font submenu is available only when oConn is set.
                .Items(TreeViewCtxFontItemNum).Enabled = Not oConn Is Nothing

                'Set Font size check mark.
                Dim lMenuItem As ToolStripMenuItem = DirectCast(.Items(TreeViewCtxFontItemNum), ToolStripMenuItem)

                ' The font drop-down lists GridFontList in reverse order, so i counts down from
                ' the last index while j counts up. With 4 fonts and tvMenu.FontIndex = 1, the
                ' values of i are 3, 2, 1, 0, so the item at j = 2 is the one checked.
                Dim i As Integer = Common.GridFontList.Count - 1

                For j As Integer = 0 To lMenuItem.DropDownItems.Count - 1
                    If i = tvMenu.FontIndex Then
                        DirectCast(lMenuItem.DropDownItems(j), ToolStripMenuItem).Checked = True
                    Else
                        DirectCast(lMenuItem.DropDownItems(j), ToolStripMenuItem).Checked = False
                    End If
                    i = i - 1
                Next
            End With

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ctxMainMenu_Popup", ex)
        Finally
            If TraceApp Then Draderex.Utils.GarreFenDlg.LogMessage("Leave mdiMain:ctxMainMenu_Popup")
            ' nodeExists is cleared after every popup, including one that failed.
            nodeExists = False
        End Try
    End Sub

#End Region

#Region "tvMenu.ContextMenuStripCrxReportMenu events"
    ''' <summary>
    ''' Both items of the report menu are enabled on every popup, with no condition.
    ''' </summary>
    Private Sub ctxReportMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If TraceApp Then Draderex.Utils.GarreFenDlg.LogMessage("In mdiMain:ctxReportMenu_Popup")

            With ctxReportMenu
                .Items(0).Enabled = True
                .Items(1).Enabled = True
            End With

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ctxReportMenu_Popup", ex)
        Finally
            If TraceApp Then Draderex.Utils.GarreFenDlg.LogMessage("Leave mdiMain:ctxReportMenu_Popup")
        End Try
    End Sub
#End Region

#Region "tvMenu.ContextMenuStripHelpMenu events"

    ''' <summary>
    ''' Finds help-menu items by their text rather than by position. Edit and Save both need a
    ''' current process and depend on HelpTextDirty in opposite ways: Edit is enabled when the text
    ''' is unchanged, and Save when it has changed. "Spell Check All" and "Cancel" are always
    ''' enabled, and "Spell Check Typing" is always disabled.
    ''' </summary>
    Private Sub ctxHelpMenu_Popup(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            With ctxHelpMenu
                .Items(Draderex.Utils.Menus.GetToolStripMenuItemIndex(ctxHelpMenu, "Edit")).Enabled =
                    Not mCrntClientForServerProcess Is Nothing AndAlso Not HelpTextDirty
                .Items(Draderex.Utils.Menus.GetToolStripMenuItemIndex(ctxHelpMenu, "Spell Check All")).
                    Enabled = True
                .Items(Draderex.Utils.Menus.GetToolStripMenuItemIndex(ctxHelpMenu, "Spell Check Typing")).
                    Enabled = False
                .Items(Draderex.Utils.Menus.GetToolStripMenuItemIndex(ctxHelpMenu, "Save")).Enabled =
                    Not mCrntClientForServerProcess Is Nothing AndAlso HelpTextDirty
                .Items(Draderex.Utils.Menus.GetToolStripMenuItemIndex(ctxHelpMenu, "Cancel")).Enabled = True
            End With

        Catch ex As Exception
            ShowError("An error occurred in ctxHelpMenu_Popup", ex)
        End Try
    End Sub

#End Region

#End Region

End Class

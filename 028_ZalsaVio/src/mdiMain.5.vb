' Searches the main window's menu tree and runs the commands behind its menu bar. Typing in the
' search box clears old highlights, collapses the tree, then walks every node recursively,
' highlighting nodes whose caption and menu-option tag contain every search argument. The walk
' also records the one menu option matched, so that Enter can send it to the server. A flag set
' around programmatic text changes keeps the placeholder prompt from starting a search. Most other
' handlers call HideKeyboard first, then toggle panes, open dialogs, manage the server connection,
' open help pages and documents, or apply font and icon sizes.
Imports System.Management
Imports Draderex.Utils
Imports PelveLix.PdfViewer
Imports ZalsaVio.clsScreenControl
Imports ZalsaVio.clsScrnBase

Partial Public Class mdiMain : Inherits DalreLix.DalreLix

#Region "Search Treeview"

    ''' <summary>
    ''' Walks the nodes depth-first, checking each node before its children. The search arguments
    ''' come from mStrTreeSeachArgs, which InitForSearchTreeNodes fills before the top-level call.
    ''' An exception from a bad Tag goes to ShowError and stops only the collection being walked; a
    ''' parent call still moves on to its remaining nodes.
    ''' </summary>
    Private Sub SearchTreeNodes(ByVal nodes As TreeNodeCollection)

        Try
            For Each n As TreeNode In nodes
                ' The tag is part of the matched text, so a menu option code finds its node even
                ' when the caption doesn't contain it. Both parts are uppercased, so matching
                ' ignores case only if the arguments are uppercase too.
                Dim strTag As String = CType(n.Tag, TreeNodeTag).MenuOption.ToUpper
                Dim strText As String = n.Text.ToUpper & " " & strTag

                ' Starts as a match and is cleared at the first argument not found, so every
                ' argument must appear, in any order and position. Example: "ORDER ENTRY OE.100"
                ' matches the arguments "ENT" and "OE", but not once "INV" is added.
                mbTreeViewNodeFound = True
                For Each strSearchArg As String In mStrTreeSeachArgs
                    ' Only spaces are trimmed. An argument that is blank after trimming is
                    ' skipped, so a search made of blanks alone matches every node.
                    strSearchArg = strSearchArg.Trim(CType(" ", Char()))
                    If strSearchArg.Length > 0 Then
                        If Not strText.Contains(strSearchArg) Then
                            mbTreeViewNodeFound = False
                            Exit For
                        End If
                    End If
                Next
                If mbTreeViewNodeFound Then
                    ' Matches are only brought into view when they aren't already visible, because
                    ' the tree was collapsed just before the search began.
                    If Not n.IsVisible Then
                        tvMenu.EnsureVisibleWithoutRightScrolling(n)
                    End If

                    ' Parent nodes keep their colours. Nodes with grey text get the highlight
                    ' background but keep their grey foreground.
                    If n.ForeColor.Name <> menuParentNodeForeColor.Name Then
                        n.BackColor = searchNodeBackColor
                        If n.ForeColor.Name <> SystemColors.GrayText.Name Then
                            n.ForeColor = searchNodeForeColor
                        End If
                    End If

                    mNumTreeViewNodesFound += 1
                    ' Only tags containing a dot are tracked for Enter. The first such tag is
                    ' stored; a second, different tag turns the value into "*MULT*", which then
                    ' stays. Example: A.1 then A.1 keeps "A.1", but A.1 then B.2 gives "*MULT*".
                    If strTag.Contains(".") Then
                        Select Case mStrTreeViewNodeFoundMenuOpt
                            Case ""
                                mStrTreeViewNodeFoundMenuOpt = strTag
                            Case "*MULT*"
                            Case Else
                                If mStrTreeViewNodeFoundMenuOpt <> strTag Then
                                    mStrTreeViewNodeFoundMenuOpt = "*MULT*"
                                End If
                        End Select
                    End If
                End If

                'do children
                SearchTreeNodes(n.Nodes)
            Next
            ' Only the top-level call, the one given tvMenu.Nodes, clears "*MULT*", and it does so
            ' after all recursion has finished. As a result, Enter sends nothing when the matches
            ' point to more than one option.
            If nodes Is tvMenu.Nodes Then
                If mStrTreeViewNodeFoundMenuOpt = "*MULT*" Then mStrTreeViewNodeFoundMenuOpt = ""
            End If

        Catch ex As Exception
            ShowError("Client Error in mdiMain:SearchTreeNodes", ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Restores default colours recursively. Nodes that carry the loaded-menu or parent background
    ''' are left as they are. Grey and parent foregrounds are kept. Colours are compared by Name
    ''' rather than by value.
    ''' </summary>
    Private Sub ClearSearchedNodes(ByVal nodes As TreeNodeCollection, ByVal backColor As Color, ByVal foreColor As Color)
        Try
            ' Resets the search state with an empty argument. This runs again for every collection
            ' visited, children included.
            InitForSearchTreeNodes("")
            For Each n As TreeNode In nodes
                If n.BackColor.Name <> loadedMenuOptNodeBackColor.Name And
                    n.BackColor.Name <> menuParentNodeBackColor.Name Then
                    n.BackColor = backColor
                    If n.ForeColor.Name <> SystemColors.GrayText.Name And
                        n.ForeColor.Name <> menuParentNodeForeColor.Name Then
                        n.ForeColor = foreColor
                    End If
                End If

                'do children
                ClearSearchedNodes(n.Nodes, backColor, foreColor)
            Next

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ClearSearchedNodes", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Brings every checked node into view, at any depth. Unchecked nodes are left as they are, but
    ''' their children are still visited.
    ''' </summary>
    Private Sub ExpandOnlyOpenMods(ByVal nodes As TreeNodeCollection)
        Try
            If modMain.traceApp Then GarreFenDlg.LogMessage("In mdiMain:ExpandOnlyOpenMods")
            For Each n As TreeNode In nodes
                If n.Checked = True Then
                    tvMenu.EnsureVisibleWithoutRightScrolling(n)
                End If

                'do children
                ExpandOnlyOpenMods(n.Nodes)
            Next

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ExpandOnlyOpenMods", ex)
        Finally
            If modMain.traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:ExpandOnlyOpenMods")
        End Try
    End Sub

    Private Sub tpMenu_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles tpMenu.Resize
        ' Keeps the tree filling the tab page below the search box whenever the page is resized.
        tvMenu.Height = tpMenu.Height - txtTreeViewSearch.Height
    End Sub
    Private Sub txtTreeViewSearch_GotFocus(sender As Object, e As EventArgs) Handles txtTreeViewSearch.GotFocus
        ' Any text starting with "Search" is treated as the prompt here. The flag makes
        ' TextChanged ignore the clearing.
        If txtTreeViewSearch.Text.StartsWith("Search") Then
            mIgnoreStateChange = True
            txtTreeViewSearch.Text = ""
            mIgnoreStateChange = False
        End If
    End Sub
    Private Sub txtTreeViewSearch_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtTreeViewSearch.LostFocus
        ' Puts the prompt back when the box is left empty. The flag again keeps this from starting
        ' a search.
        If txtTreeViewSearch.Text.Length = 0 Then
            mIgnoreStateChange = True
            txtTreeViewSearch.Text = "Search... (Ctrl-H)"
            mIgnoreStateChange = False
        End If
    End Sub

    Private Sub txtTreeViewSearch_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTreeViewSearch.TextChanged
        ' mIgnoreStateChange keeps the prompt text set on focus changes from starting a search;
        ' the prompt the designer sets starts none either.
        If Not mIgnoreStateChange AndAlso Not txtTreeViewSearch.Text = "Search... (Ctrl-H)" Then
            ' Hiding the tree during recolouring and expanding avoids repeated repaints. Both
            ' branches reach the line that shows it again.
            tvMenu.Visible = False 'Resolve flickering issues
            ' Clearing and collapsing first means each search starts from an unhighlighted,
            ' collapsed tree. Empty text leaves the tree in that state and only resets
            ' searchingTree.
            ClearSearchedNodes(tvMenu.Nodes, tvMenu.BackColor, tvMenu.ForeColor)
            tvMenu.CollapseAll()

            If txtTreeViewSearch.Text.Length = 0 Then
                searchingTree = False
            Else
                searchingTree = True
                ' The arguments must be prepared before the walk, because SearchTreeNodes reads
                ' them from mStrTreeSeachArgs.
                InitForSearchTreeNodes(txtTreeViewSearch.Text)
                SearchTreeNodes(tvMenu.Nodes)
            End If
            tvMenu.Visible = True
        End If
    End Sub

    Private Sub txtTreeViewSearch_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtTreeViewSearch.KeyPress
        ' Enter sends the recorded menu option only when the search found exactly one, and is
        ' marked handled even when nothing is sent. Escape empties the box, and the resulting
        ' TextChanged resets the tree.
        Select Case e.KeyChar
            Case Chr(Keys.Enter)
                If mStrTreeViewNodeFoundMenuOpt.Length > 0 Then
                    SendMenuOptRequestToServer(mStrTreeViewNodeFoundMenuOpt)
                End If
                e.Handled = True
            Case Chr(Keys.Escape)
                txtTreeViewSearch.Text = ""
        End Select
    End Sub
#End Region

    Private Sub mnuPrintScreen_Click(sender As Object, e As EventArgs) Handles tsmiFilePrintScreen.Click
        HideKeyboard()
        Me.PrintScreen()
    End Sub
    Private Sub mnuFileExit_Click(sender As System.Object, e As System.EventArgs) Handles tsmiFileExit.Click

        Call GarreFenDlg.LogMessage("Menu File Exit")
        HideKeyboard()
        Me.Close()

    End Sub
    Private Sub tsmiviewtoolbar_click(sender As Object, e As EventArgs) Handles tsmiViewToolbar.Click
        HideKeyboard()
        ' The panel and the check mark are flipped separately, so they agree only as long as they
        ' started out agreeing.
        ToolStripPanel1.Visible = Not ToolStripPanel1.Visible
        tsmiViewToolbar.Checked = Not tsmiViewToolbar.Checked
    End Sub
    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles tsmiViewConnectionInfo.Click
        HideKeyboard()
        ShowConnectionInfo()
    End Sub
    Private Sub mnuOptionsEnvironment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOptionsEnvironmentScheme.Click
        HideKeyboard()
        ShowEnvForm(0)
    End Sub
    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiHelpAbout.Click
        Try
            If modMain.traceApp Then GarreFenDlg.LogMessage("In mdiMain:mnuHelpAbout_click")
            GarreFenDlg.LogMessage("Menu Help About")
            Dim frmAbout As About.About

            HideKeyboard()

            ' The dialog opens modally and centred on this window, with the More button shown and
            ' the current server name. Once ShowDialog returns, it is closed and disposed.
            frmAbout = New About.About
            frmAbout.Icon = Me.Icon
            frmAbout.ShowMoreButton = True

            If mServerName.Length > 0 Then
                frmAbout.ServerName = mServerName
            Else
                frmAbout.ServerName = ""
            End If
            frmAbout.StartPosition = FormStartPosition.CenterParent

            frmAbout.ShowDialog(Me)
            frmAbout.Close()
            frmAbout.Dispose()
            frmAbout = Nothing

        Catch ex As Exception
            ShowError("Client Error in mdiMain:mnuHelpAbout:Click", ex)
        Finally
            If modMain.traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:mnuHelpAbout_click")
        End Try

    End Sub

    Private Sub mnuViewStatusBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiViewStatusbar.Click
        Try
            GarreFenDlg.LogMessage("Menu View Statusbar")
            HideKeyboard()
            StatusBarMdiMain1.Visible = Not StatusBarMdiMain1.Visible
            tsmiViewStatusbar.Checked = Not tsmiViewStatusbar.Checked
        Catch ex As Exception
            ShowError("An error occurred in mnuViewStatusBar_Click", ex)
        Finally
        End Try
    End Sub

    Private Sub mnuConnectionsManage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiConnectionsManage.Click
        Try
            Call cUtils.UpdateLastUserActiveDateAndTime()
            'Connection Manager:
            GarreFenDlg.LogMessage("Menu Connections Manage")
            HideKeyboard()
            With mFrmConnect
                ' A default Connection on DefaultPort is created when none exists, so the dialog
                ' always has a user ID to prefill.
                If oConn Is Nothing Then
                    oConn = New Connection
                    With oConn : .DefaultPort = DefaultPort : .Port = DefaultPort : End With
                End If
                .UserID = oConn.UserID
                .MyParent = Me
                .ActiveControl = .cboConnections
                .ShowDialog(Me)
                If .DialogResult = DialogResult.OK Then
                    ' OK replaces oConn and connects only when no user is signed in. When a user
                    ' is already signed in, OK just refreshes the connected state.
                    If Not mUserSignedIn Then
                        oConn = .Connection.Clone()
                        ' Set to one year after the current time before ConnectToServer runs. If
                        ' the connection fails, UserCancelledSignOn is called.
                        mStartedSignOn = cUtils.GetDateTime.AddYears(1)
                        If Not ConnectToServer() Then
                            UserCancelledSignOn()
                        End If

                    End If
                End If
                ' Runs whatever the dialog result, so the menus match mUserSignedIn afterwards.
                SetConnectedState(mUserSignedIn)
            End With
        Catch ex As Exception
            ShowError("Failed to Load Connect Dialog", ex)
        Finally
        End Try
    End Sub

    Private Sub mnuHelpContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            GarreFenDlg.LogMessage("Menu Help Contents")
            HideKeyboard()
            ' Opens the compiled help file from the application directory. A missing file or other
            ' failure is reported through ShowError.
            Help.ShowHelp(Me, appsPath.Directory & "\DraderexHelp.chm")
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:mnuHelpContents_Click", ex)
        Finally
        End Try

    End Sub

    Private Sub mnuHelpIndex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            GarreFenDlg.LogMessage("Menu Help Index")
            HideKeyboard()
            Help.ShowHelpIndex(Me, appsPath.Directory & "\DraderexHelp.chm")
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:mnuHelpIndex_Click", ex)
        Finally
        End Try
    End Sub

    Private Sub mnuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiFileOpen.Click
        GarreFenDlg.LogMessage("Menu File Open")
        HideKeyboard()
        OpenFile()
    End Sub

    Private Sub mnuViewMenus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiViewMenus.Click
        Try
            GarreFenDlg.LogMessage("Menu View Menus")
            HideKeyboard()
            LeftPaneTabControl.Visible = Not LeftPaneTabControl.Visible
        Catch ex As Exception
            ShowError("An error occurred in mnuViewMenus_click", ex)
        Finally
        End Try
    End Sub
    Private Sub mnuViewQuckMenu_Click(sender As Object, e As EventArgs)
        GarreFenDlg.LogMessage("Menu View QuickMenus")
        HideKeyboard()
        LeftPaneTabControl.Visible = Not LeftPaneTabControl.Visible
    End Sub
    Private Sub mnuViewCommandLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiViewGoToCommandLine.Click
        GarreFenDlg.LogMessage("Menu View CommandLine")
        HideKeyboard()
        ShowCommandLine()
    End Sub

    Private Sub mnuViewJump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiViewJumpToNextScreen.Click
        GarreFenDlg.LogMessage("Menu View JumpToNextScreen")
        JumpToNextScreen()
    End Sub

    Private Sub MnuConnectionsDisconnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiConnectionsDisconnect.Click
        Try
            GarreFenDlg.LogMessage("Menu Connections Disconnect")
            HideKeyboard()
            ' Pings the tunnel first, so the connection state checked next is current.
            TestTunnelToSeeIfCanSendPing(True)

            If TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected Then
                ' With no windows that resist closing, the user confirms with a Yes/No box naming
                ' oConn.Company. Otherwise UserWantsToAbandonAnyNonCloseReadyOpenWindows decides.
                ' When the tunnel is down and the user hasn't already disconnected, the session is
                ' killed without asking.
                If GetNonClosableFormCount() = 0 Then
                    If DevExpress.XtraEditors.XtraMessageBox.Show(Me, _
                           "Are you sure you want to log off of " & oConn.Company & "?", _
                           "Log off?", _
                           MessageBoxButtons.YesNo, _
                           MessageBoxIcon.Question, _
                           MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        KillSession()
                    End If
                ElseIf UserWantsToAbandonAnyNonCloseReadyOpenWindows() Then
                    KillSession()
                End If
            ElseIf Not mUserDisconnected Then
                KillSession()
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:mnuConnectionsDisconnect_Click", ex)
        Finally
        End Try
    End Sub

    Private Sub mnuOptionsMaintainUserToolbar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOptionsMaintainUserDefinedToolbar.Click
        Try
            Dim frm As ToolBarMaint
            GarreFenDlg.LogMessage("Menu Options Maintain User Defined Toolbar")
            HideKeyboard()
            frm = New ToolBarMaint
            ' The dialog receives the user-defined toolbar. Changes are saved only when the user
            ' presses OK and the form reports itself dirty; the form is disposed either way.
            frm.UdfToolbar = tsUserDefined

            If frm.ShowDialog(Me) = DialogResult.OK AndAlso frm.IsDirty Then
                SaveUserDefinedToolbar()
            End If
            frm.Dispose()
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:mnuOptionsMaintainUserToolbar_Click", ex)
        Finally
        End Try
    End Sub

    Private Sub mnuOptions_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiOptions.DropDownOpening
        Try
            HideKeyboard()
            ' Re-evaluated each time the menu opens: refreshing lookup tables needs a current
            ' client-for-server process.
            tsmiOptionsRefreshLookupTables.Enabled = mCrntClientForServerProcess IsNot Nothing
        Catch ex As Exception
            ShowError("An excetpion occurred in mnuOptions_Popup", ex)
        Finally
        End Try
    End Sub
    Private Sub mnuView_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiView.DropDownOpening
        Try
            HideKeyboard()
            ' Snapping needs at least one open MDI child.
            tsmiViewSnap.Enabled = MdiChildren.Length > 0
        Catch ex As Exception
            ShowError("An exception occurred in mnuView_Popup", ex)
        Finally

        End Try
    End Sub

    Private Sub mnuConnectionsReConnect_Click(sender As Object, e As EventArgs) Handles tsmiConnectionsReConnect.Click
        HideKeyboard()
        ShowReconnect()
    End Sub
    Private Sub ShowReconnect()
        Try
            Call cUtils.UpdateLastUserActiveDateAndTime()
            GarreFenDlg.LogMessage("Menu Connections Reconnect")
            ' Returns early when a tunnel manager exists and is in any state other than
            ' Disconnected. A missing manager lets the reconnect go ahead.
            If TunnelMgr IsNot Nothing AndAlso TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Disconnected Then
                GarreFenDlg.LogMessage("TunnelMgr is not in disconnected state. Exiting")
                Return
            End If
            'Connection Manager:
            HideKeyboard()
            With mFrmConnect
                ' Prefills the dialog from the last connection. Unlike Manage, an OK result here
                ' always clones the chosen connection and connects, whether or not a user is
                ' signed in.
                .UserID = oConnLast.UserID
                .MyParent = Me
                .StartPosition = FormStartPosition.CenterParent
                .ActiveControl = .cboConnections
                .ShowDialog(Me)
                If .DialogResult = DialogResult.OK Then
                    mStartedSignOn = cUtils.GetDateTime.AddYears(1)
                    oConn = .Connection.Clone()
                    If Not ConnectToServer() Then
                        UserCancelledSignOn()
                    End If
                End If
                ' Uses the UserSignedIn property, whereas Manage passes the mUserSignedIn field.
                SetConnectedState(UserSignedIn)
            End With
        Catch ex As Exception
            ShowError("There was an error attempting to re-connect to the server", ex)
        Finally

        End Try
    End Sub


    Private Sub mnuOptionsRefreshLookup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOptionsRefreshLookupTables.Click
        GarreFenDlg.LogMessage("Menu Options Refresh Lookups")
        HideKeyboard()
        RefreshLookupTables()
    End Sub

    Private Sub mnuOptionsResetTypeAhead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOptionsResetTypeAhead.Click
        GarreFenDlg.LogMessage("Menu Options Reset Typeahead")
        HideKeyboard()
        ResetTypeAhead()
    End Sub

    Private Sub mnuOptionsLockSession_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOptionsLockSession.Click
        GarreFenDlg.LogMessage("User selected menu Option Lock Session")
        HideKeyboard()
        ' Passes False to LockSession for a lock the user asked for from the menu.
        LockSession(False)
    End Sub

    Private Sub mnuViewFullScreen_Click(sender As Object, e As EventArgs) Handles tsmiViewFullScreen.Click
        Try
            HideKeyboard()
            ToggleMax()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mnuViewFullScreen_Click.", ex)
        Finally

        End Try
    End Sub

    Private Sub mnuViewSnap_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiViewSnap.Click
        Try
            HideKeyboard()
            ' Passes the active MDI child, which Snap's enabling rule in mnuView_Popup expects to
            ' exist.
            FloatTelvaRenMDIChildForm(ActiveMdiChild)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mnuViewSnap_Click.", ex)
        Finally
        End Try
    End Sub

    Private Sub tsmiGetHelpWithZalvaLin_Click(sender As Object, e As EventArgs) Handles tsmiGetHelpWithDraderexSoftware.Click
        Try
            HideKeyboard()
            ' Opens the support page in the default browser, with the company and user ID appended
            ' as the tracking term. Any failure to start it is ignored. The busy cursor is
            ' restored in Finally either way.
            Me.Cursor = Cursors.AppStarting
            System.Diagnostics.Process.Start("http://docs.vendor.example/display/GS/Getting+Help%3A+Technical+Support?&utm_medium=HelpMenu&utm_term=" & oConn.Company & "+" & oConn.UserID)
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuHelpUsingDRADEREX_Click(sender As Object, e As EventArgs) Handles tsmiHelpUsingZalsaVioHelp.Click
        Try
            HideKeyboard()
            ' Same pattern for the client documentation page.
            Me.Cursor = Cursors.AppStarting
            System.Diagnostics.Process.Start("http://docs.vendor.example/display/GS/DRADEREX+Client+Software?utm_source=ZalsaVio&utm_medium=HelpMenu&utm_term=" & oConn.Company & "+" & oConn.UserID)
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ZalvaLinDocumentationWebsiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DraderexSoftwareDocumentationWebsiteToolStripMenuItem.Click
        Try
            HideKeyboard()
            ' Same pattern for the documentation dashboard.
            Me.Cursor = Cursors.AppStarting
            System.Diagnostics.Process.Start("http://docs.vendor.example/dashboard.action?utm_source=ZalsaVio&utm_medium=HelpMenu&utm_term=" & oConn.Company & "+" & oConn.UserID)
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub DRADEREXUserForumWebsiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DRADEREXUserForumWebsiteToolStripMenuItem.Click
        Try
            HideKeyboard()
            ' Same pattern for the user forum.
            Me.Cursor = Cursors.AppStarting
            System.Diagnostics.Process.Start("http://community.vendor.example/?utm_source=ZalsaVio&utm_medium=HelpMenu&utm_term=" & oConn.Company & "+" & oConn.UserID)
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub tsmiRevisionHistory_Click(sender As Object, e As EventArgs) Handles tsmiRevisionHistory.Click
        HideKeyboard()
        Dim tmpFilePath As String
        ' Prefers the first file name and falls back to the second. When neither exists, this
        ' shows an error and returns.
        If System.IO.File.Exists(appsPath.Directory & "\ZalsaVioRevisionHistory.pdf") Then
            tmpFilePath = appsPath.Directory & "\ZalsaVioRevisionHistory.pdf"
        ElseIf System.IO.File.Exists(appsPath.Directory & "\DRADEREX Client Revision History.pdf") Then
            tmpFilePath = appsPath.Directory & "\DRADEREX Client Revision History.pdf"
        Else
            ShowError("Client Error in mdiMain:tsmiRevisionHistory_Click", New Exception("The DRADEREX Client Revision History file could not be found! (ZalsaVioRevisionHistory.pdf)"))
            Exit Sub
        End If
        ' Reached only when one of the two file names was found.
        ShowPDFDoc(tmpFilePath)
    End Sub

    ''' <summary>
    ''' Opens the PDF in a new viewer shown as an MDI child of this window. No reference to the
    ''' viewer is kept here.
    ''' </summary>
    Private Sub ShowPDFDoc(strPdfDocName As String)
        HideKeyboard()
        Dim objPdfViewer = New PelveLix.PdfViewer
        objPdfViewer.MdiParent = Me
        objPdfViewer.OpenFile(strPdfDocName)
    End Sub
    Private Sub UpdateIconSize()
        HideKeyboard()
        ' Makes a square image size from cUtils.IconHeight, which ChangeFontSize sets. This only
        ' reflects a font change if it runs after that method.
        Dim newSize As New System.Drawing.Size(cUtils.IconHeight, cUtils.IconHeight)

        tsMain.ImageScalingSize = newSize
        MenuStrip1.ImageScalingSize = newSize
        tsUserDefined.ImageScalingSize = newSize
    End Sub
    Private Sub ChangeFontSize()
        Try
            ' All fonts come from the entry at cUtils.MenuFontIndex. The icon height is the font
            ' height rounded by CInt, so a height of 16.3 gives 16 pixels.
            Dim fontMainMenu = FontInfoList(cUtils.MenuFontIndex).RegFontNL
            tsUserDefined.Font = fontMainMenu
            cUtils.IconHeight = CInt(fontMainMenu.GetHeight)
            'Set all the menu items with new font info
            MainMenuStrip.Font = fontMainMenu
            ctxUserDefined.Font = fontMainMenu
            ctxMainMenu.Font = fontMainMenu
            ctxReportMenu.Font = fontMainMenu
            ctxHelpMenu.Font = fontMainMenu
            ctxInbox.Font = fontMainMenu

            LeftPaneTabControl.Font = fontMainMenu
            TabView.AppearancePage.Header.Font = fontMainMenu
            ' Hot-tracked tab headers use the bold variant of the same font, so they stand out
            ' from normal headers.
            TabView.AppearancePage.HeaderHotTracked.Font = FontInfoList(cUtils.MenuFontIndex).BoldFontNL
            Me.Font = fontMainMenu

            StatusBarMdiMain1.Font = fontMainMenu
            StatusBarMdiMain1.cmdStart.Font = fontMainMenu
            ' The splitter is one and a half character widths wide; a character width of 8 gives
            ' 12.
            Splitter1.MyWidth = CInt(FontInfoList(cUtils.MenuFontIndex).CharSizeL.Width * 1.5)

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ChangeFontSize", ex)
        Finally
        End Try

    End Sub

End Class

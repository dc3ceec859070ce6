' Handles the context menus of the menu tree, the user-defined toolbar and the tabbed document
' headers, plus the data-available callbacks of two communication channels. Tree actions first
' ping the tunnel and do nothing unless the connection is signed on; run requests go to
' SendMenuOptRequestToServer, with a leading "+" for another instance. Adding to favorites and
' adding to the toolbar both build a TreeNodeTag holding the menu option and its description.
' Favorites are then written to the MuClientOutPages and MuClientOutPageCmnds tables, while
' toolbar buttons go through the ToolBarMaint dialog and SaveUserDefinedToolbar. Tab header menu
' items carry the document control's Text in their Tag, and their handlers pass that text on as
' the menu option.
Imports SolvoVia.SolvoVia
Imports System.Runtime.InteropServices
Imports IMainInterface
Imports SoltaVel
Imports C1.Win.C1Command
Imports DevExpress.XtraBars.Docking2010.Views.Tabbed
Imports C1.Win.C1FlexGrid
Imports TelvaRen
Imports DalreLix
Imports DalraNex
Imports PelteRel
Imports Draderex.Utils


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region " Constants "

#End Region

#Region " Private Data "

    ' Used to differentiate between Key and Click event for a TreeView node.

#End Region

#Region " Public Objects "

#End Region

#Region " Private Tunnel Data "

#End Region

#Region " Classes "
    Partial Private Class draderexDocInfo
        ''' <summary>
        ''' Holds a tabbed-view DocumentGroup together with two integer positions, GroupIndex and
        ''' SeqNum.
        ''' </summary>
        Public Property Group As DocumentGroup
        Public Property GroupIndex As Integer
        Public Property SeqNum As Integer

    End Class
#End Region

#Region " Context Menu Event Handlers "

    ''' <summary>
    ''' Dispatches on the clicked item's Text, so each Case string must match a menu caption
    ''' exactly. The signed-on check runs first, which blocks even local actions such as Expand All
    ''' while the tunnel is down.
    ''' </summary>
    Private Sub ctxMainMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:ctmTreeView_Click")

            TestTunnelToSeeIfCanSendPing(False)
            If TunnelMgr.TunnelConnectionState <> TunnelManager.ConnectionState.SignedOn Then
                Return
            End If

            Dim mnuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            ' Set as soon as the connection check passes, before any branch runs, including Close
            ' and captions that match no Case.
            mTrapEnterKey = True

            Select Case mnuItem.Text

                Case "Expand All"
                    ' Hiding the tree while ExpandAll runs avoids a repaint for each node it
                    ' opens.
                    tvMenu.Visible = False
                    tvMenu.ExpandAll()
                    tvMenu.Visible = True

                Case "Collapse All"
                    tvMenu.CollapseAll()

                Case "Expand Only Open Modules"
                    tvMenu.CollapseAll()
                    Me.Cursor = Cursors.WaitCursor
                    ' The tree is collapsed first, so only the branches ExpandOnlyOpenMods opens
                    ' end up expanded.
                    Me.ExpandOnlyOpenMods(tvMenu.Nodes)
                    Me.Cursor = Cursors.Default

                Case "Search Tree"
                    Dim strSearchFor As String = InputBox("Enter text to search for:", "Search Tree")
                    ' InputBox returns an empty string on Cancel as well as on blank input, so
                    ' both leave without searching.
                    If strSearchFor.Length = 0 Then Exit Sub
                    System.Threading.Thread.Sleep(100)

                    searchingTree = True
                    tvMenu.Visible = False
                    Me.Cursor = Cursors.WaitCursor
                    ' Previous highlights are reset to the tree's own colours before the new text
                    ' is set up. The recursive search then fills mNumTreeViewNodesFound, which the
                    ' message below reports.
                    Me.ClearSearchedNodes(tvMenu.Nodes, tvMenu.BackColor, tvMenu.ForeColor)
                    Me.InitForSearchTreeNodes(strSearchFor)
                    Me.SearchTreeNodes(tvMenu.Nodes)
                    tvMenu.Visible = True
                    Me.Cursor = Cursors.Default
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Search for '" & strSearchFor & "' found " & mNumTreeViewNodesFound & " matches.", "Search Complete", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                Case "Clear Search"
                    searchingTree = True
                    Me.Cursor = Cursors.WaitCursor
                    tvMenu.Visible = False
                    Me.ClearSearchedNodes(tvMenu.Nodes, tvMenu.BackColor, tvMenu.ForeColor)
                    Me.Cursor = Cursors.Default
                    tvMenu.Visible = True

                Case "Add to Menu Toolbar"
                    ' Relies on mNodeSelected being the node last selected in the tree, with a
                    ' TreeNodeTag in its Tag.
                    AddToUserDefinedToolbar(CType(mNodeSelected.Tag, TreeNodeTag).MenuOption)

                Case "Add to Favorites"
                    AddMenuOptToFavorites(CType(mNodeSelected.Tag, TreeNodeTag).MenuOption)

                Case "Run"
                    Me.SendMenuOptRequestToServer(CType(mNodeSelected.Tag, TreeNodeTag).MenuOption)

                Case "Run as Multiple Instance"
                    ' The "+" prefix on the menu option asks the server for an additional instance
                    ' instead of reusing an open one.
                    Me.SendMenuOptRequestToServer("+" & CType(mNodeSelected.Tag, TreeNodeTag).MenuOption)

                ' Nothing is done here; the menu closes itself once the click has been handled.
                Case "Close"

            End Select

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ctxMainMenu_Click", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:ctmTreeView_Click")
        End Try
    End Sub

    Private Sub ctxFontSize_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim mi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            ' The clicked item's Tag must hold a value CInt can convert; it becomes the tree's
            ' font index.
            tvMenu.FontIndex = CInt(mi.Tag)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ctxFontSize_Click.", ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Makes sure the favorites pages exist, then lets the user pick or name a page in FileMaint.
    ''' Any new page names are saved, and the option is added to the chosen page unless that page
    ''' already has it. Finally the link is stored in MuClientOutPageCmnds and the favorites are
    ''' reloaded.
    ''' </summary>
    Private Sub AddMenuOptToFavorites(ByVal MenuOption As String)
        Dim oForm As New FileMaint
        Dim oPage As C1.Win.C1Command.C1OutPage
        Dim DoesExist As Boolean

        'Add Menu Option
        Dim oFavoritesPage As FavoritesPage
        Dim NewSortKey As Integer, NewOutPageGuid As String
        Dim NewTreeNode As draderexCommandLink

        Dim strText As String

        Try

            If mUserSignedIn AndAlso Not mOutLookPagesLoaded Then
                ' Create the Favorites and Files tab pages. 
                CreateEmptyFavoritesAndFilesTabPages()
            End If

            ' Only the currently selected favorites page is downloaded here, and only if it has
            ' not been downloaded yet and the tunnel is signed on.
            If AmsFavorites.SelectedPage.Controls.Count > 0 Then
                If TypeOf AmsFavorites.SelectedPage.Controls(0) Is FavoritesPage Then
                    oFavoritesPage = CType(AmsFavorites.SelectedPage.Controls(0), FavoritesPage)
                    ' Check connection to see if can Download Favorites
                    TestTunnelToSeeIfCanSendPing(False)
                    If Not oFavoritesPage.Downloaded AndAlso mUserSignedIn AndAlso TunnelMgr.TunnelConnectionState = TunnelManager.ConnectionState.SignedOn Then
                        oFavoritesPage.Command1 = C1Command1
                        oFavoritesPage.LoadFavoriteItemsIntoAFavoritesPage()
                    End If
                End If             ' if one page
            End If          ' something in page link

            ' The dialog's list offers every existing favorites page by its caption, with the
            ' first one preselected.
            For Each oPage In AmsFavorites.Pages
                oForm.AmsListBox1.Items.Add(oPage.Text)
            Next

            If oForm.AmsListBox1.Items.Count > 0 Then oForm.AmsListBox1.SelectedIndex = 0

            oForm.StartPosition = FormStartPosition.CenterParent

            oForm.AmsLabel1.Text = "Choose Page to copy Menu Option to"
            oForm.Label1.Text = "Favorite Pages"

            oForm.ShowDialog(Me)

            If oForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                ' See if the Page Exists
                'FYI - dictionary is zero based
                For index As Integer = 0 To oForm.newPages.Count - 1
                    ' A query with no matching row returns Nothing, so a page is only created for
                    ' names the user has not saved on the favorites tab before. User ID and page
                    ' text are passed through CleanSqlString because they are concatenated into
                    ' the SQL.
                    If oAcntDb.ExecuteScaler("SELECT OutPageID, OutPageIndex, OutPageText, TabPageIndex FROM " & _
                         "MuClientOutPages Where UserName = '" & cUtils.CleanSqlString(oConn.UserID.ToUpper) & "' and OutPageText = '" & cUtils.CleanSqlString(CStr(oForm.newPages(index))) & "' and TabPageIndex =" & _
                         FAVORITES_TAB_INDEX) Is Nothing Then
                        AddOutPageFavorites(CStr(oForm.newPages(index)))
                    End If
                Next

                ' Exiting the loop leaves oPage on the page whose caption equals the name chosen
                ' in the dialog.
                For Each oPage In AmsFavorites.Pages
                    If oPage.Text = oForm.PageName Then Exit For
                Next

                If TypeOf ((oPage).Controls(0)) Is FavoritesPage Then
                    oFavoritesPage = CType(oPage.Controls(0), FavoritesPage)
                    ' The duplicate check compares the menu option of every link already on that
                    ' page, not the display text.
                    For I As Integer = 0 To oFavoritesPage.CommandLinks.Count - 1
                        If CType(oFavoritesPage.CommandLinks(I), draderexCommandLink).TreeNodeTag.MenuOption = MenuOption Then
                            DoesExist = True
                            Exit For
                        End If
                    Next
                End If

                If DoesExist Then
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The Menu Option '" & MenuOption & "' for the selected item '" & FindMenuOptionModDescription(MenuOption) & "' already exists and won't be Copied/Moved.", "Menu Option Exists", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else

                    NewTreeNode = New draderexCommandLink
                    NewTreeNode.Command = C1Command1
                    NewTreeNode.TreeNodeTag = New TreeNodeTag
                    NewTreeNode.TreeNodeTag.MenuOption = MenuOption
                    NewTreeNode.TreeNodeTag.ModDescription = FindMenuOptionModDescription(MenuOption)
                    ' Link text is limited to the first 50 characters of the description. The
                    ' tooltip adds the option in parentheses, so description "Customer Invoices"
                    ' for option "AR.INV" shows "Customer Invoices (AR.INV)".
                    If NewTreeNode.TreeNodeTag.ModDescription.Length > 50 Then
                        strText = NewTreeNode.TreeNodeTag.ModDescription.Substring(0, 50)
                    Else
                        strText = NewTreeNode.TreeNodeTag.ModDescription
                    End If

                    NewTreeNode.Text = strText

                    NewTreeNode.ToolTipText = NewTreeNode.Text & " (" & NewTreeNode.TreeNodeTag.MenuOption & ")"
                    ' The link is only added when the page's first control is a C1ToolBar.
                    If Not oPage Is Nothing AndAlso oPage.Controls.Count > 0 AndAlso TypeOf oPage.Controls(0) Is C1.Win.C1Command.C1ToolBar Then
                        NewOutPageGuid = Guid.NewGuid().ToString()
                        Try
                            Try
                                ' If the maximum can't be cast to Integer, such as a NULL maximum
                                ' on a page with no commands, the key falls back to 1. The insert
                                ' stores NewSortKey + 1, so a page whose highest index is 4 gets
                                ' 5, and the fallback gives 2.
                                NewSortKey = CType(oAcntDb.ExecuteScaler("Select Max(MenuOptionIndex) from MuClientOutPageCmnds Where OutPageID='" & CType(oPage, outPage).OutPageGuid & "' and TabPageIndex=" & FAVORITES_TAB_INDEX), Integer)
                            Catch InvalidCastException As InvalidCastException
                                NewSortKey = 1
                            End Try

                            ' The link is added to the toolbar before the row is inserted. Any
                            ' failure in this block is rethrown as "Data access error." with the
                            ' original exception inside.
                            CType((oPage).Controls(0), C1.Win.C1Command.C1ToolBar).CommandLinks.Add(NewTreeNode)

                            ' OutPageIndex is taken from the page's TabIndex, and the row is tied
                            ' to its page through the page's OutPageGuid.
                            oAcntDb.ExecuteNonQuery("Insert Into MuClientOutPageCmnds(CommandText, OutPageIndex, MenuOption,ModDescription,MenuOptionIndex,TabPageIndex,OutPageId) " & _
                               " Values('" + cUtils.CleanSqlString(NewTreeNode.Text) + "'," + CStr(oPage.TabIndex) + ",'" + cUtils.CleanSqlString(NewTreeNode.TreeNodeTag.MenuOption) + "','" + cUtils.CleanSqlString(NewTreeNode.TreeNodeTag.ModDescription) + "'," & NewSortKey + 1 & "," & FAVORITES_TAB_INDEX & ",'" & CType(oPage, outPage).OutPageGuid & "')")

                            ' Check connection to see if can download Favorites
                            TestTunnelToSeeIfCanSendPing(False)
                            If TunnelMgr.TunnelConnectionState = TunnelManager.ConnectionState.SignedOn Then
                                ' Favorites are reloaded through the status bar only while the
                                ' tunnel is signed on.
                                StatusBarMdiMain1.SM.LoadFavorites()
                            End If
                        Catch ex As Exception
                            Throw New Exception("Data access error.", ex)
                        End Try
                    End If

                End If         'already exists
            End If
        Catch ex As Exception
            ShowError("An error occurred in AddMenuOptToFavorites", ex)
        Finally
            ' oForm is created at declaration, so it is closed and disposed on every path,
            ' including errors.
            If Not oForm Is Nothing Then
                oForm.Close()
                oForm.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Refuses once the toolbar holds 30 items. Otherwise it builds a button and passes it to
    ''' ToolBarMaint along with the toolbar, and saves only if the dialog returns OK and reports
    ''' changes.
    ''' </summary>
    Private Sub AddToUserDefinedToolbar(ByVal MenuOption As String)
        Dim NewButton As ToolStripButton
        Dim IDs() As String
        Dim tag As TreeNodeTag
        Dim frm As ToolBarMaint

        Try
            If tsUserDefined.Items.Count >= 30 Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "You can have a maximum of 30 User Defined Menu Buttons.", "Too many buttons!", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                NewButton = New ToolStripButton
                tag = New TreeNodeTag
                tag.MenuOption = MenuOption
                tag.ModDescription = FindMenuOptionModDescription(MenuOption)
                NewButton.Tag = tag
                NewButton.ToolTipText = tag.ModDescription
                ' Convert menu option into button text by taking the part to the right of the right-most dot.
                IDs = MenuOption.Split(New Char() {"."c})
                If IDs.Length > 0 Then
                    tag.ButtonText = IDs(IDs.Length - 1)
                    NewButton.Text = tag.ButtonText
                End If
                ' An ImageIndex of -1 leaves the new button without an image from the image list.
                NewButton.ImageIndex = -1
                frm = New ToolBarMaint
                frm.ButtonToAdd = NewButton
                frm.UdfToolbar = tsUserDefined
                If frm.ShowDialog = DialogResult.OK Then
                    If frm.IsDirty Then Me.SaveUserDefinedToolbar()
                End If
                frm.Dispose()
            End If                   ' checking for number of buttons
            ' Visibility is updated on both paths, so the toolbar shows whenever it has at least
            ' one item.
            tsUserDefined.Visible = tsUserDefined.Items.Count > 0
        Catch ex As Exception
            ShowError("An error occurred in AddToUserDefinedToolBar", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the maintenance dialog on the button that FindToolbarButton returns, which may be
    ''' Nothing, and saves when the dialog returns OK with changes.
    ''' </summary>
    Private Sub ctxUserDefined_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuitem As ToolStripMenuItem
        Dim frm As ToolBarMaint

        Try
            mnuitem = CType(sender, ToolStripMenuItem)
            Select Case mnuitem.Text
                Case "Maintain User Defined Toolbar"
                    frm = New ToolBarMaint
                    frm.CrntButton = tsUserDefined.FindToolbarButton()
                    frm.UdfToolbar = tsUserDefined
                    If frm.ShowDialog = DialogResult.OK Then
                        If frm.IsDirty Then Me.SaveUserDefinedToolbar()
                    End If
                    frm.Dispose()
                Case "Cancel"
            End Select
        Catch ex As Exception
            ShowError("An error occurred in ctxUserDefined_click", ex)
        End Try
    End Sub

    Private Sub ctxUserDefined_Popup(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim mnuItem As ToolStripMenuItem

        Try
            ' Looks the item up by its caption through Menus.GetToolStripMenuItemIndex, so
            ' renaming the caption breaks the lookup.
            mnuItem = CType(ctxUserDefined.Items.Item(Menus.GetToolStripMenuItemIndex(ctxUserDefined, "Maintain User Defined Toolbar")), ToolStripMenuItem)
            If mnuItem IsNot Nothing Then
                ' The assignment only runs when a button is found, so this handler can only set
                ' Enabled to True.
                If tsUserDefined.FindToolbarButton() IsNot Nothing Then mnuItem.Enabled = (tsUserDefined.FindToolbarButton() IsNot Nothing)
            End If

        Catch ex As Exception
            ShowError("An error occurred in ctxUserDefined_Popup", ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Adds custom items to the built-in tab header menu, but only when the click hit a document.
    ''' Each item is inserted at index 0, so they appear in reverse order: Start another instance,
    ''' Add to favorites, Add to user-defined toolbar, Find in menu tree, Full-screen, then the
    ''' built-in items.
    ''' </summary>
    Private Sub TabView_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.Views.PopupMenuShowingEventArgs) Handles TabView.PopupMenuShowing
        Dim item As DevExpress.Utils.Menu.DXMenuItem
        Dim tabdoc As Document
        Try

            If e.HitInfo.Document Is Nothing Then Return


            For Each dci As DevExpress.Utils.Menu.DXMenuItem In CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items
                ' Only the first item captioned "Float" is renamed to show its shortcut.
                If dci.Caption = "Float" Then
                    dci.Caption = "Snap out (Ctrl+Shift+L)"
                    Exit For
                End If
            Next

            tabdoc = CType(e.HitInfo.Document, DevExpress.XtraBars.Docking2010.Views.Tabbed.Document)

            item = New DevExpress.Utils.Menu.DXMenuItem("Full-screen (Ctrl+L)", New EventHandler(AddressOf TabViewPopMenu_FullScreen))
            ' Full-screen carries the hosted control itself, while the other items carry the
            ' control's Text.
            item.Tag = tabdoc.Control
            CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Insert(0, item)

            ' The items that treat the form's Text as a menu option are only offered for
            ' draderexFormBase controls.
            If TypeOf e.HitInfo.Document.Control Is draderexFormBase Then
                'Only show these menu options for mdichildforms not report viewer

                'Find in menu tree
                item = New DevExpress.Utils.Menu.DXMenuItem("Find in menu tree", New EventHandler(AddressOf TabViewPopMenu_FindinMenuTree))
                item.Tag = e.HitInfo.Document.Control.Text
                CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Insert(0, item)

                'Add to user-defined toolbar
                item = New DevExpress.Utils.Menu.DXMenuItem("Add to user-defined toolbar", New EventHandler(AddressOf TabViewPopMenu_AddToUserDefinedToobar))
                item.Tag = e.HitInfo.Document.Control.Text
                CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Insert(0, item)

                'Add to favorites
                item = New DevExpress.Utils.Menu.DXMenuItem("Add to favorites", New EventHandler(AddressOf TabViewPopMenu_AddToFavorites))
                item.Tag = e.HitInfo.Document.Control.Text
                CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Insert(0, item)

                'Start another instance
                item = New DevExpress.Utils.Menu.DXMenuItem("Start another instance", New EventHandler(AddressOf TabViewPopMenu_StartAnotherInstance))
                item.Tag = e.HitInfo.Document.Control.Text
                CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Insert(0, item)
            End If
        Catch ex As Exception
            ShowError("An error occurred in TabView_PopupMenuShowing", ex)
        End Try
    End Sub

    Private Sub TabViewPopMenu_StartAnotherInstance(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Button As DevExpress.Utils.Menu.DXMenuItem
        Button = DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        ' Same "+" prefix as the tree's Run as Multiple Instance, applied to the tab's form text.
        SendMenuOptRequestToServer("+" & Button.Tag)
    End Sub

    Private Sub TabViewPopMenu_AddToFavorites(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Button As DevExpress.Utils.Menu.DXMenuItem
        Button = DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        ' The form text stored in the Tag when the menu was built is used as the menu option.
        AddMenuOptToFavorites(Button.Tag)
    End Sub

    Private Sub TabViewPopMenu_AddToUserDefinedToobar(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Button As DevExpress.Utils.Menu.DXMenuItem
        Button = DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        Me.AddToUserDefinedToolbar(Button.Tag)
    End Sub
    Private Sub TabViewPopMenu_FindinMenuTree(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Button As DevExpress.Utils.Menu.DXMenuItem
        Button = DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        Me.FindinMenuTree(Button.Tag)
    End Sub
    Private Sub TabViewPopMenu_FullScreen(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Button As DevExpress.Utils.Menu.DXMenuItem
        Button = DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        Me.FullScreenTheForm(Button.Tag)
    End Sub

    ''' <summary>
    ''' Reads delivery data unless the application is closing. While sign-on is pending, the sign-on
    ''' start time is restamped on every arrival, so timing measured from mStartedSignOn restarts
    ''' whenever data comes in.
    ''' </summary>
    Private Sub oDeliveryComm_DataAvailable()

        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:oDeliveryComm_DataAvailable")

            If Not mApplicationIsClosingDown Then ReadDeliveryBytes()

            If mWaitingForSignOn Then
                mStartedSignOn = cUtils.GetDateTime
            End If
        Catch ex As System.Exception
            ShowError("Error in mdiMain:oDeliveryComm:DataAvailable", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:oDeliveryComm_DataAvailable")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the delivery channel, this reads incoming bytes without checking whether the
    ''' application is closing.
    ''' </summary>
    Private Sub ODraderexComm_DataAvailable()

        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:oDraderexComm_DataAvailable")

            Me.ReadBytes()

        Catch ex As System.Exception
            ShowError("Error in mdiMain:MenuChannel_DataAvailable", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:MenuChannel_DataAvailable")
        End Try
    End Sub

End Class

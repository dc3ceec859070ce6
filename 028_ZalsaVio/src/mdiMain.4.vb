' Manages the main window's left pane and its menu tree: it finds menu options in the tree,
' highlights them, and opens the option chosen by Enter or double-click. Nodes are matched on the
' MenuOption of their TreeNodeTag. Results pass through shared fields rather than return values:
' mCrntNode holds the node last highlighted, mFoundMenuOpt stops FindNode once it matches,
' nodeText carries the result of GetNodeTextUsingMenuOpt, and nodeExists carries the result of
' IsNodeInAmsMenu. Order matters in two places. HighlightMenuOptNode must run before
' HighlightParentNode, which starts from the mCrntNode it set. mFoundMenuOpt must be cleared
' before FindNode runs, as IsMenuOptionInMenuTree does.
Imports DalraNex.ClientForServerProcess
Imports Draderex.Utils
Imports Draderex.Utils.cUtils
Imports DevExpress.Utils.Menu
Imports System.Drawing
Imports C1.Win.C1Command

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    'Variables used to initially find a TreeNode by searching TreeView Nodes

    Private WithEvents AmsMenu As SoltaVel.draderexOutlookBar

    ''' <summary>
    ''' Both settable properties simply wrap their backing fields, with no validation or side
    ''' effects.
    ''' </summary>
    Public Property ScreenMode() As amsScreenMode
        Get
            Return mScreenMode
        End Get
        Set(ByVal value As amsScreenMode)
            mScreenMode = value
        End Set
    End Property
    Public Property RunScreensFullScreen() As Boolean
        Get
            Return mRunScreensFullScreen
        End Get
        Set(ByVal Value As Boolean)
            mRunScreensFullScreen = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposed without a setter, so outside code can read the stored width and height but cannot
    ''' change them.
    ''' </summary>
    Public ReadOnly Property ScreenResWidth() As Integer
        Get
            Return mScreenResWidth
        End Get
    End Property
    Public ReadOnly Property ScreenResHeight() As Integer
        Get
            Return mScreenResHeight
        End Get
    End Property

    Private Sub LeftPaneTabControl_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LeftPaneTabControl.MouseWheel
        ' The wheel event is forwarded only while the Favorites tab (FAVORITES_TAB_INDEX) is selected.
        If Me.LeftPaneTabControl.SelectedIndex = FAVORITES_TAB_INDEX Then AmsFavorites.FavoritesPage_MouseWheel(sender, e)
    End Sub
    Private Sub tbcMenus_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeftPaneTabControl.VisibleChanged
        ' The toolbar button is looked up by its "TreeView" key each time. The cast assumes that
        ' entry is a ToolStripButton.
        Dim treeViewButton As ToolStripButton = CType(Me.tsMain.Items(GetButtonIndex("TreeView")), ToolStripButton)
        ' The toolbar button and the View menu item are kept in step, so both always show the same
        ' icon and checked state as the pane's visibility.
        If Me.LeftPaneTabControl.Visible Then
            treeViewButton.Image = Draderex.Utils.My.Resources.Icons.menu_tree_opt3_close
            treeViewButton.ToolTipText = "Hide left pane (Ctrl-Q)"
            treeViewButton.Checked = True
            Me.tsmiViewMenus.Image = Draderex.Utils.My.Resources.Icons.menu_tree_opt3_close
            Me.tsmiViewMenus.Checked = True
            Me.LeftPaneTabControl.Focus()
            ' Focus moves to the tree only when a current node exists, so that reopening the pane
            ' restores the selection last highlighted.
            If mCrntNode IsNot Nothing Then
                Me.tvMenu.Focus()
                Me.tvMenu.SelectedNode = mCrntNode
            End If
        Else
            treeViewButton.Image = Draderex.Utils.My.Resources.Icons.menu_tree_opt3_open
            treeViewButton.ToolTipText = "Show left pane (Ctrl-Q)"
            treeViewButton.Checked = False
            Me.tsmiViewMenus.Image = Draderex.Utils.My.Resources.Icons.menu_tree_opt3_open
            Me.tsmiViewMenus.Checked = False
        End If
    End Sub
    Public Sub FindinMenuTree(mnuOption As String)
        Try
            ' Showing a hidden pane raises VisibleChanged, which reselects the mCrntNode of before the
            ' search; the pane already showing (as it is for the Files tab) raises nothing. The MENU_TAB_INDEX tab is
            ' the menu tree the highlighting works on.
            Me.LeftPaneTabControl.Visible = True
            Me.LeftPaneTabControl.SelectedIndex = MENU_TAB_INDEX
            ' The tree mode needs the recursive pass plus a category walk, while the flat menu has
            ' only top-level nodes to recolor.
            If mFlatMenu = False Then
                HighlightMenuOptNode(Me.tvMenu.Nodes, mnuOption)
                HighlightParentNode()
                ' The tree then selects the node found, as VisibleChanged does for mCrntNode.
                If mCrntNode IsNot Nothing Then Me.tvMenu.SelectedNode = mCrntNode
            Else
                HighlightFlatMenuNodes(mnuOption)
            End If
        Catch ex As Exception
            ShowError("An error occurred in FindInMenuTree", ex)
        Finally

        End Try

    End Sub
    Private Sub FindNode(ByVal menuOpt As String, ByVal nodes As TreeNodeCollection)
        Try
            ' A null collection or option, or an application that is shutting down, ends the
            ' search with mFoundMenuOpt unchanged.
            If mApplicationIsClosingDown = True OrElse nodes Is Nothing OrElse menuOpt Is Nothing Then Exit Try
            For Each node In nodes 'First, handle the children
                Dim nd As TreeNode = node
                Dim tNode As TreeNodeTag
                If nd.Tag IsNot Nothing Then
                    tNode = CType(nd.Tag, TreeNodeTag)

                    If tNode.MenuOption IsNot Nothing Then
                        ' On a match, the node is recolored white on blue, made current and
                        ' selected, and expanded. Children hidden below the fold are then scrolled
                        ' into view without moving the tree sideways.
                        If tNode.MenuOption = menuOpt Then
                            node.ForeColor = Color.White
                            node.BackColor = Color.Blue
                            mCrntNode = node
                            Me.tvMenu.SelectedNode = node
                            Me.tvMenu.SelectedNode.Expand() 'Make sure to Expand Node so this Node's children can be made visible
                            For Each childNode As TreeNode In Me.tvMenu.SelectedNode.Nodes 'Make sure children of this Node are visible, will not scroll left
                                If childNode.IsVisible = False Then
                                    Me.tvMenu.EnsureVisibleWithoutRightScrolling(childNode)
                                End If
                            Next
                            ' Setting the flag lets the callers further up the recursion stop.
                            ' Exit Try ends only this level's loop.
                            mFoundMenuOpt = True
                            If tNode.ModDescription IsNot Nothing Then
                                mMenuOptDescription = tNode.ModDescription
                            End If
                            Exit Try
                        End If
                    End If
                End If
                ' The check comes before descending, so once any call has matched, no further
                ' subtrees are searched.
                If mFoundMenuOpt = True Then Exit Try
                FindNode(menuOpt, nd.Nodes)
                nd = Nothing
            Next node
        Catch ex As Exception
            ShowError("An error occurred in FindNode", ex)
        End Try
    End Sub
    Private Sub HighlightParentNode()
        Try
            If mFlatMenu = True Then Exit Try
            ' Only a node with no descendants at any depth gets its category highlighted.
            ' Afterwards mCrntNode points at that category, not at the option. If the walk reaches
            ' the root without a match, mCrntMenuNode is left empty and mCrntNode stays on the option.
            If mCrntNode IsNot Nothing AndAlso mCrntNode.GetNodeCount(True) = 0 Then
                Dim tNode As TreeNodeTag
                Dim aChar As Char

                Dim parentNode = mCrntNode.Parent
                mCrntMenuNode = Nothing

                While parentNode IsNot Nothing
                    tNode = parentNode.Tag
                    If tNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(tNode.MenuOption) Then
                        aChar = Convert.ToChar(tNode.MenuOption.Substring(tNode.MenuOption.Length - 1, 1))

                        If Asc(aChar) > 90 Then 'Its a subordinate/ignore
                            parentNode = parentNode.Parent
                        Else
                            mCrntMenuNode = parentNode
                            Exit While
                        End If
                    Else
                        mCrntMenuNode = parentNode
                        Exit While
                    End If
                End While
                If mCrntMenuNode IsNot Nothing Then
                    mCrntNode = mCrntMenuNode
                    mCrntNode.ForeColor = menuParentNodeForeColor
                    mCrntNode.BackColor = menuParentNodeBackColor
                End If
            End If
        Catch ex As Exception
            ShowError("An error occurred in HighlightParentNode", ex)
        Finally

        End Try
    End Sub
    'Used to dynamically add the outlookControls and C1OutPages to the MDI Parent form.
    Private Sub AddOutlookBarControls()
        Try
            ' Each tab page hosts one outlook bar, which in turn hosts its pages. The Favorites
            ' page also hosts a toolbar, and the Files bar holds both the Inbox and Deleted pages.
            Me.tpMenu.Controls.Add(Me.AmsMenu)
            Me.tpFavorites.Controls.Add(Me.AmsFavorites)
            Me.tpFiles.Controls.Add(Me.AmsFiles)
            Me.AmsMenu.Controls.Add(Me.C1OutPageMenu)
            Me.AmsFavorites.Controls.Add(Me.C1OutPageFavorites)
            Me.C1OutPageFavorites.Controls.Add(Me.C1ToolBar2)
            Me.AmsFiles.Controls.Add(Me.C1OutPageInbox)
            Me.AmsFiles.Controls.Add(Me.C1OutPageDeleted)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AddOutlookBarControls.", ex)
        End Try
    End Sub
    Private Sub HighlightFlatMenuNodes(MenuOption As String)
        Try
            Dim tNode As TreeNodeTag
            Dim nd As TreeNode
            ' The whole tree's colors are reset first, so only nodes recolored below differ from
            ' the environment's defaults.
            If Me.oEnv Is Nothing = False Then
                Me.tvMenu.ForeColor = Me.oEnv.TreeForeColor
                Me.tvMenu.BackColor = Me.oEnv.TreeBackColor
            End If
            ' Only top-level nodes are visited, because in flat mode every option sits at the
            ' root.
            For Each flatNode As TreeNode In Me.tvMenu.Nodes 'First, handle the children
                nd = flatNode
                ' Nodes already painted with the search color are left alone, so search hits
                ' survive this recoloring.
                If nd.BackColor.Name <> searchNodeBackColor.Name Then
                    If nd.Tag IsNot Nothing Then
                        tNode = CType(nd.Tag, TreeNodeTag)
                        ' With no option given, nodes keep their current colors, because neither
                        ' branch below runs.
                        If MenuOption IsNot Nothing Then
                            If tNode.MenuOption = MenuOption Then
                                If nd.IsVisible = False Then
                                    Me.tvMenu.EnsureVisibleWithoutRightScrolling(nd)
                                End If
                                nd.BackColor = loadedMenuOptNodeBackColor
                                nd.ForeColor = loadedMenuOptNodeForeColor
                                Me.tvMenu.SelectedNode = flatNode
                            Else
                                Dim found As Boolean
                                ' A node that is not the requested option but matches an entry in
                                ' mcolClientForServerProcesss gets the parent-node colors.
                                ' Otherwise it is reset to the tree defaults, or to gray text when
                                ' disabled.
                                For Each prcs As DalraNex.ClientForServerProcess In mcolClientForServerProcesss
                                    found = False
                                    If prcs.MenuOption = tNode.MenuOption Then
                                        nd.BackColor = menuParentNodeBackColor
                                        nd.ForeColor = menuParentNodeForeColor
                                        found = True
                                        Exit For
                                    End If
                                Next
                                If Not found Then
                                    nd.BackColor = oEnv.TreeBackColor
                                    If tNode.NodeDisabled Then
                                        nd.ForeColor = SystemColors.GrayText
                                    Else
                                        nd.ForeColor = oEnv.TreeForeColor
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next flatNode
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in HighlightFlatMenuNodes.", ex)
        End Try
    End Sub
    Private Sub HighlightMenuOptNode(ByVal nodes As TreeNodeCollection, Optional ByVal MenuOpt As String = Nothing)
        Try
            Dim nd As TreeNode
            ' Without environment colors there is nothing to reset to, so no node is touched.
            If Me.oEnv Is Nothing Then Exit Try
            For Each node In nodes 'First, handle the children
                nd = node
                ' A search-colored node keeps its colors, and its whole subtree is skipped too,
                ' since the recursive call sits inside this test.
                If nd.BackColor.Name <> searchNodeBackColor.Name Then
                    If nd.Tag IsNot Nothing Then
                        Dim tNode As TreeNodeTag = CType(nd.Tag, TreeNodeTag)
                        If MenuOpt IsNot Nothing Then
                            If tNode.MenuOption = MenuOpt Then
                                If nd.IsVisible = False Then
                                    Me.tvMenu.EnsureVisibleWithoutRightScrolling(node)
                                End If
                                nd.BackColor = loadedMenuOptNodeBackColor
                                ' A disabled match still gets the loaded back color but gray text.
                                ' It does not become mCrntNode, so HighlightParentNode will not
                                ' climb from it.
                                If tNode.NodeDisabled Then
                                    nd.ForeColor = SystemColors.GrayText
                                Else
                                    mCrntNode = node
                                    nd.ForeColor = loadedMenuOptNodeForeColor
                                End If
                            Else
                                nd.BackColor = Me.oEnv.TreeBackColor
                                If tNode.NodeDisabled Then
                                    nd.ForeColor = SystemColors.GrayText
                                Else
                                    nd.ForeColor = Me.oEnv.TreeForeColor
                                End If
                            End If
                        Else
                            nd.BackColor = Me.oEnv.TreeBackColor
                            If tNode.NodeDisabled Then
                                nd.ForeColor = SystemColors.GrayText
                            Else
                                nd.ForeColor = Me.oEnv.TreeForeColor
                            End If
                        End If
                    End If
                    HighlightMenuOptNode(nd.Nodes, MenuOpt)
                End If
            Next node
        Catch ex As Exception
            ShowError("Client Error in mdiMain:HighlightLoadedModsNode", ex)
        Finally

        End Try
    End Sub
    'Given MenuOption find then return NodeText
    Public Function GetNodeTextUsingMenuOpt(ByVal nodes As TreeNodeCollection, ByVal MenuOpt As String) As String
        Try
            ' The nested calls below ignore the return value. The shared field is what carries a
            ' match back up.
            nodeText = Nothing
            For Each node In nodes
                If node.Tag IsNot Nothing Then
                    Dim tNode As TreeNodeTag
                    tNode = node.Tag
                    ' The result lives in the nodeText field, which each call clears first, and
                    ' nested calls run only while nothing has been found. Exit For stops only
                    ' this level.
                    If tNode.MenuOption = MenuOpt Then
                        nodeText = node.Text
                        Exit For
                    End If
                End If
                If nodeText Is Nothing Then GetNodeTextUsingMenuOpt(node.Nodes, MenuOpt)
            Next
            Return nodeText

        Catch ex As Exception
            ShowError("Client Error in mdiMain:GetNodeTextUsingMenuOpt", ex)
        Finally
        End Try
        ' Reached only after an exception, so any error yields Nothing instead of a partial
        ' result.
        Return Nothing
    End Function
    Private Sub ExpandNodesParents(ByVal node As TreeNode)
        Try
            If traceApp = True Then GarreFenDlg.LogMessage("In mdiMain:ExpandNodesParents")
            ' The given node and every ancestor get expanded. For C under B under A, the loop
            ' expands C and then B, and the line after it expands A, the root.
            While node.Parent IsNot Nothing
                node.Expand()
                node = node.Parent
            End While
            node.Expand()
        Catch ex As Exception
            ShowError("Client Error in mdiMain:ExpandNodesParents", ex)
        Finally
            If traceApp = True Then GarreFenDlg.LogMessage("Leave mdiMain:ExpandNodesParents")
        End Try
    End Sub
    Private Sub tvMenu_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvMenu.BeforeSelect
        Try
            ' A fresh selection clears the invalid flag that ProcessTreeNode may have set for the
            ' node left behind.
            mNodeSelected = e.Node
            mInvalidMenuOption = False
        Catch ex As Exception
            ShowError("An error occurred in tvMenu_BeforeSelect", ex)
        End Try
    End Sub
    Private Sub IsNodeInAmsMenu(ByVal pNodeSelected As TreeNode, ByVal nodes As TreeNodeCollection)
        Try
            If traceApp = True Then GarreFenDlg.LogMessage("In mdiMain:IsNodeInAmsMenu")
            Me.Cursor = Cursors.WaitCursor
            ' Only True is ever written to nodeExists, so the caller must clear it first. Exit For
            ' stops only the level that found the node.
            For Each node As TreeNode In nodes
                If node Is pNodeSelected Then
                    nodeExists = True
                    Exit For
                Else
                    IsNodeInAmsMenu(pNodeSelected, node.Nodes)
                End If
            Next
        Catch ex As Exception
            ShowError("Client Error in mdiMain:IsNodeInAmsMenu", ex)
        Finally
            If traceApp = True Then GarreFenDlg.LogMessage("Leave mdiMain:IsNodeInAmsMenu")
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub tvMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvMenu.Click
        UpdateLastUserActiveDateAndTime()
        ' Any click turns off label editing, so node text cannot be renamed in place after a
        ' click.
        Me.tvMenu.LabelEdit = False 'Disable menu editing
    End Sub
    Private Sub tvMenu_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvMenu.ItemDrag
        'Set the drag node and initiate the DragDrop
        Try
            Dim dragnode As TreeNode = CType(e.Item, TreeNode)
            ' Root nodes cannot be dragged. For any other node, the tree item itself is passed to
            ' DoDragDrop as the drag data.
            If dragnode.Parent Is Nothing Then Exit Try

            Dim data As New DataObject()
            data.SetData("TreeNode", dragnode)
            Me.tvMenu.DoDragDrop(e.Item, DragDropEffects.All)

        Catch ex As Exception
            ShowError("An error occurred in tvMenu_ItemDrag", ex)
        Finally

        End Try
    End Sub
    Private Sub tvMenu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvMenu.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            ' copyMode stays set only while Ctrl is held, and the KeyUp handler clears it on
            ' release.
            Me.copyMode = True
        End If
    End Sub
    Private Sub tvMenu_KeyUp(sender As Object, e As KeyEventArgs) Handles tvMenu.KeyUp
        Try
            If e.KeyCode = Keys.ControlKey Then 'Finished the object copy
                Me.copyMode = False
            End If
            ' The checks run in order. The key-up that ends a tree search is swallowed, then a
            ' trapped Enter is swallowed, and only then does a plain Enter open the selected node.
            If searchingTree = True Then
                searchingTree = False   'Reset
                Exit Try
            ElseIf mTrapEnterKey Then
                mTrapEnterKey = False
                Exit Try
            ElseIf e.KeyCode = Keys.Return Then
                ' Enter on a node already found invalid clears the flag instead of retrying, so
                ' the next Enter tries the node again.
                If mInvalidMenuOption = False Then
                    ProcessTreeNode(tvMenu)
                    Me.Focus()
                Else
                    mInvalidMenuOption = False
                End If
                Exit Try
            End If
        Catch ex As Exception
            ShowError("An error occurred in tvMenu_KeyUp", ex)
        Finally

        End Try
    End Sub
    'Handle Drag and Drop and any changes through Mouse for node
    Private Sub tvMenu_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvMenu.MouseUp
        ' Clearing the flag on mouse-up lets ProcessTreeNode, which exits while a drag is in
        ' progress, act on later clicks.
        dragDropOperation = False
        mouseLastArgs = e

    End Sub
    Private Sub tvReports_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        mouseLastArgs = e
    End Sub
    Private Sub tvMenu_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvMenu.NodeMouseDoubleClick
        ProcessTreeNode(tvMenu)
    End Sub
    Private Sub tvMenu_MouseWheel(sender As Object, e As MouseEventArgs) Handles tvMenu.MouseWheel
        Try
            ' Ctrl+wheel changes the tree's font index, clamped to the GridFontList range. Rolling
            ' toward the user moves up the list, and rolling away moves down. With 5 fonts the
            ' index stays between 0 and 4.
            If My.Computer.Keyboard.CtrlKeyDown Then
                If e.Delta < 0 Then 'Mouse scroll wheel rotating down/towards user
                    If Me.tvMenu.FontIndex < (Common.GridFontList.Count - 1) Then
                        Me.tvMenu.FontIndex += 1
                    End If
                Else
                    If Me.tvMenu.FontIndex > 0 Then
                        Me.tvMenu.FontIndex -= 1
                    End If
                End If
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:tvMenu_MouseWheel", ex)
        Finally

        End Try
    End Sub
    Private Sub ProcessTreeNode(ByVal treeviewCtl As TreeView)
        Dim tNode As TreeNodeTag
        Dim strName As String

        Try
            If traceApp = True Then GarreFenDlg.LogMessage("In mdiMain:ProcessTreeNode")
            Me.Cursor = Cursors.WaitCursor

            Dim treeNodeSelected As TreeNode = treeviewCtl.SelectedNode
            ' With no selection, the cursor is restored here as well as in Finally, and nothing
            ' else happens.
            If treeNodeSelected Is Nothing Then
                Me.Cursor = Cursors.Default
                Exit Try
            End If

            strName = treeviewCtl.Name
            ' Only the menu tree launches options. Any other tree view passed in just toggles the
            ' wait cursor.
            If strName = tvMenu.Name Then
                mRunFromCommandLine = False
                If dragDropOperation Then Exit Try
                StatusBarMdiMain1.cboCommandBar.Text = ""
                If treeNodeSelected.Tag IsNot Nothing AndAlso TypeOf treeNodeSelected.Tag Is TreeNodeTag Then
                    tNode = DirectCast(treeNodeSelected.Tag, TreeNodeTag)
                    ' A missing, empty or disabled option marks the selection invalid, so the
                    ' KeyUp handler swallows the next Enter.
                    If tNode.MenuOption Is Nothing OrElse (tNode.MenuOption.Length = 0 OrElse tNode.NodeDisabled = True) Then
                        mInvalidMenuOption = True
                        Exit Try
                    End If
                    ' Only dotted options such as "AcctMgmt.F10.A" are launched. Undotted
                    ' categories are accepted silently but open nothing.
                    If tNode.MenuOption.IndexOf(".") > -1 Then 'A Menu Option was selected. 
                        ' Branch point nodes must be Menu Options, examples: AcctMgmt.F Or AcctMgmt.F10.A
                        '1) Exclude Menu Categories           Like AccountMgmt (unless passed in as a command line param).
                        '2) Exclude Menu SubOrdinates        Like ApplResource
                        '   Those get processed when the sub Menu Category node or parent node is clicked!
                        If tNode.NodeDisabled Then
                            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "This Menu Option '" & tNode.MenuOption & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        Else
                            ' A server request is sent only when IsMenuOptionLoaded_BringItForward
                            ' returns False for the option.
                            If IsMenuOptionLoaded_BringItForward(tNode.MenuOption) = False Then
                                SendMenuOptRequestToServer(tNode.MenuOption)
                            End If
                        End If
                    End If
                Else
                    mInvalidMenuOption = True
                    Exit Try
                End If
            End If

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ProcessTreeNode", ex)
        Finally
            If traceApp = True Then GarreFenDlg.LogMessage("Leave mdiMain:ProcessTreeNode")
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub tvMenu_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvMenu.NodeMouseClick
        mNodeSelected = e.Node
    End Sub
    Private Sub tvMenu_NodeMouseHover(sender As Object, e As TreeNodeMouseHoverEventArgs) Handles tvMenu.NodeMouseHover
        Dim g As Graphics
        Try
            ' The text is measured with the form's Graphics in the tree's font. The Finally block
            ' disposes that Graphics whether or not measuring failed.
            g = Me.CreateGraphics()
            Dim size As SizeF = g.MeasureString(e.Node.Text, tvMenu.Font)
            ' A tooltip appears only if the text runs under the scrollbar. For example, with a
            ' left edge of 40, a width of 200, a tree 250 wide and a 17 pixel scrollbar, 240 >
            ' 233, so the full text becomes the tooltip.
            If e.Node.Bounds.Left + size.Width > (tvMenu.Width - SystemInformation.VerticalScrollBarWidth) Then
                e.Node.ToolTipText = e.Node.Text
            Else
                e.Node.ToolTipText = ""
            End If
        Catch ex As Exception
            ShowError("An exception occurred in tvMenu_NodeMouseOver", ex)
        Finally
            If g IsNot Nothing Then g.Dispose()
        End Try
    End Sub
    'Check to see if the menuoption exists in the menu tree
    Private Function IsMenuOptionInMenuTree(ByVal MenuOption As String) As Boolean
        Try
            ' The flag must be cleared here because FindNode only ever sets it. The search also
            ' highlights, selects and expands the node it finds, and sets mCrntNode.
            mFoundMenuOpt = False
            FindNode(MenuOption, Me.tvMenu.Nodes)
            ' If FindNode throws, the error is shown and the function falls off its end, returning
            ' False.
            Return mFoundMenuOpt

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in IsMenuOptionInMenuTree.", ex)
        Finally

        End Try
    End Function
    'Called when dialed in on Mobile and complete Name of Account Management screen
    Private Sub InitForSearchTreeNodes(ByVal searchStr As String)
        ' Break apart argument into array of parameters            
        mStrTreeSeachArgs = searchStr.Trim(" "c).ToUpper.Split(" "c)
        ' The search state is reset before a new search. Splitting on single spaces keeps empty
        ' entries, so " acct  mgmt " becomes {"ACCT", "", "MGMT"}.
        mbTreeViewNodeFound = False
        mStrTreeViewNodeFoundMenuOpt = ""
        mNumTreeViewNodesFound = 0
    End Sub

End Class

' Provides the right-click menu for links on a favorites page. It builds fixed entries plus a Font
' Size submenu, adjusts which entries apply each time it opens, and on a click edits the page's
' command links and writes each change to the MuClientOutPageCmnds table. Every link action works
' on cl, which must be set before the menu opens and is cleared after each click. The host
' supplies two delegates, one to create a favorites page by name and one to locate a menu option
' in the tree, and it can listen to UpdateStartMenuFavorites. The chosen font size is kept in the
' shared FavoritesPage.FavoritesContainer.FontIndex.
Imports System.ComponentModel
Imports Draderex.Utils
Imports DevExpress.XtraEditors
Imports C1.Win.C1Command
Imports ZalsaVio.FavoritesPage

''' <summary>
''' Item positions matter: the Opening handler addresses entries by index 0 to 12, so adding or
''' reordering items in New requires changing those indices too.
''' </summary>
Public Class ctxToolBar
    Inherits ContextMenuStrip
    ''' <summary>
    ''' Raised after a rename, a confirmed delete, and an OK in the Copy/Move dialog; it carries no
    ''' arguments, so handlers must reread the favorites themselves.
    ''' </summary>
    Public Event UpdateStartMenuFavorites()

    Public Delegate Sub AddOutPageFavoritesDelegate(ByVal PageName As String)
    Public Delegate Sub FindInMenuTreeDelegate(ByVal menuOption As String)

    ''' <summary>
    ''' Called by Find in Menu Tree with the link's MenuOption; if it was never set, the call throws
    ''' and the click handler's Catch shows the error.
    ''' </summary>
    Private mFindInMenuTree As FindInMenuTreeDelegate
    ''' <summary>
    ''' Called once for each new page name from the Copy/Move dialog that doesn't already exist as a
    ''' tab; if it is unset, it fails the same way.
    ''' </summary>
    Private mAddOutPageFavorites As AddOutPageFavoritesDelegate

    Public Property FindInMenuTree() As FindInMenuTreeDelegate
        Get
            Return mFindInMenuTree
        End Get
        Set(ByVal Value As FindInMenuTreeDelegate)
            mFindInMenuTree = Value
        End Set
    End Property

    Public Property AddOutPageFavorites() As AddOutPageFavoritesDelegate
        Get
            Return mAddOutPageFavorites
        End Get
        Set(ByVal Value As AddOutPageFavoritesDelegate)
            mAddOutPageFavorites = Value
        End Set
    End Property


    ''' <summary>
    ''' The menu font is taken from FontInfoList at cUtils.MenuFontIndex, falling back to 10pt Arial
    ''' when that list is empty.
    ''' </summary>
    Sub New()

        With Me
            'set font size
            If Common.FontInfoList.Count = 0 Then
                .Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
            Else
                .Font = Common.FontInfoList.Item(cUtils.MenuFontIndex).RegFontNL
            End If

        End With


        With Me.Items
            .Add(New ToolStripMenuItem("Rename", Nothing, AddressOf ctxToolBar_Click))
            .Add(New ToolStripMenuItem("Delete", Nothing, AddressOf ctxToolBar_Click))
            .Add(New ToolStripMenuItem("Copy to Page", Nothing, AddressOf ctxToolBar_Click))
            .Add(New ToolStripMenuItem("Move to Page", Nothing, AddressOf ctxToolBar_Click))
            .Add(New ToolStripMenuItem("Re-Order", Nothing, AddressOf ctxToolBar_Click))
            .Add(New ToolStripSeparator)
            .Add(New ToolStripMenuItem("Move Up", Nothing, AddressOf ctxToolBar_Click))
            .Add(New ToolStripMenuItem("Move Down", Nothing, AddressOf ctxToolBar_Click))
            .Add(New ToolStripSeparator)
            .Add(New ToolStripMenuItem("Properties", Nothing, AddressOf ctxToolBar_Click))
            .Add(New ToolStripSeparator)
            .Add(New ToolStripMenuItem("Find in Menu Tree", Nothing, AddressOf ctxToolBar_Click))
            ' The Font Size parent also uses ctxToolBar_Click; its text matches no Case there, so
            ' clicking it only clears cl in the Finally.
            Dim TSM As ToolStripMenuItem = New ToolStripMenuItem()
            TSM.Text = "Font Size"
            AddHandler TSM.Click, AddressOf ctxToolBar_Click
            .Add(TSM)
            Dim FI As Common.GridFontInfo
            Dim tItem As ToolStripMenuItem
            ' Sizes are added from the last GridFontList entry down, so drop-down position p holds
            ' Tag Count-1-p; with three fonts the items carry Tags 2, 1, 0. The Opening handler
            ' relies on this reversed order.
            For ixInfo As Integer = Common.GridFontList.Count - 1 To 0 Step -1
                FI = Common.GridFontList.Item(ixInfo)
                ' The label is the point size formatted with one decimal, e.g. 9 becomes "9.0",
                ' and each item is drawn in its own font.
                tItem = New ToolStripMenuItem(FI.RegFont.Size.ToString("#.0"))

                tItem.Font = FI.RegFont
                tItem.Tag = ixInfo
                AddHandler tItem.Click, AddressOf ctxFontSize_Click
                TSM.DropDownItems.Add(tItem)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Runs before each display. With cl unset, every link action is disabled and only Font Size
    ''' stays usable; Re-Order (index 4) is hidden in both branches.
    ''' </summary>
    Private Sub ctxToolBar_Popup(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Opening
        Try
            Dim ix As Integer
            If cl Is Nothing Then
                Me.Items(0).Enabled = False
                Me.Items(1).Enabled = False
                Me.Items(2).Enabled = False
                Me.Items(3).Enabled = False
                Me.Items(4).Visible = False
                Me.Items(5).Visible = False
                Me.Items(6).Enabled = False
                Me.Items(7).Enabled = False
                Me.Items(8).Enabled = False
                Me.Items(9).Enabled = False
                Me.Items(10).Enabled = False
                Me.Items(11).Enabled = False
            Else
                Me.Items(0).Enabled = True
                Me.Items(1).Enabled = True
                Me.Items(2).Enabled = True
                Me.Items(3).Enabled = True
                Me.Items(4).Visible = False
                Me.Items(5).Visible = True
                ' Move Up needs a link above cl and Move Down needs one below; on a page of three
                ' links, cl at index 0 gets only Move Down.
                Me.Items(6).Enabled = (CType(SourceControl, FavoritesPage).CommandLinks.IndexOf(cl) > 0)
                Me.Items(7).Enabled = (CType(SourceControl, FavoritesPage).CommandLinks.IndexOf(cl) < (CType(SourceControl, FavoritesPage).CommandLinks.Count - 1))
                Me.Items(8).Enabled = True
                Me.Items(9).Enabled = True
                Me.Items(10).Enabled = True
                Me.Items(11).Enabled = True
            End If

            ' Walks the drop-down with ix counting down from Count-1, mirroring the Tags set in
            ' New, so the item whose Tag equals the current FontIndex is the one checked.
            Dim FontSubMenu As ToolStripMenuItem = Me.Items(12)
            ix = Common.GridFontList.Count - 1
            For ixItem As Integer = 0 To FontSubMenu.DropDownItems.Count - 1
                If ix = FavoritesPage.FavoritesContainer.FontIndex Then
                    CType(FontSubMenu.DropDownItems(ixItem), ToolStripMenuItem).Checked = True
                Else
                    CType(FontSubMenu.DropDownItems(ixItem), ToolStripMenuItem).Checked = False
                End If
                ix -= 1
            Next


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexC1Toolbar_Popup", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked item's Text, so the Case labels must match the captions in New
    ''' exactly. Any exception is shown to the user, and the Finally clears cl, so each opening acts
    ''' on at most one click.
    ''' </summary>
    Private Sub ctxToolBar_Click(ByVal sender As Object, ByVal e As EventArgs)
        If cl Is Nothing Then Return
        Dim SourceMenu As ToolStripMenuItem = sender
        Dim ix As Integer = -1
        Dim MoveToPage As Boolean
        Dim iResult As Integer
        Dim cUtil As cUtils
        Try
            cUtil = New cUtils
            ' SourceControl is expected to be a FavoritesPage hosted directly in an outPage; that
            ' page's OutPageGuid and TabIndex key its rows in the table.
            Dim SourcePage As outPage = SourceControl.Parent
            Select Case SourceMenu.Text
                Case "Rename"
                    Dim OldName As String = cl.Text
                    ' Stored text doubles ampersands for menu display; the prompt default shows
                    ' the single form.
                    OldName = OldName.Replace("&&", "&")
                    Dim NewName As String = InputBox("Enter new name for '" & cl.Text & "'.", "Rename", OldName, -1, -1)
                    ' InputBox gives an empty string on Cancel, which falls through both branches
                    ' and changes nothing; names of 1 to 50 characters are accepted.
                    If NewName.Length > 0 And NewName.Length < 51 Then
                        Dim tFP As FavoritesPage = CType(SourcePage.Controls(0), FavoritesPage)
                        ' The check includes cl itself, so entering the unchanged name reports it
                        ' as already used.
                        If CheckNameExists(NewName, tFP) Then
                            XtraMessageBox.Show(Me, "This Favorite's name '" & NewName & "' is already being used. Choose another name.", "Favorite Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                        cl.Text = NewName
                        'update the db
                        iResult = modMain.MdiMainFrm.oAcntDb.ExecuteNonQuery("Update MuClientOutPageCmnds Set CommandText='" & cUtils.FixAmpersand(cUtils.CleanSqlString(cl.Text)) & "' where OutPageID='" & SourcePage.OutPageGuid & "' and OutPageIndex = " & SourcePage.TabIndex & " and TabPageIndex=" & modMain.MdiMainFrm.FAVORITES_TAB_INDEX & " and CommandText in ('" & cUtils.CleanSqlString(OldName) & "','" & cUtils.FixAmpersand(cUtils.CleanSqlString(OldName)) & "')")
                        RaiseEvent UpdateStartMenuFavorites()
                    ElseIf NewName.Length > 50 Then
                        XtraMessageBox.Show(Me, "This Favorite's name '" & NewName & "' is too long. Limit is 50 characters.", "Name too long", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                Case "Delete"
                    If XtraMessageBox.Show(Me, "Are you sure you want to Delete '" & cl.Text & "'?", "Delete?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' Removes the first link whose Text equals cl's; Exit For leaves the loop
                        ' right after the removal, so enumeration doesn't continue over the
                        ' changed collection.
                        For Each cli As draderexCommandLink In CType(SourceControl, FavoritesPage).CommandLinks
                            If cli.Text = cl.Text Then
                                CType(SourceControl, FavoritesPage).CommandLinks.Remove(cli)
                                'delete from db
                                iResult = modMain.MdiMainFrm.oAcntDb.ExecuteNonQuery("Delete from MuClientOutPageCmnds where OutPageID = '" & SourcePage.OutPageGuid & "' and TabPageIndex=" & modMain.MdiMainFrm.FAVORITES_TAB_INDEX & " and CommandText='" & cUtils.CleanSqlString(cli.Text) & "'")
                                Exit For
                            End If
                        Next
                        RaiseEvent UpdateStartMenuFavorites()
                    End If

                Case "Copy to Page", "Move to Page"


                    Dim cmMaint As CommandLinkMaint

                    cmMaint = New CommandLinkMaint()
                    With cmMaint
                        ' The same dialog serves both copy and move; its up/down buttons are
                        ' hidden because only a target page is picked.
                        .lblHeader.Text = "Select Page to Move the selected Menu Option to"
                        .cmdMoveUp.Visible = False
                        .cmdMoveDown.Visible = False

                    End With
                    Dim TabPage As C1OutBar = CType(SourceControl.Parent.Parent, C1OutBar)
                    For Each tp As C1.Win.C1Command.C1OutPage In TabPage.Pages
                        ' Offers every page except the current one and History as a target.
                        If Not tp.Text = TabPage.SelectedPage.Text And Not tp.Text = "History" Then
                            cmMaint.AmsListBox1.Items.Add(tp.Text)
                        End If
                    Next

                    cmMaint.ShowDialog(Me)

                    If cmMaint.DialogResult = Windows.Forms.DialogResult.OK Then
                        ' When PageName is set, the dialog may have collected new page names in
                        ' mNewPages. Each one that is not already a tab is created through the
                        ' delegate before the target lookup below, so a newly created page can be
                        ' found there.
                        If Not cmMaint.PageName Is Nothing Then
                            'add new page
                            If cmMaint.mNewPages.Count > 0 Then
                                For tIx As Integer = 0 To cmMaint.mNewPages.Count - 1
                                    MoveToPage = False
                                    For Each sourcePg As outPage In TabPage.Pages
                                        If sourcePg.Text = Convert.ToString(cmMaint.mNewPages(tIx)) Then
                                            MoveToPage = True
                                            Exit For
                                        End If
                                    Next
                                    If MoveToPage = False Then
                                        mAddOutPageFavorites.Invoke(Convert.ToString(cmMaint.mNewPages(tIx)))
                                    End If
                                Next
                            End If
                        End If
                        ' Finds the tab whose Text matches the list selection; with no match the
                        ' loop does nothing, but the event is still raised.
                        For Each tpg As C1.Win.C1Command.C1OutPage In TabPage.Pages
                            If tpg.Text = System.Convert.ToString(cmMaint.AmsListBox1.SelectedItem) Then
                                Dim targetFP As FavoritesPage = CType(tpg.Controls(0), FavoritesPage)
                                Dim tixMenuOptionIndex As Integer
                                Try
                                    ' New rows go after the page's highest MenuOptionIndex; e.g. a
                                    ' maximum of 4 gives the new row 5.
                                    tixMenuOptionIndex = Convert.ToInt32(modMain.MdiMainFrm.oAcntDb.ExecuteScaler("Select Max(MenuOptionIndex) from MuClientOutPageCmnds Where OutPageID='" & CType(tpg, outPage).OutPageGuid & "' and TabPageIndex = " & modMain.MdiMainFrm.FAVORITES_TAB_INDEX))
                                Catch ex As Exception
                                    ' An empty page has no highest index (DBNull), so its first row gets 1.
                                    tixMenuOptionIndex = 0
                                End Try
                                'make sure not already there
                                If CheckMenuOptionExists(cl.TreeNodeTag.MenuOption, targetFP) Then
                                    XtraMessageBox.Show(Me, "The Menu Option '" & cl.TreeNodeTag.MenuOption & "' for the selected item '" & cl.Text & "' already exists and won't be Copied/Moved.", "Menu Option Exists", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                ElseIf SourceMenu.Text = "Copy to Page" Then
                                    ' A copy gets a new link that shares cl's TreeNodeTag and
                                    ' Command objects, and it gets its own inserted row.
                                    Dim clnew As draderexCommandLink
                                    clnew = New draderexCommandLink
                                    Dim tCl As draderexCommandLink = cl
                                    clnew.Text = tCl.Text
                                    clnew.TreeNodeTag = tCl.TreeNodeTag
                                    clnew.Command = tCl.Command
                                    tCl = Nothing
                                    'add to the target favorites page
                                    targetFP.CommandLinks.Add(clnew)
                                    ' Update the database with the new menu option link
                                    ix = modMain.MdiMainFrm.oAcntDb.ExecuteNonQuery("Insert Into MuClientOutPageCmnds(CommandText, OutPageIndex, MenuOption,ModDescription,MenuOptionIndex,TabPageIndex,OutPageId)  Values('" & cUtils.CleanSqlString(cl.Text) & "'," & tpg.TabIndex & ",'" & cUtils.CleanSqlString(cl.TreeNodeTag.MenuOption) & "','" & cUtils.CleanSqlString(cl.TreeNodeTag.ModDescription) & "'," & tixMenuOptionIndex + 1 & "," & modMain.MdiMainFrm.FAVORITES_TAB_INDEX & ",'" & CType(tpg, outPage).OutPageGuid & "')")
                                Else
                                    ' remove the menu option link from the original favorites page
                                    targetFP.CommandLinks.Add(cl)
                                    ' The link is added to the target before it is removed from
                                    ' the source. The row is then moved by rewriting its page
                                    ' GUID, tab index and position, not deleted and inserted.
                                    CType(SourceControl, FavoritesPage).CommandLinks.Remove(cl)
                                    ix = modMain.MdiMainFrm.oAcntDb.ExecuteNonQuery("Update MuClientOutPageCmnds Set OutPageID='" & CType(tpg, outPage).OutPageGuid & "', OutPageIndex=" & tpg.TabIndex & ", MenuOptionIndex=" & tixMenuOptionIndex + 1 & " Where OutPageID = '" & SourcePage.OutPageGuid & "' and TabPageIndex=" & modMain.MdiMainFrm.FAVORITES_TAB_INDEX & " and CommandText = '" & cUtils.CleanSqlString(cl.Text) & "'")
                                End If
                            End If

                        Next
                        RaiseEvent UpdateStartMenuFavorites()
                    End If
                    ' The dialog is disposed whether or not OK was chosen.
                    If Not cmMaint Is Nothing Then cmMaint.Dispose()

                Case "Move Up"
                    ' After MoveTo, every link's MenuOptionIndex is rewritten to its 0-based
                    ' position; e.g. [A,B,C] with C moved up becomes [A,C,B], and rows get A=0,
                    ' C=1, B=2. Rows are matched by tab index and text, not by page GUID.
                    Dim tFP As FavoritesPage = SourceControl
                    ix = tFP.CommandLinks.IndexOf(cl)
                    If ix > 0 Then
                        tFP.CommandLinks.MoveTo(cl, ix - 1)
                        For tIx As Integer = 0 To tFP.CommandLinks.Count - 1
                            ix = modMain.MdiMainFrm.oAcntDb.ExecuteNonQuery("Update MuClientOutPageCmnds Set MenuOptionIndex = " & tIx & " Where OutPageIndex=" & SourcePage.TabIndex & " and TabPageIndex=" & modMain.MdiMainFrm.FAVORITES_TAB_INDEX & " and  CommandText='" & cUtils.CleanSqlString(tFP.CommandLinks.Item(tIx).Text) & "'")
                        Next
                    End If

                Case "Move Down"
                    Dim tFP As FavoritesPage = SourceControl
                    ix = tFP.CommandLinks.IndexOf(cl)
                    ' Mirrors Move Up, with Count-1 as the upper bound in the guard.
                    If ix < tFP.CommandLinks.Count - 1 Then
                        tFP.CommandLinks.MoveTo(cl, ix + 1)
                        For tIx As Integer = 0 To tFP.CommandLinks.Count - 1
                            ix = modMain.MdiMainFrm.oAcntDb.ExecuteNonQuery("Update MuClientOutPageCmnds Set MenuOptionIndex = " & tIx & " Where OutPageIndex=" & SourcePage.TabIndex & " and TabPageIndex=" & modMain.MdiMainFrm.FAVORITES_TAB_INDEX & " and  CommandText='" & cUtils.CleanSqlString(tFP.CommandLinks.Item(tIx).Text) & "'")
                        Next
                    End If

                Case "Properties"
                    'are using the propertysheet as it is free form
                    Dim ps As New PropertySheet
                    With ps
                        ' Clears every non-fixed row, inserts two fresh rows just below the fixed
                        ' rows, and fills label/value pairs in rows 1 and 2, which assumes one
                        ' fixed row.
                        .C1FlexGrid1.Rows.RemoveRange(1, .C1FlexGrid1.Rows.Count - .C1FlexGrid1.Rows.Fixed)
                        .C1FlexGrid1.Rows.InsertRange(.C1FlexGrid1.Rows.Fixed, 2)
                        .C1FlexGrid1(1, 0) = "Menu Option"
                        .C1FlexGrid1(1, 1) = cl.TreeNodeTag.MenuOption
                        .C1FlexGrid1(2, 0) = "Description"
                        .C1FlexGrid1(2, 1) = cl.TreeNodeTag.ModDescription
                        .StartPosition = FormStartPosition.CenterParent
                        .C1FlexGrid1.AutoSizeCols()

                        ' The client area is sized to the right edge of the last column and the
                        ' bottom of the last row, plus a 5 pixel margin.
                        Dim szForm As New Size(.C1FlexGrid1.Cols(.C1FlexGrid1.Cols.Count - 1).Right + 5, _
                                               .C1FlexGrid1.Rows(.C1FlexGrid1.Rows.Count - 1).Bottom + 5)
                        .ClientSize = szForm
                        ' The dialog is owned by the control four parents above SourceControl, and
                        ' CenterParent centres it over that owner.
                        .ShowDialog(Me.SourceControl.Parent.Parent.Parent.Parent)
                        .Dispose()
                    End With

                Case "Find in Menu Tree"
                    mFindInMenuTree(cl.TreeNodeTag.MenuOption)

            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An Error occurred in draderexC1Toolbar:ctxToolbar_Click", ex)
        Finally
            cUtil = Nothing
            cl = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Stores the chosen GridFontList index (the item's Tag) in the shared FontIndex; the next
    ''' opening checks the matching item.
    ''' </summary>
    Private Sub ctxFontSize_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim FontMI As ToolStripMenuItem = sender
            FavoritesPage.FavoritesContainer.FontIndex = CInt(FontMI.Tag)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ctxFontSize_Click.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when tb is Nothing, when no link's Text equals Name, or after showing an
    ''' error, since a Function that ends without Return yields False.
    ''' </summary>
    Private Function CheckNameExists(ByVal Name As String, ByVal tb As FavoritesPage) As Boolean
        Try
            If tb Is Nothing Then Exit Function
            If Not tb Is Nothing Then
                For Each cl As C1.Win.C1Command.C1CommandLink In tb.CommandLinks
                    If cl.Text = Name Then Return True
                Next
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CheckNameExists.", ex)
        End Try

    End Function
    ''' <summary>
    ''' Each link is cast to draderexCommandLink. A link of any other type throws, the error is shown
    ''' and False is returned.
    ''' </summary>
    Private Function CheckMenuOptionExists(ByVal MenuOption As String, ByVal tb As FavoritesPage) As Boolean
        ' Follows the same False rules as CheckNameExists, but compares each link's
        ' TreeNodeTag.MenuOption instead of its text.
        Try
            If tb Is Nothing Then Exit Function
            If Not tb Is Nothing Then
                For Each cl As C1.Win.C1Command.C1CommandLink In tb.CommandLinks
                    If CType(cl, draderexCommandLink).TreeNodeTag.MenuOption = MenuOption Then Return True
                Next
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CheckMenuOptionExists.", ex)
        End Try

    End Function
End Class

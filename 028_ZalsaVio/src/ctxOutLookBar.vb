' Provides the right-click menu for an outlook-bar control, offering Add Page, Delete Page and
' Rename Page. All three items share one click handler that picks its action by the item's
' position in the menu. When the menu opens, its font is set and Delete and Rename are disabled on
' four fixed system pages. Add and Rename check the typed name first. Delete and Rename only
' change page text and raise events, so storing the change is left to the event's subscribers.
Option Explicit On 


Imports System.Windows.Forms
Imports Draderex.Utils
Imports SoltaVel
Imports DevExpress.XtraEditors

Public Class ctxOutLookBar
    Inherits System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Raised by AddOutPageGrid once the new grid sits on its page and is defined and docked.
    ''' </summary>
    Public Event GridAdded(ByVal grd As DeliveryGrid)

    Public Event DeletePageFromDatabase(ByVal page As outPage)
    Public Event RenamePageInDatabase(ByVal oldname As String, ByVal newName As String)
    Public Event AddPageToDatabase(ByVal page As outPage)
    Public Delegate Sub AddOutPageFavoritesDelegate(ByVal PageName As String)
    ''' <summary>
    ''' Called in place of building a page when the source bar is named "AmsOutlookBarFavorites". If
    ''' it was never set, that call throws and the catch block shows the error.
    ''' </summary>
    Private mAddOutPageFavorites As AddOutPageFavoritesDelegate

    Public Property AddOutPageFavorites As AddOutPageFavoritesDelegate
        Get
            Return mAddOutPageFavorites
        End Get
        Set(value As AddOutPageFavoritesDelegate)
            mAddOutPageFavorites = value
        End Set
    End Property

    ''' <summary>
    ''' The click handler goes by item position, so this order (0 = Add, 1 = Delete, 2 = Rename)
    ''' must match its Select Case.
    ''' </summary>
    Public Sub New()
        Me.Items.Add(New ToolStripMenuItem("Add Page", Nothing, AddressOf ctxOutLookBar_Click))
        Me.Items.Add(New ToolStripMenuItem("Delete Page", Nothing, AddressOf ctxOutLookBar_Click))
        Me.Items.Add(New ToolStripMenuItem("Rename Page", Nothing, AddressOf ctxOutLookBar_Click))
    End Sub

    Private Sub ctxOutLookBar_Click(ByVal sender As Object, e As System.EventArgs)
        Try
            Dim i As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim ctl As draderexOutlookBar = CType(SourceControl, draderexOutlookBar)
            Dim util As New cUtils

            ' With no current page, no item does anything, not even Add.
            If ctl.mCrntPage Is Nothing Then Return
            Select Case Items.IndexOf(i)
                Case 0 'add page
                    Dim ib As New draderexInputBox
                    ' Only trailing spaces are trimmed, so a name with leading spaces keeps them
                    ' and counts them toward the length limit.
                    Dim cName As String = ib.InputBox("Enter the name for the New Page below.", "Enter Page Name", "", -1, -1, -1).TrimEnd
                    ' A name is accepted at 1 to 32 characters. An empty entry does nothing and
                    ' shows no message, while a 40-character name falls through to the "Too Long"
                    ' message.
                    If cName.Length > 0 And cName.Length < 33 Then
                        ' Case is ignored, so "deletedDeleted" is also refused.
                        If cName.TrimEnd.ToUpper = "DELETEDDELETED" Then
                            XtraMessageBox.Show(Me, "The Page Name cannot be 'DELETEDDELETED'. This is a reserved name.", "Reserved Name!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            Dim op As New outPage
                            ' Duplicates are checked against every page in the bar, ignoring case.
                            ' Adding "REPORTS" when "Reports" exists is refused and the menu
                            ' action stops.
                            For Idx As Integer = 0 To DirectCast(Me.SourceControl, C1.Win.C1Command.C1OutBar).Pages.Count - 1
                                If DirectCast(Me.SourceControl, C1.Win.C1Command.C1OutBar).Pages.Item(Idx).Text.ToUpper = cName.ToUpper Then
                                    XtraMessageBox.Show(Me, "There is already a Page named '" & cName & "'. Choose a different name.", "Item Exists", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Exit Sub
                                End If
                            Next
                            op.Text = cName
                            op.Name = cName
                            op.OutPageGuid = Guid.NewGuid.ToString
                            ' The action depends on the source bar's name. A bar with any other
                            ' name leaves the typed name unused.
                            If CType(Me.SourceControl, draderexOutlookBar).Name = "AmsOutlookBarFiles" Then
                                ' The grid goes onto the page before the page joins the bar. The
                                ' database event is raised only after both steps.
                                AddOutPageGrid(op, cName)
                                CType(Me.SourceControl, C1.Win.C1Command.C1OutBar).Pages.Add(op)
                                RaiseEvent AddPageToDatabase(op)
                            ElseIf CType(Me.SourceControl, draderexOutlookBar).Name = "AmsOutlookBarFavorites" Then
                                mAddOutPageFavorites(cName)
                            End If
                        End If
                    ElseIf cName.Length > 32 Then
                        XtraMessageBox.Show(Me, "The Page Name can be 32 characters maximum.", "Too Long!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                Case 1 'Delete Page
                    RaiseEvent DeletePageFromDatabase(ctl.mCrntPage)

                Case 2 'rename page
                    Dim oldname As String = ctl.mCrntPage.Text
                    Dim ip As New draderexInputBox
                    Dim newName As String = ip.InputBox("Enter the new name for '" & ctl.mCrntPage.Text & "' below.", "Enter New Name", "", -1, -1, -1).TrimEnd
                    If newName.Length > 0 And newName.Length < 33 Then
                        If newName.TrimEnd.ToUpper = "DELETEDDELETED" Then
                            XtraMessageBox.Show(Me, "The Page Name cannot be 'DELETEDDELETED'. This is a reserved name.", "Reserved Name!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            For Idx As Integer = 0 To DirectCast(Me.SourceControl, C1.Win.C1Command.C1OutBar).Pages.Count - 1
                                ' The current page is skipped, so renaming "Reports" to "REPORTS"
                                ' is allowed. Any other page with that text, in any case, blocks
                                ' it.
                                If DirectCast(Me.SourceControl, C1.Win.C1Command.C1OutBar).Pages.Item(Idx) IsNot ctl.mCrntPage AndAlso DirectCast(Me.SourceControl, C1.Win.C1Command.C1OutBar).Pages.Item(Idx).Text.ToUpper = newName.ToUpper Then
                                    XtraMessageBox.Show(Me, "There is already a Page named '" & newName & "'. Choose a different name.", "Item Exists", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Exit Sub
                                End If
                            Next
                            ' The page text changes before the event is raised, and subscribers
                            ' get both the old and new names.
                            CType(SourceControl, draderexOutlookBar).mCrntPage.Text = newName
                            RaiseEvent RenamePageInDatabase(oldname, newName)
                        End If
                    ElseIf newName.Length > 32 Then
                        XtraMessageBox.Show(Me, "The Page Name can be 32 characters maximum.", "Too Long!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
            End Select
            ' After any item, a DeliveryGrid that is the first child of the selected page is set
            ' to ignore Enter. If the selected page has no child controls, Controls(0) throws and
            ' the catch block reports it.
            If TypeOf CType(CType(Me.SourceControl, draderexOutlookBar).SelectedPage, System.Windows.Forms.Control).Controls(0) Is DeliveryGrid Then
                DirectCast(CType(CType(Me.SourceControl, draderexOutlookBar).SelectedPage, System.Windows.Forms.Control).Controls(0), DeliveryGrid).IgnoreEnterKey = True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ctxOutLookBar:ctxOutlookBar_Click", ex)
        Finally
        End Try

    End Sub

    Private Sub ctxOutLookBar_Popup(ByVal sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Opening
        Try
            ' Sets the menu font from the shared font list each time the menu opens.
            Font = Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL

            Dim ctl As draderexOutlookBar = CType(SourceControl, draderexOutlookBar)
            If ctl Is Nothing OrElse ctl.mCrntPage Is Nothing Then
                Exit Sub
            End If
            ' These four page names are matched exactly, case included. Add stays enabled on them,
            ' but Delete and Rename do not.
            If ctl.mCrntPage.Text = "InBox" Or ctl.mCrntPage.Text = "Deleted" Or ctl.mCrntPage.Text = "My Favorites" Or ctl.mCrntPage.Text = "History" Then
                Me.Items.Item(0).Enabled = True
                Me.Items.Item(1).Enabled = False
                Me.Items.Item(2).Enabled = False
            Else
                Me.Items.Item(0).Enabled = True
                Me.Items.Item(1).Enabled = True
                Me.Items.Item(2).Enabled = True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ctxOutLookBar_Popup", ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Names the grid, puts it on the page, defines it by that name, docks it to fill the page and
    ''' then announces it through GridAdded.
    ''' </summary>
    Public Function AddOutPageGrid(outlookPage As outPage, grdName As String) As DeliveryGrid
        Try
            Dim newGrid As New DeliveryGrid
            newGrid.Name = grdName
            outlookPage.Controls.Add(newGrid)
            newGrid.DefineGrid(grdName)
            newGrid.Dock = DockStyle.Fill
            RaiseEvent GridAdded(newGrid)
            Return newGrid
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred adding outpage grid", ex)
        Finally

        End Try
        ' Reached only after an error has been shown, so callers get Nothing in place of a grid.
        Return Nothing
    End Function

End Class

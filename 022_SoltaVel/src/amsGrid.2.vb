' Prepares the grid's context menu each time it is about to open. It cancels the opening when the
' menu is switched off; otherwise it sets each item's enabled state, check mark, visibility and
' caption from the grid's fields and from the cell recorded at the last mouse-down. Items are
' reached by fixed position in ctxMenuGrid.Items, so every index here depends on the menu's item
' order. Any exception is caught and shown through GarreFenDlg.ShowError instead of escaping the
' event.
Imports SoltaVel.draderexGrid
Imports Draderex.Utils
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms.ContextMenuStrip

Partial Public Class draderexGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid

    ''' <summary>
    ''' The states below are decided from mMouseDownHitTest, so they describe the cell under the
    ''' mouse when the button went down, not where the cursor is now.
    ''' </summary>
    Private Sub ctxGridMenu_Popup(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' The event is cancelled here, so the menu does not open when it is switched off.
            If mShowContextMenu = False Then
                e.Cancel = True
                Exit Sub
            End If

            ' The menu font is set again on every popup from the shared menu font entry, so a
            ' change to that entry takes effect the next time the menu opens.
            ctxMenuGrid.Font = FontInfoList(cUtils.MenuFontIndex).RegFontNL

            With ctxMenuGrid

                .Items(0).Enabled = True
                CType(.Items(1), ToolStripMenuItem).Checked = mAllowLongTextToBeTruncated
                ' Turning truncation on or off is blocked while merging is Custom.
                .Items(1).Enabled = AllowMerging <> AllowMergingEnum.Custom
                CType(.Items(2), ToolStripMenuItem).Checked = mAutoAdjustGrid
                ' The auto-size toggle stays usable unless the option is Required; even then, the
                ' server-side UnlockGridAutoSize setting, or auto-adjust being already off, allows
                ' it. Or does not short-circuit, so all three operands are evaluated.
                .Items(2).Enabled = (mAutoAdjustOption <> AutoAjustOptionEnum.Required) Or _
                          (UserSettingsSavedInDatabaseOnServer.UserSettings.UnlockGridAutoSize = True) Or _
                          (mAutoAdjustGrid = False)

                ' Needs at least one row beyond the fixed rows.
                .Items(4).Enabled = (Me.Rows.Count > Me.Rows.Fixed)

                'By default, the delete row is disabled (unless the editing is enabled)
                .Items(8).Enabled = False
                .Items(8).Text = "Delete Row"
                If Me.AllowDelete Then
                    ' Delete is offered only when the clicked row is a data row and is also the
                    ' row that has the user's focus.
                    If mMouseDownHitTest.Row >= Me.Rows.Fixed AndAlso mMouseDownHitTest.Row = mRowNumberOfUserFocus Then
                        ' Rows up to TotalRows + mServerRowToLocalRowAdj can always be deleted;
                        ' others only while more than two data rows exist, e.g. with 1 fixed row,
                        ' Count 4 gives 4 > 3 and enables it, but Count 3 does not.
                        If mMouseDownHitTest.Row <= TotalRows + mServerRowToLocalRowAdj Then
                            .Items(8).Enabled = True
                            .Items(8).Text = "Delete Selected Row (number " & mRowNumberOfUserFocus & ") Ctrl-D"
                        Else
                            If Me.Rows.Count > Me.Rows.Fixed + 2 Then
                                .Items(8).Enabled = True
                                .Items(8).Text = "Delete Selected Row (number " & mRowNumberOfUserFocus & ") Ctrl-D"
                            End If
                        End If
                    End If
                End If

                ' In auto-adjust mode the change applies to every auto-adjust grid and is bounded
                ' by list positions: larger stops at index 0, smaller at the last index of
                ' GridFontList.
                If mAutoAdjustGrid = True Then
                    .Items(10).Enabled = StdGridFontIndex > 0
                    .Items(10).Text = "Font Larger For All Auto-Adjust Grids"
                    .Items(11).Enabled = MinAutoFontIndex < (GridFontList.Count - 1)
                    .Items(11).Text = "Font Smaller For All Auto-Adjust Grids"
                Else
                    ' Outside auto-adjust mode the actual point size is compared with this grid's
                    ' own limits.
                    .Items(10).Enabled = Me.Font.Size < mFontLargest
                    .Items(10).Text = "Font Larger"
                    .Items(11).Enabled = Me.Font.Size > mFontSmallest
                    .Items(11).Text = "Font Smaller"
                End If

                ' The font-size submenu can only be used while auto-adjust is off.
                .Items(12).Enabled = (mAutoAdjustGrid = False)
                .Items(14).Enabled = Me.Rows.Count > Me.Rows.Fixed

                .Items(15).Enabled = False
                .Items(16).Enabled = Me.Rows.Count > Me.Rows.Fixed

                ' Items 17 and 21 appear only for checkbox multi-select; items 18 to 20 also need
                ' the visible-check mode and are enabled only while at least one row is selected.
                .Items(17).Visible = mGridRowSelectionOption = GridRowSelectionOptions.MultiRowSelectViaCheckBox
                If mGridRowSelectionOption = GridRowSelectionOptions.MultiRowSelectViaCheckBox AndAlso mMutiSelectMode = MutiSelectModes.MutliSelectVisableCheck Then
                    .Items(18).Visible = True
                    .Items(19).Visible = True
                    .Items(20).Visible = True
                    If Me.Rows.Selected.Count > 0 Then
                        .Items(18).Enabled = True
                        .Items(19).Enabled = True
                        .Items(20).Enabled = True
                    Else
                        .Items(18).Enabled = False
                        .Items(19).Enabled = False
                        .Items(20).Enabled = False
                    End If
                Else
                    .Items(18).Visible = False
                    .Items(19).Visible = False
                    .Items(20).Visible = False
                End If
                .Items(21).Visible = mGridRowSelectionOption = GridRowSelectionOptions.MultiRowSelectViaCheckBox

                .Items(25).Enabled = mGridLayoutChanged

                ' When there are no fixed columns or rows, 1 is added to the hit-test index before
                ' comparing it with the freeze limits. For example, with no fixed columns, column
                ' 2 and a limit of 3 gives 2 + 1 = 3 >= 3, so the item is enabled.
                If Me.Cols.Fixed = 0 Then
                    If Me.Rows.Fixed = 0 Then
                        .Items(27).Enabled = ((mMouseDownHitTest.Column + 1) >= draderexSystemFreezeCols) And _
                                    ((mMouseDownHitTest.Row + 1) >= draderexSystemFreezeRows)
                    Else
                        .Items(27).Enabled = ((mMouseDownHitTest.Column + 1) >= draderexSystemFreezeCols) And _
                                    ((mMouseDownHitTest.Row) >= draderexSystemFreezeRows)
                    End If
                Else
                    If Me.Rows.Fixed = 0 Then
                        .Items(27).Enabled = ((mMouseDownHitTest.Column) >= draderexSystemFreezeCols) And _
                                    ((mMouseDownHitTest.Row + 1) >= draderexSystemFreezeRows)
                    Else
                        .Items(27).Enabled = ((mMouseDownHitTest.Column) >= draderexSystemFreezeCols) And _
                                    ((mMouseDownHitTest.Row) >= draderexSystemFreezeRows)
                    End If
                End If
                ' Item 28 follows item 27's state.
                .Items(28).Enabled = .Items(27).Enabled

                If Me.Selection.IsValid Then
                    If Me.Rows.Selected.Count < 2 Then
                        .Items(6).Text = "Copy row " & Me.Selection.r1 & " to clipboard"
                    Else
                        ' The rows count as contiguous when last minus first plus one equals the
                        ' count; rows 3, 4, 5 give 5 - 3 + 1 = 3 and read "rows 3 - 5", while rows
                        ' 3 and 5 give 3, not 2, and read "between".
                        If (Me.Rows.Selected(Me.Rows.Selected.Count - 1).Index - Me.Rows.Selected(0).Index + 1) _
                                = Me.Rows.Selected.Count Then
                            .Items(6).Text = "Copy rows " & Me.Rows.Selected(0).Index & " - " & Me.Rows.Selected(Me.Rows.Selected.Count - 1).Index & " to clipboard"
                        Else
                            .Items(6).Text = "Copy selected rows between " & Me.Rows.Selected(0).Index & " and " & Me.Rows.Selected(Me.Rows.Selected.Count - 1).Index & " to clipboard"
                        End If
                    End If
                Else
                    .Items(6).Text = "Copy Selected Row(s) to clipboard"
                End If
                .Items(6).Enabled = Me.Selection.IsValid

                Dim hasText As Boolean = False
                .Items(5).Text = "Copy clicked cell to clipboard"
                ' These bounds checks keep the indexer below from reading a fixed or out-of-range
                ' cell.
                If mMouseDownHitTest.Type = C1.Win.C1FlexGrid.HitTestTypeEnum.Cell AndAlso _
                            mMouseDownHitTest.Row >= Me.Rows.Fixed AndAlso _
                            mMouseDownHitTest.Column >= Me.Cols.Fixed AndAlso _
                            mMouseDownHitTest.Row <= (Me.Rows.Count - 1) AndAlso _
                            mMouseDownHitTest.Column <= (Me.Cols.Count - 1) Then
                    Dim t As String = ""
                    If Me(mMouseDownHitTest.Row, mMouseDownHitTest.Column) IsNot Nothing Then
                        ' When a hyperlink is under the cursor, its link is copied instead of the
                        ' cell's text.
                        If mHasHyperlink AndAlso HyperlinkCursorIsOver IsNot Nothing Then
                            t = HyperlinkCursorIsOver.Link
                        Else
                            t = Me(mMouseDownHitTest.Row, mMouseDownHitTest.Column).ToString
                        End If
                    End If
                    ' An empty result leaves the generic caption and keeps the item disabled.
                    If t.Length > 0 Then
                        .Items(5).Text = "Copy " & t & " to clipboard"
                        hasText = True
                    End If
                End If
                .Items(5).Enabled = hasText

                Dim SubMenu As ToolStripMenuItem
                Dim MaxIndex As Integer
                Dim k As Integer

                ' MaxIndex counts down from the last font index, so dropdown item k stands for
                ' font index Count - 1 - k; with 5 fonts and a current index of 3, only item 1 is
                ' checked.
                SubMenu = CType(.Items(12), ToolStripMenuItem)
                MaxIndex = GridFontList.Count - 1
                For k = 0 To SubMenu.DropDownItems.Count - 1
                    If MaxIndex = CrntFontInfo.Index Then
                        CType(SubMenu.DropDownItems(k), ToolStripMenuItem).Checked = True
                    Else
                        CType(SubMenu.DropDownItems(k), ToolStripMenuItem).Checked = False
                    End If
                    MaxIndex -= 1
                Next

                ' Both merge-related items are blocked under Custom merging, as is the truncation
                ' item.
                .Items(24).Enabled = AllowMerging <> AllowMergingEnum.Custom
                .Items(23).Enabled = AllowMerging <> AllowMergingEnum.Custom

                .Items(30).Enabled = True

            End With

        Catch ex As Exception
            ' The error is reported here, so a failure leaves the menu with whatever states were
            ' already set.
            GarreFenDlg.ShowError("An error occurred in AmsGrid.ctxGridMenu_Popup", ex)
        End Try
    End Sub

End Class

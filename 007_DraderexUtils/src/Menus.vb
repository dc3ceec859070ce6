Public Class Menus
  Public Shared Function GetMenuItemIndex(ByVal menu As Menu, _
                                          ByVal menuItemText As String) As Integer
    GetMenuItemIndex = -1
    Try
      Dim mnuItem As MenuItem

      ' Returns the first match, compared without regard to case. If nothing matches, or on an
      ' error, it returns -1.
      For Each mnuItem In menu.MenuItems
        If (mnuItem.Text.ToUpper = menuItemText.ToUpper) Then
          GetMenuItemIndex = mnuItem.Index
          Exit For
        End If
      Next
    Catch ex As System.Exception
      GarreFenDlg.ShowError("Client Error in Utils.Menus.GetMenuItemIndex", ex)
    End Try
  End Function

  Public Shared Function GetToolStripMenuItemIndex(ByVal Menu As ContextMenuStrip, _
                                              ByVal MenuItemText As String) As Integer
    GetToolStripMenuItemIndex = -1
    Try
      Dim idx, ixLast As Integer
      Dim MenuItem As ToolStripItem

      ixLast = Menu.Items.Count - 1
      ' idx counts every item, including separators, but only ToolStripMenuItems are compared.
      For idx = 0 To ixLast
        MenuItem = Menu.Items(idx)
        If TypeOf (MenuItem) Is ToolStripMenuItem Then
          If MenuItem.Text.ToUpper = MenuItemText.ToUpper Then
            GetToolStripMenuItemIndex = idx
            ' Exit Try leaves the loop with the index already set. If nothing matches, the
            ' function returns -1.
            Exit Try
          End If
        End If
      Next idx
    Catch ex As Exception
      GarreFenDlg.ShowError("An error occurred in Utils.Menus.GetToolStripMenuItemIndex.", ex)
    Finally
    End Try
  End Function

End Class

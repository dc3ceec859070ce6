<System.Drawing.ToolboxBitmap(GetType(draderexListBox), "Listbox.ico")> _
Public Class draderexListBox
    Inherits ListBox

    ''' <summary>
    ''' Left empty, so setting DataSource or other bulk item loads never fill the list.
    ''' </summary>
    Protected Overrides Sub SetItemsCore(ByVal items As System.Collections.IList)
    End Sub

    ''' <summary>
    ''' Left empty so that single items are never refreshed.
    ''' </summary>
    Protected Overrides Sub RefreshItem(ByVal index As Integer)
        'To prevent the updating of the list here.
    End Sub


End Class

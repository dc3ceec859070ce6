''' <summary>
''' A double-buffered list view that repaints itself after each vertical scroll message, once base
''' processing of that message has finished.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(draderexListView), "ListView.bmp")> _
Public Class draderexListView
    Inherits ListView

    Public Sub New()
        DoubleBuffered = True
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'Overridden to refresh the control when a scroll occurs.
        MyBase.WndProc(m)
        Const WM_VSCROLL As Integer = &H115
        Select Case m.Msg
            Case WM_VSCROLL
                Me.Refresh()
        End Select

    End Sub
End Class

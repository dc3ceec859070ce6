Partial Class draderexTreeViewCtl
    Inherits System.Windows.Forms.TreeView

    Private components As System.ComponentModel.IContainer

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        ' 
        'draderexTreeView
        ' 
        Me.Name = "TreeView"
        Me.ResumeLayout(False)
    End Sub

End Class

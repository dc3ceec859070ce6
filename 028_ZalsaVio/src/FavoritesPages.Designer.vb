Partial Class FavoritesPage
    Inherits C1.Win.C1Command.C1ToolBar

    Private Sub InitializeComponent()
        '
        'FavoritesPage
        '
        Me.SuspendLayout()
        '
        Me.AutoSize = False
        Me.ButtonLookEnforceHorz = True
        Me.ButtonLookEnforceVert = True
        Me.ButtonLookHorz = CType(C1.Win.C1Command.ButtonLookFlags.Text, C1.Win.C1Command.ButtonLookFlags)
        Me.ButtonLookVert = CType(C1.Win.C1Command.ButtonLookFlags.Text, C1.Win.C1Command.ButtonLookFlags)
        Me.CloseMoreOnItemClick = False
        Me.CustomizeOptions = CType(0, C1.Win.C1Command.CustomizeOptionsFlags)
        Me.HideFirstDelimiter = True
        Me.ResumeLayout(False)

    End Sub

End Class

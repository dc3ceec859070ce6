Partial Class amsBox

    Private Sub InitializeComponent()
        Me.Name = "amsBox"
        Me.Size = New System.Drawing.Size(152, 136)

    End Sub

End Class

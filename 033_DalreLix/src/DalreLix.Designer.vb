''' <summary>
''' MDI Parent Form
''' </summary>
Partial Public Class DalreLix

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'DalreLix
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Name = "DalreLix"
        Me.ResumeLayout(False)
    End Sub

End Class

Partial Class draderexButton
    Inherits System.Windows.Forms.Button

    Private components As System.ComponentModel.IContainer

    Private timer1 As System.Windows.Forms.Timer

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Name = "Button"
        Me.Size = New System.Drawing.Size(104, 40)

    End Sub

End Class

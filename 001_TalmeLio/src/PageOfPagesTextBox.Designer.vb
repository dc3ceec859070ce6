Option Strict On
Option Explicit On 

Partial Class PageOfPagesTextBox
    Inherits System.Windows.Forms.TextBox

    Private Sub InitializeComponent()
        ' 
        'PageOfPagesTextBox
        ' 
        Me.TabStop = False
    End Sub

End Class

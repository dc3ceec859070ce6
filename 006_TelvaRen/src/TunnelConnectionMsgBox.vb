''' <summary>
''' The notice shown over the main window, and over each snapped-out form, while the tunnel to the
''' server is down. The host fills txtBox.Rtf with the text, sets TopLevel to False, adds the form to
''' its Controls, centres it and shows it; it closes and removes it when the tunnel is back.
''' </summary>
Public Class TunnelConnectionMsgBox
    Inherits Form

    Public WithEvents txtBox As RichTextBox

    Public Sub New()
        MyBase.New()
        txtBox = New RichTextBox
        With txtBox
            .Dock = DockStyle.Fill
            .ReadOnly = True
            .BorderStyle = BorderStyle.None
            .BackColor = Color.LightYellow
            .ScrollBars = RichTextBoxScrollBars.None
            .TabStop = False
        End With
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Padding = New Padding(8)
        Me.BackColor = Color.LightYellow
        Me.ClientSize = New Size(460, 190)
        Me.Name = "TunnelConnectionMsgBox"
        Me.Text = ""
        Me.Controls.Add(txtBox)
    End Sub

End Class

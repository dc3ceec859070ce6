<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormYesNo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UserMessageText = New System.Windows.Forms.RichTextBox()
        Me.BtnYes = New System.Windows.Forms.Button()
        Me.BtnNo = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'UserMessageText
        '
        Me.UserMessageText.BackColor = System.Drawing.SystemColors.MenuBar
        Me.UserMessageText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.UserMessageText.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserMessageText.Location = New System.Drawing.Point(72, 27)
        Me.UserMessageText.Name = "UserMessageText"
        Me.UserMessageText.ReadOnly = True
        Me.UserMessageText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.UserMessageText.Size = New System.Drawing.Size(421, 214)
        Me.UserMessageText.TabIndex = 1
        Me.UserMessageText.TabStop = False
        Me.UserMessageText.Text = ""
        '
        'BtnYes
        '
        Me.BtnYes.Location = New System.Drawing.Point(130, 257)
        Me.BtnYes.Name = "BtnYes"
        Me.BtnYes.Size = New System.Drawing.Size(96, 42)
        Me.BtnYes.TabIndex = 2
        Me.BtnYes.Text = "Retry"
        Me.BtnYes.UseVisualStyleBackColor = True
        '
        'BtnNo
        '
        Me.BtnNo.Location = New System.Drawing.Point(334, 257)
        Me.BtnNo.Name = "BtnNo"
        Me.BtnNo.Size = New System.Drawing.Size(96, 42)
        Me.BtnNo.TabIndex = 3
        Me.BtnNo.Text = "Cancel"
        Me.BtnNo.UseVisualStyleBackColor = True
        '
        'FormYesNo
        '
        Me.ClientSize = New System.Drawing.Size(554, 320)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnNo)
        Me.Controls.Add(Me.BtnYes)
        Me.Controls.Add(Me.UserMessageText)
        Me.Name = "FormYesNoBase"
        Me.Text = "FenvoZa Send Message"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UserMessageText As System.Windows.Forms.RichTextBox
    Friend WithEvents BtnYes As System.Windows.Forms.Button
    Friend WithEvents BtnNo As System.Windows.Forms.Button

End Class

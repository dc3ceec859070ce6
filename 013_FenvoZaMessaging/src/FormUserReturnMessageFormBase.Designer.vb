Partial Class FormUserReturnMessageFormBase
  Inherits System.Windows.Forms.Form

  Friend WithEvents UserMessageText As System.Windows.Forms.RichTextBox
  Friend WithEvents BtnWait As System.Windows.Forms.Button
  Friend WithEvents BtnCancel As System.Windows.Forms.Button
  Friend WithEvents BtnOk As System.Windows.Forms.Button

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  Friend Sub InitializeComponent()

    Me.UserMessageText = New System.Windows.Forms.RichTextBox
    Me.BtnWait = New System.Windows.Forms.Button
    Me.BtnCancel = New System.Windows.Forms.Button
    Me.BtnOk = New System.Windows.Forms.Button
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
    'BtnWait
    '
    Me.BtnWait.Location = New System.Drawing.Point(130, 257)
    Me.BtnWait.Name = "BtnWait"
    Me.BtnWait.Size = New System.Drawing.Size(96, 42)
    Me.BtnWait.TabIndex = 2
    Me.BtnWait.Text = "Wait"
    Me.BtnWait.UseVisualStyleBackColor = True
    '
    'BtnCancel
    '
    Me.BtnCancel.Location = New System.Drawing.Point(334, 257)
    Me.BtnCancel.Name = "BtnCancel"
    Me.BtnCancel.Size = New System.Drawing.Size(96, 42)
    Me.BtnCancel.TabIndex = 3
    Me.BtnCancel.Text = "Cancel"
    Me.BtnCancel.UseVisualStyleBackColor = True
    '
    'BtnOk
    '
    Me.BtnOk.Location = New System.Drawing.Point(232, 257)
    Me.BtnOk.Name = "BtnOk"
    Me.BtnOk.Size = New System.Drawing.Size(96, 42)
    Me.BtnOk.TabIndex = 4
    Me.BtnOk.Text = "OK"
    Me.BtnOk.UseVisualStyleBackColor = True
    '
    'FormUserReturnMessageFormBase
    '
    Me.ClientSize = New System.Drawing.Size(554, 320)
    Me.ControlBox = False
    Me.Controls.Add(Me.BtnOk)
    Me.Controls.Add(Me.BtnCancel)
    Me.Controls.Add(Me.BtnWait)
    Me.Controls.Add(Me.UserMessageText)
    Me.Name = "FormUserReturnMessageFormBase"
    Me.Text = "FenvoZa Send Message"
    Me.ResumeLayout(False)

  End Sub

End Class

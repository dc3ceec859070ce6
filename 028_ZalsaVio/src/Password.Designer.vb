Partial Public Class Password
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lblPWText As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtNewPW As System.Windows.Forms.TextBox
    Friend WithEvents txtValidatePW As System.Windows.Forms.TextBox
    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents lblNew As System.Windows.Forms.Label
    Friend WithEvents pbKeyboard As SoltaVel.draderexKeyboardIcon
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblReType As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Password))
        Me.lblPWText = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.txtNewPW = New System.Windows.Forms.TextBox()
        Me.txtValidatePW = New System.Windows.Forms.TextBox()
        Me.lblError = New System.Windows.Forms.Label()
        Me.lblNew = New System.Windows.Forms.Label()
        Me.lblReType = New System.Windows.Forms.Label()
        Me.pbKeyboard = New SoltaVel.draderexKeyboardIcon()
        CType(Me.pbKeyboard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPWText
        '
        Me.lblPWText.Location = New System.Drawing.Point(5, 56)
        Me.lblPWText.Name = "lblPWText"
        Me.lblPWText.Size = New System.Drawing.Size(264, 16)
        Me.lblPWText.TabIndex = 0
        Me.lblPWText.Text = "Enter your user password"
        Me.lblPWText.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(57, 72)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(160, 20)
        Me.txtPassword.TabIndex = 0
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Location = New System.Drawing.Point(56, 160)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 23)
        Me.cmdOk.TabIndex = 3
        Me.cmdOk.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(144, 160)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "C&ancel"
        '
        'txtNewPW
        '
        Me.txtNewPW.Location = New System.Drawing.Point(57, 104)
        Me.txtNewPW.Name = "txtNewPW"
        Me.txtNewPW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNewPW.Size = New System.Drawing.Size(160, 20)
        Me.txtNewPW.TabIndex = 1
        '
        'txtValidatePW
        '
        Me.txtValidatePW.Location = New System.Drawing.Point(57, 128)
        Me.txtValidatePW.Name = "txtValidatePW"
        Me.txtValidatePW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtValidatePW.Size = New System.Drawing.Size(160, 20)
        Me.txtValidatePW.TabIndex = 2
        '
        'lblError
        '
        Me.lblError.ForeColor = System.Drawing.Color.Red
        Me.lblError.Location = New System.Drawing.Point(5, 9)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(264, 46)
        Me.lblError.TabIndex = 6
        Me.lblError.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblNew
        '
        Me.lblNew.Location = New System.Drawing.Point(8, 104)
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Size = New System.Drawing.Size(48, 23)
        Me.lblNew.TabIndex = 7
        Me.lblNew.Text = "New:"
        '
        'lblReType
        '
        Me.lblReType.Location = New System.Drawing.Point(8, 128)
        Me.lblReType.Name = "lblReType"
        Me.lblReType.Size = New System.Drawing.Size(48, 23)
        Me.lblReType.TabIndex = 8
        Me.lblReType.Text = "Retype:"
        '
        'pbKeyboard
        '
        Me.pbKeyboard.BackColor = System.Drawing.SystemColors.Control
        Me.pbKeyboard.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbKeyboard.Image = CType(resources.GetObject("pbKeyboard.Image"), System.Drawing.Image)
        Me.pbKeyboard.InitialKeyboardLocation = New System.Drawing.Point(0, 0)
        Me.pbKeyboard.InitialKeyboardSize = New System.Drawing.Size(0, 0)
        Me.pbKeyboard.Location = New System.Drawing.Point(11, 163)
        Me.pbKeyboard.Name = "pbKeyboard"
        Me.pbKeyboard.Size = New System.Drawing.Size(38, 20)
        Me.pbKeyboard.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbKeyboard.TabIndex = 16
        Me.pbKeyboard.TabStop = False
        '
        'Password
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(274, 195)
        Me.Controls.Add(Me.pbKeyboard)
        Me.Controls.Add(Me.lblReType)
        Me.Controls.Add(Me.lblNew)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.txtValidatePW)
        Me.Controls.Add(Me.txtNewPW)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblPWText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Password"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Password Required"
        CType(Me.pbKeyboard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class

Partial Class Login
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Login))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtRetypePW = New System.Windows.Forms.TextBox()
        Me.lblRetypePW = New System.Windows.Forms.Label()
        Me.txtNewPW = New System.Windows.Forms.TextBox()
        Me.lblNewPW = New System.Windows.Forms.Label()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.lblIPAddress = New System.Windows.Forms.Label()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdChangePW = New System.Windows.Forms.Button()
        Me.lblPWInfo = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.CmdLogin = New System.Windows.Forms.Button()
        Me.pbKeyboard = New SoltaVel.draderexKeyboardIcon()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbKeyboard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtRetypePW)
        Me.GroupBox1.Controls.Add(Me.lblRetypePW)
        Me.GroupBox1.Controls.Add(Me.txtNewPW)
        Me.GroupBox1.Controls.Add(Me.lblNewPW)
        Me.GroupBox1.Controls.Add(Me.txtIPAddress)
        Me.GroupBox1.Controls.Add(Me.lblIPAddress)
        Me.GroupBox1.Controls.Add(Me.txtCompany)
        Me.GroupBox1.Controls.Add(Me.lblCompany)
        Me.GroupBox1.Controls.Add(Me.txtPassword)
        Me.GroupBox1.Controls.Add(Me.lblPassword)
        Me.GroupBox1.Controls.Add(Me.txtName)
        Me.GroupBox1.Controls.Add(Me.lblName)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 48)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(224, 144)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'txtRetypePW
        '
        Me.txtRetypePW.Location = New System.Drawing.Point(96, 176)
        Me.txtRetypePW.Name = "txtRetypePW"
        Me.txtRetypePW.PasswordChar = "*"c
        Me.txtRetypePW.Size = New System.Drawing.Size(112, 20)
        Me.txtRetypePW.TabIndex = 5
        Me.txtRetypePW.TabStop = False
        '
        'lblRetypePW
        '
        Me.lblRetypePW.Location = New System.Drawing.Point(8, 176)
        Me.lblRetypePW.Name = "lblRetypePW"
        Me.lblRetypePW.Size = New System.Drawing.Size(64, 16)
        Me.lblRetypePW.TabIndex = 10
        Me.lblRetypePW.Text = "Retype:"
        '
        'txtNewPW
        '
        Me.txtNewPW.Location = New System.Drawing.Point(96, 144)
        Me.txtNewPW.Name = "txtNewPW"
        Me.txtNewPW.PasswordChar = "*"c
        Me.txtNewPW.Size = New System.Drawing.Size(112, 20)
        Me.txtNewPW.TabIndex = 4
        Me.txtNewPW.TabStop = False
        '
        'lblNewPW
        '
        Me.lblNewPW.Location = New System.Drawing.Point(8, 144)
        Me.lblNewPW.Name = "lblNewPW"
        Me.lblNewPW.Size = New System.Drawing.Size(88, 16)
        Me.lblNewPW.TabIndex = 8
        Me.lblNewPW.Text = "New Password:"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Location = New System.Drawing.Point(96, 112)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(112, 20)
        Me.txtIPAddress.TabIndex = 3
        '
        'lblIPAddress
        '
        Me.lblIPAddress.Location = New System.Drawing.Point(8, 112)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(64, 16)
        Me.lblIPAddress.TabIndex = 6
        Me.lblIPAddress.Text = "IP Address:"
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(96, 80)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(112, 20)
        Me.txtCompany.TabIndex = 2
        '
        'lblCompany
        '
        Me.lblCompany.Location = New System.Drawing.Point(8, 80)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(64, 16)
        Me.lblCompany.TabIndex = 4
        Me.lblCompany.Text = "Company:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(96, 48)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = "*"c
        Me.txtPassword.Size = New System.Drawing.Size(112, 20)
        Me.txtPassword.TabIndex = 1
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(8, 48)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(64, 16)
        Me.lblPassword.TabIndex = 2
        Me.lblPassword.Text = "Password:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(96, 16)
        Me.txtName.MaxLength = 8
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(112, 20)
        Me.txtName.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, 16)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(64, 16)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(240, 88)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "C&ancel"
        '
        'cmdChangePW
        '
        Me.cmdChangePW.Location = New System.Drawing.Point(240, 120)
        Me.cmdChangePW.Name = "cmdChangePW"
        Me.cmdChangePW.Size = New System.Drawing.Size(72, 48)
        Me.cmdChangePW.TabIndex = 2
        Me.cmdChangePW.Text = "Change &Password"
        '
        'lblPWInfo
        '
        Me.lblPWInfo.Location = New System.Drawing.Point(8, 224)
        Me.lblPWInfo.Name = "lblPWInfo"
        Me.lblPWInfo.Size = New System.Drawing.Size(304, 56)
        Me.lblPWInfo.TabIndex = 11
        Me.lblPWInfo.Text = "The minimum length for a password is 4."
        Me.lblPWInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(9, 8)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(304, 32)
        Me.lblDescription.TabIndex = 12
        Me.lblDescription.Text = "Enter your credentials to logon to the AMS Server"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CmdLogin
        '
        Me.CmdLogin.Location = New System.Drawing.Point(240, 55)
        Me.CmdLogin.Name = "CmdLogin"
        Me.CmdLogin.Size = New System.Drawing.Size(72, 23)
        Me.CmdLogin.TabIndex = 14
        Me.CmdLogin.Text = "&Login"
        '
        'pbKeyboard
        '
        Me.pbKeyboard.BackColor = System.Drawing.SystemColors.Control
        Me.pbKeyboard.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbKeyboard.Image = CType(resources.GetObject("pbKeyboard.Image"), System.Drawing.Image)
        Me.pbKeyboard.Location = New System.Drawing.Point(258, 174)
        Me.pbKeyboard.Name = "pbKeyboard"
        Me.pbKeyboard.Size = New System.Drawing.Size(38, 20)
        Me.pbKeyboard.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbKeyboard.TabIndex = 15
        Me.pbKeyboard.TabStop = False
        '
        'Login
        '
        Me.AcceptButton = Me.CmdLogin
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(322, 200)
        Me.Controls.Add(Me.pbKeyboard)
        Me.Controls.Add(Me.CmdLogin)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.cmdChangePW)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblPWInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Login"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Login"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbKeyboard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtCompany As System.Windows.Forms.TextBox
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents cmdChangePW As System.Windows.Forms.Button
    Friend WithEvents lblIPAddress As System.Windows.Forms.Label
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtNewPW As System.Windows.Forms.TextBox
    Friend WithEvents lblNewPW As System.Windows.Forms.Label
    Friend WithEvents txtRetypePW As System.Windows.Forms.TextBox
    Friend WithEvents lblRetypePW As System.Windows.Forms.Label
    Friend WithEvents lblPWInfo As System.Windows.Forms.Label
    Friend WithEvents CmdLogin As System.Windows.Forms.Button
    Friend WithEvents pbKeyboard As SoltaVel.draderexKeyboardIcon
    Friend WithEvents lblDescription As System.Windows.Forms.Label
End Class

Partial Class ConnectOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtCompany As System.Windows.Forms.TextBox
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents pbKeyboard As SoltaVel.draderexKeyboardIcon
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents chkSavePW As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSaveAs As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents chkCreateIcon As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSaveAsDefault As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents lblPW As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConnectOptions))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkCreateIcon = New System.Windows.Forms.CheckBox()
        Me.chkSavePW = New System.Windows.Forms.CheckBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPW = New System.Windows.Forms.Label()
        Me.txtUserID = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSaveAs = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdSaveAsDefault = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.pbKeyboard = New SoltaVel.draderexKeyboardIcon()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbKeyboard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkCreateIcon)
        Me.GroupBox1.Controls.Add(Me.chkSavePW)
        Me.GroupBox1.Controls.Add(Me.txtPassword)
        Me.GroupBox1.Controls.Add(Me.lblPW)
        Me.GroupBox1.Controls.Add(Me.txtUserID)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtPort)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtIPAddress)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtCompany)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(224, 176)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'chkCreateIcon
        '
        Me.HelpProvider1.SetHelpString(Me.chkCreateIcon, "Create Desktop Icon creates an Draderex Icon on your Windows Desktop for this Connecti" & _
                "on.")
        Me.chkCreateIcon.Location = New System.Drawing.Point(16, 152)
        Me.chkCreateIcon.Name = "chkCreateIcon"
        Me.HelpProvider1.SetShowHelp(Me.chkCreateIcon, True)
        Me.chkCreateIcon.Size = New System.Drawing.Size(200, 16)
        Me.chkCreateIcon.TabIndex = 5
        Me.chkCreateIcon.Text = "Create Desktop Icon"
        '
        'chkSavePW
        '
        Me.chkSavePW.Enabled = False
        Me.HelpProvider1.SetHelpString(Me.chkSavePW, "Save Passwords encrypts the saved password for security.")
        Me.chkSavePW.Location = New System.Drawing.Point(16, 176)
        Me.chkSavePW.Name = "chkSavePW"
        Me.HelpProvider1.SetShowHelp(Me.chkSavePW, True)
        Me.chkSavePW.Size = New System.Drawing.Size(176, 24)
        Me.chkSavePW.TabIndex = 5
        Me.chkSavePW.Text = "Save Passwords (Encrypted)"
        Me.chkSavePW.Visible = False
        '
        'txtPassword
        '
        Me.HelpProvider1.SetHelpString(Me.txtPassword, "The Password is the Password you use to the login to the Company. This is required" & _
                ".")
        Me.txtPassword.Location = New System.Drawing.Point(104, 120)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.HelpProvider1.SetShowHelp(Me.txtPassword, True)
        Me.txtPassword.Size = New System.Drawing.Size(104, 20)
        Me.txtPassword.TabIndex = 4
        Me.txtPassword.Tag = "Password"
        '
        'lblPW
        '
        Me.lblPW.Location = New System.Drawing.Point(16, 120)
        Me.lblPW.Name = "lblPW"
        Me.lblPW.Size = New System.Drawing.Size(56, 16)
        Me.lblPW.TabIndex = 10
        Me.lblPW.Text = "Password:"
        '
        'txtUserID
        '
        Me.HelpProvider1.SetHelpString(Me.txtUserID, "The User ID is the User Name you use to login to the Company. This is required.")
        Me.txtUserID.Location = New System.Drawing.Point(104, 96)
        Me.txtUserID.MaxLength = 8
        Me.txtUserID.Name = "txtUserID"
        Me.HelpProvider1.SetShowHelp(Me.txtUserID, True)
        Me.txtUserID.Size = New System.Drawing.Size(104, 20)
        Me.txtUserID.TabIndex = 3
        Me.txtUserID.Tag = "UserID"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 96)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "User ID:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 72)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Company:"
        '
        'txtPort
        '
        Me.HelpProvider1.SetHelpString(Me.txtPort, "The Optional Port is not required.")
        Me.txtPort.Location = New System.Drawing.Point(104, 48)
        Me.txtPort.Name = "txtPort"
        Me.HelpProvider1.SetShowHelp(Me.txtPort, True)
        Me.txtPort.Size = New System.Drawing.Size(104, 20)
        Me.txtPort.TabIndex = 1
        Me.txtPort.Tag = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Port:"
        '
        'txtIPAddress
        '
        Me.HelpProvider1.SetHelpString(Me.txtIPAddress, "The IP Address is the address of the DRADEREX Server you are connecting to. This is re" & _
                "quired.")
        Me.txtIPAddress.Location = New System.Drawing.Point(104, 24)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.HelpProvider1.SetShowHelp(Me.txtIPAddress, True)
        Me.txtIPAddress.Size = New System.Drawing.Size(104, 20)
        Me.txtIPAddress.TabIndex = 0
        Me.txtIPAddress.Tag = "IPAddress"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "IP Address:"
        '
        'txtCompany
        '
        Me.HelpProvider1.SetHelpString(Me.txtCompany, "The Company is the Company you want to login to. This is required.")
        Me.txtCompany.Location = New System.Drawing.Point(104, 72)
        Me.txtCompany.Name = "txtCompany"
        Me.HelpProvider1.SetShowHelp(Me.txtCompany, True)
        Me.txtCompany.Size = New System.Drawing.Size(104, 20)
        Me.txtCompany.TabIndex = 2
        Me.txtCompany.Tag = "Company"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.HelpProvider1.SetHelpString(Me.cmdCancel, "Cancels this Dialog.")
        Me.cmdCancel.Location = New System.Drawing.Point(240, 136)
        Me.cmdCancel.Name = "cmdCancel"
        Me.HelpProvider1.SetShowHelp(Me.cmdCancel, True)
        Me.cmdCancel.Size = New System.Drawing.Size(80, 24)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "C&ancel"
        '
        'cmdSaveAs
        '
        Me.HelpProvider1.SetHelpString(Me.cmdSaveAs, "Save As allows you to choose a name for this connection.")
        Me.cmdSaveAs.Location = New System.Drawing.Point(240, 16)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.HelpProvider1.SetShowHelp(Me.cmdSaveAs, True)
        Me.cmdSaveAs.Size = New System.Drawing.Size(80, 24)
        Me.cmdSaveAs.TabIndex = 10
        Me.cmdSaveAs.Text = "&Save As..."
        '
        'cmdSave
        '
        Me.HelpProvider1.SetHelpString(Me.cmdSave, "Save allows you to save any changes made to this connection.")
        Me.cmdSave.Location = New System.Drawing.Point(240, 48)
        Me.cmdSave.Name = "cmdSave"
        Me.HelpProvider1.SetShowHelp(Me.cmdSave, True)
        Me.cmdSave.Size = New System.Drawing.Size(80, 24)
        Me.cmdSave.TabIndex = 11
        Me.cmdSave.Text = "Sa&ve"
        '
        'cmdSaveAsDefault
        '
        Me.HelpProvider1.SetHelpString(Me.cmdSaveAsDefault, resources.GetString("cmdSaveAsDefault.HelpString"))
        Me.cmdSaveAsDefault.Location = New System.Drawing.Point(240, 80)
        Me.cmdSaveAsDefault.Name = "cmdSaveAsDefault"
        Me.HelpProvider1.SetShowHelp(Me.cmdSaveAsDefault, True)
        Me.cmdSaveAsDefault.Size = New System.Drawing.Size(80, 48)
        Me.cmdSaveAsDefault.TabIndex = 12
        Me.cmdSaveAsDefault.Text = "Save As &Default Connection"
        '
        'pbKeyboard
        '
        Me.pbKeyboard.BackColor = System.Drawing.SystemColors.Control
        Me.pbKeyboard.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbKeyboard.Image = CType(resources.GetObject("pbKeyboard.Image"), System.Drawing.Image)
        Me.pbKeyboard.Location = New System.Drawing.Point(260, 165)
        Me.pbKeyboard.Name = "pbKeyboard"
        Me.pbKeyboard.Size = New System.Drawing.Size(38, 20)
        Me.pbKeyboard.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbKeyboard.TabIndex = 14
        Me.pbKeyboard.TabStop = False
        '
        'ConnectOptions
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(330, 192)
        Me.Controls.Add(Me.pbKeyboard)
        Me.Controls.Add(Me.cmdSaveAsDefault)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpString(Me, "Connection Properties enables you to setup new connections or edit existing conne" & _
                "ctions.")
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConnectOptions"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Connection Properties"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbKeyboard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardSpoolFile
    Inherits SoltaVel.AssistorTextBoxForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents chkPreview As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrint As System.Windows.Forms.CheckBox
    Friend WithEvents chkEmail As System.Windows.Forms.CheckBox
    Friend WithEvents chkInbox As System.Windows.Forms.CheckBox
    Friend WithEvents cboPrinters As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkDistList As System.Windows.Forms.CheckBox
    Friend WithEvents txtDistList As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.chkPreview = New System.Windows.Forms.CheckBox
        Me.chkPrint = New System.Windows.Forms.CheckBox
        Me.chkDistList = New System.Windows.Forms.CheckBox
        Me.txtDistList = New System.Windows.Forms.TextBox
        Me.chkEmail = New System.Windows.Forms.CheckBox
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboPrinters = New System.Windows.Forms.ComboBox
        Me.chkInbox = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkPreview
        '
        Me.chkPreview.Location = New System.Drawing.Point(64, 96)
        Me.chkPreview.Name = "chkPreview"
        Me.chkPreview.Size = New System.Drawing.Size(64, 24)
        Me.chkPreview.TabIndex = 1
        Me.chkPreview.Text = "Pre&view"
        '
        'chkPrint
        '
        Me.chkPrint.Location = New System.Drawing.Point(144, 96)
        Me.chkPrint.Name = "chkPrint"
        Me.chkPrint.Size = New System.Drawing.Size(56, 24)
        Me.chkPrint.TabIndex = 2
        Me.chkPrint.Text = "&Print"
        '
        'chkDistList
        '
        Me.chkDistList.Location = New System.Drawing.Point(16, 216)
        Me.chkDistList.Name = "chkDistList"
        Me.chkDistList.Size = New System.Drawing.Size(256, 24)
        Me.chkDistList.TabIndex = 3
        Me.chkDistList.Text = "&Distribution List:"
        '
        'txtDistList
        '
        Me.txtDistList.Location = New System.Drawing.Point(40, 240)
        Me.txtDistList.Multiline = True
        Me.txtDistList.Name = "txtDistList"
        Me.txtDistList.Size = New System.Drawing.Size(224, 40)
        Me.txtDistList.TabIndex = 4
        Me.txtDistList.Text = ""
        '
        'chkEmail
        '
        Me.chkEmail.Location = New System.Drawing.Point(16, 136)
        Me.chkEmail.Name = "chkEmail"
        Me.chkEmail.Size = New System.Drawing.Size(144, 24)
        Me.chkEmail.TabIndex = 5
        Me.chkEmail.Text = "&Email To:"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(40, 160)
        Me.txtEmail.Multiline = True
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(224, 40)
        Me.txtEmail.TabIndex = 6
        Me.txtEmail.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cboPrinters)
        Me.GroupBox1.Controls.Add(Me.chkInbox)
        Me.GroupBox1.Controls.Add(Me.chkDistList)
        Me.GroupBox1.Controls.Add(Me.txtDistList)
        Me.GroupBox1.Controls.Add(Me.txtEmail)
        Me.GroupBox1.Controls.Add(Me.chkEmail)
        Me.GroupBox1.Controls.Add(Me.chkPrint)
        Me.GroupBox1.Controls.Add(Me.chkPreview)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(280, 296)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Printers:"
        '
        'cboPrinters
        '
        Me.cboPrinters.Location = New System.Drawing.Point(64, 64)
        Me.cboPrinters.Name = "cboPrinters"
        Me.cboPrinters.Size = New System.Drawing.Size(184, 21)
        Me.cboPrinters.TabIndex = 8
        Me.cboPrinters.Text = "Printers"
        '
        'chkInbox
        '
        Me.chkInbox.Location = New System.Drawing.Point(16, 24)
        Me.chkInbox.Name = "chkInbox"
        Me.chkInbox.Size = New System.Drawing.Size(144, 24)
        Me.chkInbox.TabIndex = 7
        Me.chkInbox.Text = "&Inbox Only"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(296, 16)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(296, 48)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "C&ancel"
        '
        'WizardSpoolFile
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(378, 316)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "WizardSpoolFile"
        Me.ShowInTaskbar = False
        Me.Text = "Delivery Instructions"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class

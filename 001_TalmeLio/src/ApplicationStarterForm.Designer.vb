Partial Class ApplicationStarterForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mgbApplication As System.Windows.Forms.GroupBox
    Friend WithEvents mlblPrompt As System.Windows.Forms.Label
    Friend WithEvents mbtnOK As System.Windows.Forms.Button
    Friend WithEvents mrbExcel As System.Windows.Forms.RadioButton
    Friend WithEvents mrbWord As System.Windows.Forms.RadioButton
    Friend WithEvents mrbWordpad As System.Windows.Forms.RadioButton
    Friend WithEvents mrbAcrobatReader As System.Windows.Forms.RadioButton
    Friend WithEvents mrbEMail As System.Windows.Forms.RadioButton
    Friend WithEvents mrbZipAndEMail As System.Windows.Forms.RadioButton
    Friend WithEvents mrbNone As System.Windows.Forms.RadioButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mlblPrompt = New System.Windows.Forms.Label()
        Me.mbtnOK = New System.Windows.Forms.Button()
        Me.mgbApplication = New System.Windows.Forms.GroupBox()
        Me.mrbNone = New System.Windows.Forms.RadioButton()
        Me.mrbZipAndEMail = New System.Windows.Forms.RadioButton()
        Me.mrbEMail = New System.Windows.Forms.RadioButton()
        Me.mrbAcrobatReader = New System.Windows.Forms.RadioButton()
        Me.mrbWordpad = New System.Windows.Forms.RadioButton()
        Me.mrbWord = New System.Windows.Forms.RadioButton()
        Me.mrbExcel = New System.Windows.Forms.RadioButton()
        Me.mgbApplication.SuspendLayout()
        Me.SuspendLayout()
        '
        'mlblPrompt
        '
        Me.mlblPrompt.Location = New System.Drawing.Point(13, 14)
        Me.mlblPrompt.Name = "mlblPrompt"
        Me.mlblPrompt.Size = New System.Drawing.Size(267, 48)
        Me.mlblPrompt.TabIndex = 0
        Me.mlblPrompt.Text = "Select an application to start and read the file which was just exported.  To not" & _
            " start any application, select ""None"".  Then click OK."
        '
        'mbtnOK
        '
        Me.mbtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.mbtnOK.Location = New System.Drawing.Point(300, 14)
        Me.mbtnOK.Name = "mbtnOK"
        Me.mbtnOK.Size = New System.Drawing.Size(93, 28)
        Me.mbtnOK.TabIndex = 1
        Me.mbtnOK.Text = "OK"
        '
        'mgbApplication
        '
        Me.mgbApplication.Controls.Add(Me.mrbNone)
        Me.mgbApplication.Controls.Add(Me.mrbZipAndEMail)
        Me.mgbApplication.Controls.Add(Me.mrbEMail)
        Me.mgbApplication.Controls.Add(Me.mrbAcrobatReader)
        Me.mgbApplication.Controls.Add(Me.mrbWordpad)
        Me.mgbApplication.Controls.Add(Me.mrbWord)
        Me.mgbApplication.Controls.Add(Me.mrbExcel)
        Me.mgbApplication.Location = New System.Drawing.Point(20, 76)
        Me.mgbApplication.Name = "mgbApplication"
        Me.mgbApplication.Size = New System.Drawing.Size(260, 229)
        Me.mgbApplication.TabIndex = 2
        Me.mgbApplication.TabStop = False
        Me.mgbApplication.Text = "Startup Application Name"
        '
        'mrbNone
        '
        Me.mrbNone.Location = New System.Drawing.Point(13, 194)
        Me.mrbNone.Name = "mrbNone"
        Me.mrbNone.Size = New System.Drawing.Size(160, 21)
        Me.mrbNone.TabIndex = 6
        Me.mrbNone.Tag = "7"
        Me.mrbNone.Text = "&None"
        '
        'mrbZipAndEMail
        '
        Me.mrbZipAndEMail.Location = New System.Drawing.Point(13, 166)
        Me.mrbZipAndEMail.Name = "mrbZipAndEMail"
        Me.mrbZipAndEMail.Size = New System.Drawing.Size(160, 21)
        Me.mrbZipAndEMail.TabIndex = 5
        Me.mrbZipAndEMail.Tag = "6"
        Me.mrbZipAndEMail.Text = "&Zip And Then E-Mail"
        '
        'mrbEMail
        '
        Me.mrbEMail.Location = New System.Drawing.Point(13, 139)
        Me.mrbEMail.Name = "mrbEMail"
        Me.mrbEMail.Size = New System.Drawing.Size(160, 20)
        Me.mrbEMail.TabIndex = 4
        Me.mrbEMail.Tag = "5"
        Me.mrbEMail.Text = "E-&Mail"
        '
        'mrbAcrobatReader
        '
        Me.mrbAcrobatReader.Location = New System.Drawing.Point(13, 111)
        Me.mrbAcrobatReader.Name = "mrbAcrobatReader"
        Me.mrbAcrobatReader.Size = New System.Drawing.Size(195, 21)
        Me.mrbAcrobatReader.TabIndex = 3
        Me.mrbAcrobatReader.Tag = "4"
        Me.mrbAcrobatReader.Text = "&Acrobat Professional/Reader"
        '
        'mrbWordpad
        '
        Me.mrbWordpad.Location = New System.Drawing.Point(13, 83)
        Me.mrbWordpad.Name = "mrbWordpad"
        Me.mrbWordpad.Size = New System.Drawing.Size(160, 21)
        Me.mrbWordpad.TabIndex = 2
        Me.mrbWordpad.Tag = "3"
        Me.mrbWordpad.Text = "Word&pad"
        '
        'mrbWord
        '
        Me.mrbWord.Location = New System.Drawing.Point(13, 55)
        Me.mrbWord.Name = "mrbWord"
        Me.mrbWord.Size = New System.Drawing.Size(160, 21)
        Me.mrbWord.TabIndex = 1
        Me.mrbWord.Tag = "2"
        Me.mrbWord.Text = "&Word"
        '
        'mrbExcel
        '
        Me.mrbExcel.Location = New System.Drawing.Point(13, 28)
        Me.mrbExcel.Name = "mrbExcel"
        Me.mrbExcel.Size = New System.Drawing.Size(160, 21)
        Me.mrbExcel.TabIndex = 0
        Me.mrbExcel.Tag = "1"
        Me.mrbExcel.Text = "&Excel"
        '
        'ApplicationStarterForm
        '
        Me.AcceptButton = Me.mbtnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(406, 325)
        Me.Controls.Add(Me.mgbApplication)
        Me.Controls.Add(Me.mbtnOK)
        Me.Controls.Add(Me.mlblPrompt)
        Me.Name = "ApplicationStarterForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Export Successful"
        Me.mgbApplication.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SendForm
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents mgrpFileFormat As System.Windows.Forms.GroupBox
    Friend WithEvents mrbPDF As System.Windows.Forms.RadioButton
    Friend WithEvents mrbText As System.Windows.Forms.RadioButton
    Friend WithEvents mrbARF As System.Windows.Forms.RadioButton
    Friend WithEvents mbtnOK As System.Windows.Forms.Button
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mgrpFileFormat = New System.Windows.Forms.GroupBox
        Me.mrbARF = New System.Windows.Forms.RadioButton
        Me.mrbText = New System.Windows.Forms.RadioButton
        Me.mrbPDF = New System.Windows.Forms.RadioButton
        Me.mbtnOK = New System.Windows.Forms.Button
        Me.mbtnCancel = New System.Windows.Forms.Button
        Me.mchkZip = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.mtxtRenameFileTo = New System.Windows.Forms.TextBox
        Me.mgrpFileFormat.SuspendLayout()
        Me.SuspendLayout()
        '
        'mgrpFileFormat
        '
        Me.mgrpFileFormat.Controls.Add(Me.mrbARF)
        Me.mgrpFileFormat.Controls.Add(Me.mrbText)
        Me.mgrpFileFormat.Controls.Add(Me.mrbPDF)
        Me.mgrpFileFormat.Location = New System.Drawing.Point(8, 16)
        Me.mgrpFileFormat.Name = "mgrpFileFormat"
        Me.mgrpFileFormat.Size = New System.Drawing.Size(320, 128)
        Me.mgrpFileFormat.TabIndex = 0
        Me.mgrpFileFormat.TabStop = False
        Me.mgrpFileFormat.Text = "File Format"
        '
        'mrbARF
        '
        Me.mrbARF.Location = New System.Drawing.Point(16, 56)
        Me.mrbARF.Name = "mrbARF"
        Me.mrbARF.Size = New System.Drawing.Size(168, 24)
        Me.mrbARF.TabIndex = 1
        Me.mrbARF.Text = "ARF (AMS Report)"
        '
        'mrbText
        '
        Me.mrbText.Location = New System.Drawing.Point(16, 88)
        Me.mrbText.Name = "mrbText"
        Me.mrbText.Size = New System.Drawing.Size(168, 24)
        Me.mrbText.TabIndex = 2
        Me.mrbText.Text = "TXT (Text)"
        '
        'mrbPDF
        '
        Me.mrbPDF.Location = New System.Drawing.Point(16, 24)
        Me.mrbPDF.Name = "mrbPDF"
        Me.mrbPDF.Size = New System.Drawing.Size(272, 24)
        Me.mrbPDF.TabIndex = 0
        Me.mrbPDF.Text = "PDF (Adobe Portable Document Format)"
        '
        'mbtnOK
        '
        Me.mbtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnOK.Location = New System.Drawing.Point(344, 16)
        Me.mbtnOK.Name = "mbtnOK"
        Me.mbtnOK.Size = New System.Drawing.Size(75, 23)
        Me.mbtnOK.TabIndex = 3
        Me.mbtnOK.Text = "OK"
        '
        'mbtnCancel
        '
        Me.mbtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnCancel.Location = New System.Drawing.Point(344, 48)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.mbtnCancel.TabIndex = 4
        Me.mbtnCancel.Text = "Cancel"
        '
        'mchkZip
        '
        Me.mchkZip.Location = New System.Drawing.Point(24, 160)
        Me.mchkZip.Name = "mchkZip"
        Me.mchkZip.Size = New System.Drawing.Size(104, 24)
        Me.mchkZip.TabIndex = 1
        Me.mchkZip.Text = "Zip"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 200)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Rename File To:"
        '
        'mtxtRenameFileTo
        '
        Me.mtxtRenameFileTo.Location = New System.Drawing.Point(8, 224)
        Me.mtxtRenameFileTo.Name = "mtxtRenameFileTo"
        Me.mtxtRenameFileTo.Size = New System.Drawing.Size(320, 20)
        Me.mtxtRenameFileTo.TabIndex = 2
        '
        'SendForm
        '
        Me.AcceptButton = Me.mbtnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.mbtnCancel
        Me.ClientSize = New System.Drawing.Size(432, 254)
        Me.Controls.Add(Me.mtxtRenameFileTo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.mchkZip)
        Me.Controls.Add(Me.mbtnCancel)
        Me.Controls.Add(Me.mbtnOK)
        Me.Controls.Add(Me.mgrpFileFormat)
        Me.Name = "SendForm"
        Me.Text = "Send Report"
        Me.mgrpFileFormat.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mchkZip As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents mtxtRenameFileTo As System.Windows.Forms.TextBox
End Class

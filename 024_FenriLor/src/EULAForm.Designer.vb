<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EULAForm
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
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents mrbIAgree As System.Windows.Forms.RadioButton
    Friend WithEvents mrbIDoNotAgree As System.Windows.Forms.RadioButton
    Friend WithEvents mbtnContinue As System.Windows.Forms.Button
    Friend WithEvents mrtbEULAAgreement As System.Windows.Forms.RichTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EULAForm))
        Me.mrtbEULAAgreement = New System.Windows.Forms.RichTextBox()
        Me.mbtnCancel = New System.Windows.Forms.Button()
        Me.mbtnContinue = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.mrbIDoNotAgree = New System.Windows.Forms.RadioButton()
        Me.mrbIAgree = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mrtbEULAAgreement
        '
        Me.mrtbEULAAgreement.Location = New System.Drawing.Point(8, 104)
        Me.mrtbEULAAgreement.Name = "mrtbEULAAgreement"
        Me.mrtbEULAAgreement.Size = New System.Drawing.Size(480, 272)
        Me.mrtbEULAAgreement.TabIndex = 0
        Me.mrtbEULAAgreement.Text = ""
        '
        'mbtnCancel
        '
        Me.mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnCancel.Location = New System.Drawing.Point(392, 56)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(102, 26)
        Me.mbtnCancel.TabIndex = 7
        Me.mbtnCancel.Text = "Cancel"
        '
        'mbtnContinue
        '
        Me.mbtnContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnContinue.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.mbtnContinue.Location = New System.Drawing.Point(392, 16)
        Me.mbtnContinue.Name = "mbtnContinue"
        Me.mbtnContinue.Size = New System.Drawing.Size(102, 28)
        Me.mbtnContinue.TabIndex = 6
        Me.mbtnContinue.Text = "Continue"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.mrbIDoNotAgree)
        Me.GroupBox1.Controls.Add(Me.mrbIAgree)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 384)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(488, 56)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Acknowledgement"
        '
        'mrbIDoNotAgree
        '
        Me.mrbIDoNotAgree.BackColor = System.Drawing.SystemColors.Control
        Me.mrbIDoNotAgree.Checked = True
        Me.mrbIDoNotAgree.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mrbIDoNotAgree.Location = New System.Drawing.Point(288, 24)
        Me.mrbIDoNotAgree.Name = "mrbIDoNotAgree"
        Me.mrbIDoNotAgree.Size = New System.Drawing.Size(184, 24)
        Me.mrbIDoNotAgree.TabIndex = 1
        Me.mrbIDoNotAgree.TabStop = True
        Me.mrbIDoNotAgree.Text = "I DO NOT AGREE"
        Me.mrbIDoNotAgree.UseVisualStyleBackColor = False
        '
        'mrbIAgree
        '
        Me.mrbIAgree.BackColor = System.Drawing.SystemColors.Control
        Me.mrbIAgree.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mrbIAgree.Location = New System.Drawing.Point(16, 24)
        Me.mrbIAgree.Name = "mrbIAgree"
        Me.mrbIAgree.Size = New System.Drawing.Size(192, 24)
        Me.mrbIAgree.TabIndex = 0
        Me.mrbIAgree.Text = "I AGREE"
        Me.mrbIAgree.UseVisualStyleBackColor = False
        '
        'EULAForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 446)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.mbtnCancel)
        Me.Controls.Add(Me.mbtnContinue)
        Me.Controls.Add(Me.mrtbEULAAgreement)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EULAForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "EULAForm"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class

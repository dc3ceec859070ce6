<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToolbarMaintOfOneItem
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ToolbarMaintOfOneItem))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.txtShortText = New System.Windows.Forms.TextBox()
        Me.cmdChangeIcon = New System.Windows.Forms.Button()
        Me.rbShortText = New System.Windows.Forms.RadioButton()
        Me.rbIcon = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(349, 220)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(48, 24)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Location = New System.Drawing.Point(406, 220)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(48, 24)
        Me.cmdOk.TabIndex = 9
        Me.cmdOk.Text = "&Ok"
        '
        'lblTitle
        '
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(442, 51)
        Me.lblTitle.TabIndex = 10
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ToolStrip)
        Me.GroupBox1.Controls.Add(Me.txtShortText)
        Me.GroupBox1.Controls.Add(Me.cmdChangeIcon)
        Me.GroupBox1.Controls.Add(Me.rbShortText)
        Me.GroupBox1.Controls.Add(Me.rbIcon)
        Me.GroupBox1.Location = New System.Drawing.Point(86, 71)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(295, 140)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Icon or Short Text"
        '
        'ToolStrip
        '
        Me.ToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1})
        Me.ToolStrip.Location = New System.Drawing.Point(36, 55)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(35, 25)
        Me.ToolStrip.TabIndex = 5
        Me.ToolStrip.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'txtShortText
        '
        Me.txtShortText.Location = New System.Drawing.Point(159, 63)
        Me.txtShortText.Name = "txtShortText"
        Me.txtShortText.Size = New System.Drawing.Size(73, 20)
        Me.txtShortText.TabIndex = 4
        '
        'cmdChangeIcon
        '
        Me.cmdChangeIcon.Location = New System.Drawing.Point(21, 94)
        Me.cmdChangeIcon.Name = "cmdChangeIcon"
        Me.cmdChangeIcon.Size = New System.Drawing.Size(84, 23)
        Me.cmdChangeIcon.TabIndex = 3
        Me.cmdChangeIcon.Text = "Change Icon"
        Me.cmdChangeIcon.UseVisualStyleBackColor = True
        '
        'rbShortText
        '
        Me.rbShortText.AutoSize = True
        Me.rbShortText.Location = New System.Drawing.Point(147, 24)
        Me.rbShortText.Name = "rbShortText"
        Me.rbShortText.Size = New System.Drawing.Size(111, 17)
        Me.rbShortText.TabIndex = 1
        Me.rbShortText.TabStop = True
        Me.rbShortText.Text = "Display Short Text"
        Me.rbShortText.UseVisualStyleBackColor = True
        '
        'rbIcon
        '
        Me.rbIcon.AutoSize = True
        Me.rbIcon.Location = New System.Drawing.Point(34, 24)
        Me.rbIcon.Name = "rbIcon"
        Me.rbIcon.Size = New System.Drawing.Size(83, 17)
        Me.rbIcon.TabIndex = 0
        Me.rbIcon.TabStop = True
        Me.rbIcon.Text = "Display Icon"
        Me.rbIcon.UseVisualStyleBackColor = True
        '
        'ToolbarMaintOfOneItem
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(466, 253)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ToolbarMaintOfOneItem"
        Me.Text = "ToolBar Item Maintanence"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtShortText As System.Windows.Forms.TextBox
    Friend WithEvents cmdChangeIcon As System.Windows.Forms.Button
    Friend WithEvents rbShortText As System.Windows.Forms.RadioButton
    Friend WithEvents rbIcon As System.Windows.Forms.RadioButton
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
End Class

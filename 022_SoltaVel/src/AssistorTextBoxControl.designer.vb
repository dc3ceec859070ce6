Partial Class AssistorTextBoxControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Protected WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents cmdCloseBtn As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents pnlCaption As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblCaption = New System.Windows.Forms.Label
        Me.cmdCloseBtn = New System.Windows.Forms.Button
        Me.pnlCaption = New System.Windows.Forms.Panel
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.pnlCaption.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(333, 17)
        Me.lblCaption.TabIndex = 2
        Me.lblCaption.Text = "Caption"
        '
        'cmdCloseBtn
        '
        Me.cmdCloseBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCloseBtn.BackColor = System.Drawing.Color.Red
        Me.cmdCloseBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCloseBtn.ForeColor = System.Drawing.Color.White
        Me.cmdCloseBtn.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdCloseBtn.Location = New System.Drawing.Point(362, -3)
        Me.cmdCloseBtn.Name = "cmdCloseBtn"
        Me.cmdCloseBtn.Size = New System.Drawing.Size(22, 20)
        Me.cmdCloseBtn.TabIndex = 3
        Me.cmdCloseBtn.Text = "X"
        Me.cmdCloseBtn.UseVisualStyleBackColor = False
        '
        'pnlCaption
        '
        Me.pnlCaption.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.pnlCaption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCaption.Controls.Add(Me.cmdCloseBtn)
        Me.pnlCaption.Controls.Add(Me.lblCaption)
        Me.pnlCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCaption.Location = New System.Drawing.Point(0, 0)
        Me.pnlCaption.Name = "pnlCaption"
        Me.pnlCaption.Size = New System.Drawing.Size(384, 17)
        Me.pnlCaption.TabIndex = 4
        '
        'AssistorTextBoxControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.pnlCaption)
        Me.Name = "AssistorTextBoxControl"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Size = New System.Drawing.Size(384, 304)
        Me.pnlCaption.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class

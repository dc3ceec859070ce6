Partial Class amsModalControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents cmdCloseBtn As System.Windows.Forms.Button
    Friend WithEvents pnlCaption As System.Windows.Forms.Panel
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlBody = New System.Windows.Forms.Panel
        Me.lblCaption = New System.Windows.Forms.Label
        Me.cmdCloseBtn = New System.Windows.Forms.Button
        Me.pnlCaption = New System.Windows.Forms.Panel
        Me.pnlCaption.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 17)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(384, 287)
        Me.pnlBody.TabIndex = 1
        '
        'lblCaption
        '
        Me.lblCaption.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(352, 16)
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
        'amsModalControl
        '
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlCaption)
        Me.Name = "amsModalControl"
        Me.Size = New System.Drawing.Size(384, 304)
        Me.pnlCaption.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInfo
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
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.CheckBufferCtlsOnly = New System.Windows.Forms.CheckBox()
        Me.cmdKedit = New System.Windows.Forms.Button()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.CheckBufferCtlsOnly)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cmdKedit)
        Me.SplitContainer1.Size = New System.Drawing.Size(1292, 648)
        Me.SplitContainer1.SplitterDistance = 52
        Me.SplitContainer1.TabIndex = 0
        '
        'CheckBufferCtlsOnly
        '
        Me.CheckBufferCtlsOnly.AutoSize = True
        Me.CheckBufferCtlsOnly.Checked = True
        Me.CheckBufferCtlsOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBufferCtlsOnly.Location = New System.Drawing.Point(194, 20)
        Me.CheckBufferCtlsOnly.Name = "CheckBufferCtlsOnly"
        Me.CheckBufferCtlsOnly.Size = New System.Drawing.Size(248, 17)
        Me.CheckBufferCtlsOnly.TabIndex = 1
        Me.CheckBufferCtlsOnly.Text = "Only show controls that are in the screen buffer"
        Me.CheckBufferCtlsOnly.UseVisualStyleBackColor = True
        '
        'cmdKedit
        '
        Me.cmdKedit.Location = New System.Drawing.Point(12, 12)
        Me.cmdKedit.Name = "cmdKedit"
        Me.cmdKedit.Size = New System.Drawing.Size(155, 31)
        Me.cmdKedit.TabIndex = 0
        Me.cmdKedit.Text = "Kedit Menu Proc"
        Me.cmdKedit.UseVisualStyleBackColor = True
        '
        'FormInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1292, 648)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "FormInfo"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents C1FlexGrid1 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdKedit As System.Windows.Forms.Button
    Friend WithEvents CheckBufferCtlsOnly As System.Windows.Forms.CheckBox
End Class

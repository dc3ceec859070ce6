<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileClosingMaint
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
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdMove = New System.Windows.Forms.Button()
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cmdSaveAs = New System.Windows.Forms.Button()
        Me.cmdLeave = New System.Windows.Forms.Button()
        Me.cmdDontClose = New System.Windows.Forms.Button()
        Me.lblFileClosing = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(13, 127)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(93, 38)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Tag = "Delete"
        Me.cmdDelete.Text = "&Delete File"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(283, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "What would you like to do with the file that's being closed?"
        '
        'cmdMove
        '
        Me.cmdMove.Location = New System.Drawing.Point(111, 127)
        Me.cmdMove.Name = "cmdMove"
        Me.cmdMove.Size = New System.Drawing.Size(93, 38)
        Me.cmdMove.TabIndex = 4
        Me.cmdMove.Tag = "Move"
        Me.cmdMove.Text = "&Move File to Page..."
        Me.cmdMove.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.Location = New System.Drawing.Point(210, 127)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(93, 38)
        Me.cmdExport.TabIndex = 5
        Me.cmdExport.Tag = "Export"
        Me.cmdExport.Text = "&Export File to PDF..."
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Location = New System.Drawing.Point(112, 84)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(93, 38)
        Me.cmdSaveAs.TabIndex = 1
        Me.cmdSaveAs.Tag = "SaveAs"
        Me.cmdSaveAs.Text = "&Save As..."
        Me.cmdSaveAs.UseVisualStyleBackColor = True
        '
        'cmdLeave
        '
        Me.cmdLeave.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdLeave.Location = New System.Drawing.Point(13, 84)
        Me.cmdLeave.Name = "cmdLeave"
        Me.cmdLeave.Size = New System.Drawing.Size(93, 38)
        Me.cmdLeave.TabIndex = 0
        Me.cmdLeave.Tag = "Leave"
        Me.cmdLeave.Text = "&Leave File where it is"
        Me.cmdLeave.UseVisualStyleBackColor = True
        '
        'cmdDontClose
        '
        Me.cmdDontClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdDontClose.Location = New System.Drawing.Point(211, 84)
        Me.cmdDontClose.Name = "cmdDontClose"
        Me.cmdDontClose.Size = New System.Drawing.Size(93, 38)
        Me.cmdDontClose.TabIndex = 2
        Me.cmdDontClose.Tag = "DontClose"
        Me.cmdDontClose.Text = "Don't &Close"
        Me.cmdDontClose.UseVisualStyleBackColor = True
        '
        'lblFileClosing
        '
        Me.lblFileClosing.AutoSize = True
        Me.lblFileClosing.Location = New System.Drawing.Point(12, 36)
        Me.lblFileClosing.Name = "lblFileClosing"
        Me.lblFileClosing.Size = New System.Drawing.Size(0, 13)
        Me.lblFileClosing.TabIndex = 7
        '
        'FileClosingMaint
        '
        Me.AcceptButton = Me.cmdLeave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdLeave
        Me.ClientSize = New System.Drawing.Size(312, 170)
        Me.Controls.Add(Me.lblFileClosing)
        Me.Controls.Add(Me.cmdDontClose)
        Me.Controls.Add(Me.cmdLeave)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.cmdMove)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdDelete)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FileClosingMaint"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "File Closing Maintenance"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdDelete As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents cmdMove As Button
    Friend WithEvents cmdExport As Button
    Friend WithEvents cmdSaveAs As Button
    Friend WithEvents cmdLeave As Button
    Friend WithEvents cmdDontClose As Button
    Friend WithEvents lblFileClosing As Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionInformation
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
        Me.HelpText = New System.Windows.Forms.RichTextBox()
        Me.lvEventList = New System.Windows.Forms.ListView()
        Me.lvPropertySheet = New System.Windows.Forms.ListView()
        Me.cmdCopyToClipboard = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'HelpText
        '
        Me.HelpText.BackColor = System.Drawing.Color.SeaShell
        Me.HelpText.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpText.Location = New System.Drawing.Point(-2, 327)
        Me.HelpText.Name = "HelpText"
        Me.HelpText.Size = New System.Drawing.Size(948, 245)
        Me.HelpText.TabIndex = 2
        Me.HelpText.Text = ""
        '
        'lvEventList
        '
        Me.lvEventList.BackColor = System.Drawing.Color.SeaShell
        Me.lvEventList.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvEventList.GridLines = True
        Me.lvEventList.Location = New System.Drawing.Point(322, 1)
        Me.lvEventList.Name = "lvEventList"
        Me.lvEventList.Size = New System.Drawing.Size(624, 291)
        Me.lvEventList.TabIndex = 1
        Me.lvEventList.UseCompatibleStateImageBehavior = False
        '
        'lvPropertySheet
        '
        Me.lvPropertySheet.BackColor = System.Drawing.Color.SeaShell
        Me.lvPropertySheet.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvPropertySheet.GridLines = True
        Me.lvPropertySheet.Location = New System.Drawing.Point(-2, 1)
        Me.lvPropertySheet.Name = "lvPropertySheet"
        Me.lvPropertySheet.Size = New System.Drawing.Size(305, 291)
        Me.lvPropertySheet.TabIndex = 3
        Me.lvPropertySheet.UseCompatibleStateImageBehavior = False
        '
        'cmdCopyToClipboard
        '
        Me.cmdCopyToClipboard.Location = New System.Drawing.Point(402, 298)
        Me.cmdCopyToClipboard.Name = "cmdCopyToClipboard"
        Me.cmdCopyToClipboard.Size = New System.Drawing.Size(144, 24)
        Me.cmdCopyToClipboard.TabIndex = 4
        Me.cmdCopyToClipboard.Text = "Copy all to clipboard"
        Me.cmdCopyToClipboard.UseVisualStyleBackColor = True
        '
        'ConnectionInformation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(948, 571)
        Me.Controls.Add(Me.cmdCopyToClipboard)
        Me.Controls.Add(Me.lvPropertySheet)
        Me.Controls.Add(Me.lvEventList)
        Me.Controls.Add(Me.HelpText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Name = "ConnectionInformation"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Connection Information"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpText As System.Windows.Forms.RichTextBox
    Friend WithEvents lvEventList As System.Windows.Forms.ListView
    Friend WithEvents lvPropertySheet As System.Windows.Forms.ListView
    Friend WithEvents cmdCopyToClipboard As System.Windows.Forms.Button
End Class

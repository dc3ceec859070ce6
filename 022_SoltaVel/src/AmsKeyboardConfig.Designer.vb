<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class amsKeyboardConfig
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
        Me.chkShowKeyboardOnFieldTouch = New System.Windows.Forms.CheckBox()
        Me.chkShowKeyboardIcon = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancelMain = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'chkShowKeyboardOnFieldTouch
        '
        Me.chkShowKeyboardOnFieldTouch.ForeColor = System.Drawing.Color.White
        Me.chkShowKeyboardOnFieldTouch.Location = New System.Drawing.Point(37, 94)
        Me.chkShowKeyboardOnFieldTouch.Name = "chkShowKeyboardOnFieldTouch"
        Me.chkShowKeyboardOnFieldTouch.Size = New System.Drawing.Size(187, 24)
        Me.chkShowKeyboardOnFieldTouch.TabIndex = 12
        Me.chkShowKeyboardOnFieldTouch.Text = "Show Keyboard On Field Touch"
        '
        'chkShowKeyboardIcon
        '
        Me.chkShowKeyboardIcon.ForeColor = System.Drawing.Color.White
        Me.chkShowKeyboardIcon.Location = New System.Drawing.Point(37, 38)
        Me.chkShowKeyboardIcon.Name = "chkShowKeyboardIcon"
        Me.chkShowKeyboardIcon.Size = New System.Drawing.Size(154, 24)
        Me.chkShowKeyboardIcon.TabIndex = 11
        Me.chkShowKeyboardIcon.Text = "Show Keyboard Icon"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(37, 146)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(224, 54)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "The above settings can also be altered via" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the AMS Client's main menu.  " & _
            "Chose Options, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "AMS Client Configuration, then select the " & _
            Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Main App Settings tab." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'cmdCancelMain
        '
        Me.cmdCancelMain.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancelMain.ForeColor = System.Drawing.Color.White
        Me.cmdCancelMain.Location = New System.Drawing.Point(246, 59)
        Me.cmdCancelMain.Name = "cmdCancelMain"
        Me.cmdCancelMain.Size = New System.Drawing.Size(80, 32)
        Me.cmdCancelMain.TabIndex = 15
        Me.cmdCancelMain.Text = "&Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.ForeColor = System.Drawing.Color.White
        Me.cmdOk.Location = New System.Drawing.Point(245, 12)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 32)
        Me.cmdOk.TabIndex = 14
        Me.cmdOk.Text = "&OK"
        '
        'amsKeyboardConfig
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DimGray
        Me.CancelButton = Me.cmdCancelMain
        Me.ClientSize = New System.Drawing.Size(330, 247)
        Me.Controls.Add(Me.cmdCancelMain)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkShowKeyboardOnFieldTouch)
        Me.Controls.Add(Me.chkShowKeyboardIcon)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "amsKeyboardConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Ams Keyboard Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkShowKeyboardOnFieldTouch As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowKeyboardIcon As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancelMain As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
End Class

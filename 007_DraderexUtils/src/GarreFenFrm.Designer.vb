Partial Class GarreFenFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Releases the unmanaged resources used by the <see cref="T:System.Windows.Forms.Form"></see> and optionally releases the managed resources.
    ''' </summary>
    ''' <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents cmdCloseAndSend As System.Windows.Forms.Button
    Friend WithEvents txtErrMsg As System.Windows.Forms.TextBox
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdMoreLess As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdCloseAndSend = New System.Windows.Forms.Button()
        Me.txtErrMsg = New System.Windows.Forms.TextBox()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdMoreLess = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdCloseAndSend
        '
        Me.cmdCloseAndSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCloseAndSend.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCloseAndSend.Location = New System.Drawing.Point(411, 263)
        Me.cmdCloseAndSend.Name = "cmdCloseAndSend"
        Me.cmdCloseAndSend.Size = New System.Drawing.Size(100, 24)
        Me.cmdCloseAndSend.TabIndex = 2
        Me.cmdCloseAndSend.Text = "&Close and send"
        '
        'txtErrMsg
        '
        Me.txtErrMsg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtErrMsg.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtErrMsg.Location = New System.Drawing.Point(8, 8)
        Me.txtErrMsg.Multiline = True
        Me.txtErrMsg.Name = "txtErrMsg"
        Me.txtErrMsg.ReadOnly = True
        Me.txtErrMsg.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtErrMsg.Size = New System.Drawing.Size(540, 250)
        Me.txtErrMsg.TabIndex = 3
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrint.Location = New System.Drawing.Point(331, 263)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(75, 23)
        Me.cmdPrint.TabIndex = 5
        Me.cmdPrint.Text = "&Print"
        '
        'cmdMoreLess
        '
        Me.cmdMoreLess.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMoreLess.Location = New System.Drawing.Point(251, 263)
        Me.cmdMoreLess.Name = "cmdMoreLess"
        Me.cmdMoreLess.Size = New System.Drawing.Size(75, 23)
        Me.cmdMoreLess.TabIndex = 6
        Me.cmdMoreLess.Text = "&More"
        '
        'GarreFen
        '
        Me.AcceptButton = Me.cmdCloseAndSend
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCloseAndSend
        Me.ClientSize = New System.Drawing.Size(560, 326)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdMoreLess)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdCloseAndSend)
        Me.Controls.Add(Me.txtErrMsg)
        Me.MinimumSize = New System.Drawing.Size(360, 234)
        Me.Name = "GarreFen"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "An Error has occurred"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

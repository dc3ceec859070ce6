Partial Class About
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Protected WithEvents lblCustom As System.Windows.Forms.Label
    Protected WithEvents lblCopyright As System.Windows.Forms.Label
    Protected WithEvents lblVersion As System.Windows.Forms.Label
    Protected WithEvents lblAppInfo As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Protected WithEvents cmdMore As System.Windows.Forms.Button
    Friend WithEvents lstVersions As System.Windows.Forms.ListBox
    Protected WithEvents lblServer As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(About))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblWarning = New System.Windows.Forms.Label
        Me.lblCustom = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblAppInfo = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lstVersions = New System.Windows.Forms.ListBox
        Me.cmdMore = New System.Windows.Forms.Button
        Me.lblServer = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Location = New System.Drawing.Point(288, 208)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 29)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "&Close"
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(144, 88)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(8, 176)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(272, 80)
        Me.lblWarning.TabIndex = 13
        Me.lblWarning.Text = "Warning"
        '
        'lblCustom
        '
        Me.lblCustom.Location = New System.Drawing.Point(8, 128)
        Me.lblCustom.Name = "lblCustom"
        Me.lblCustom.Size = New System.Drawing.Size(352, 32)
        Me.lblCustom.TabIndex = 12
        Me.lblCustom.Text = "Custom"
        '
        'lblCopyright
        '
        Me.lblCopyright.Location = New System.Drawing.Point(160, 64)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(200, 32)
        Me.lblCopyright.TabIndex = 11
        Me.lblCopyright.Text = "Copyright"
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(160, 40)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(200, 16)
        Me.lblVersion.TabIndex = 10
        Me.lblVersion.Text = "Version"
        '
        'lblAppInfo
        '
        Me.lblAppInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAppInfo.Location = New System.Drawing.Point(160, 8)
        Me.lblAppInfo.Name = "lblAppInfo"
        Me.lblAppInfo.Size = New System.Drawing.Size(200, 16)
        Me.lblAppInfo.TabIndex = 9
        Me.lblAppInfo.Text = "App Info"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 160)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(352, 8)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        '
        'lstVersions
        '
        Me.lstVersions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstVersions.HorizontalScrollbar = True
        Me.lstVersions.IntegralHeight = False
        Me.lstVersions.Location = New System.Drawing.Point(8, 260)
        Me.lstVersions.Name = "lstVersions"
        Me.lstVersions.Size = New System.Drawing.Size(352, 0)
        Me.lstVersions.Sorted = True
        Me.lstVersions.TabIndex = 17
        '
        'cmdMore
        '
        Me.cmdMore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMore.Location = New System.Drawing.Point(288, 176)
        Me.cmdMore.Name = "cmdMore"
        Me.cmdMore.Size = New System.Drawing.Size(72, 29)
        Me.cmdMore.TabIndex = 18
        Me.cmdMore.Text = "&More >>"
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(160, 96)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(200, 16)
        Me.lblServer.TabIndex = 19
        Me.lblServer.Text = "Server"
        '
        'About
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(370, 272)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.cmdMore)
        Me.Controls.Add(Me.lstVersions)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.lblCustom)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblAppInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(376, 288)
        Me.Name = "About"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "About"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

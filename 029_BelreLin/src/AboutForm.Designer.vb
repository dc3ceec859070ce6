<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents mpbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents mlblVersion As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutForm))
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.mpbLogo = New System.Windows.Forms.PictureBox
        Me.mlblVersion = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        CType(Me.mpbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(373, 14)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(87, 28)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "OK"
        '
        'mpbLogo
        '
        Me.mpbLogo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.mpbLogo.Image = CType(resources.GetObject("mpbLogo.Image"), System.Drawing.Image)
        Me.mpbLogo.Location = New System.Drawing.Point(7, 7)
        Me.mpbLogo.Name = "mpbLogo"
        Me.mpbLogo.Size = New System.Drawing.Size(326, 187)
        Me.mpbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.mpbLogo.TabIndex = 3
        Me.mpbLogo.TabStop = False
        '
        'mlblVersion
        '
        Me.mlblVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mlblVersion.Location = New System.Drawing.Point(7, 208)
        Me.mlblVersion.Name = "mlblVersion"
        Me.mlblVersion.Size = New System.Drawing.Size(260, 21)
        Me.mlblVersion.TabIndex = 4
        Me.mlblVersion.Text = "Version"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(280, 208)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 21)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Copyright (c) 2002-2017 DRADEREX"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AboutForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonOK
        Me.ClientSize = New System.Drawing.Size(464, 235)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.mlblVersion)
        Me.Controls.Add(Me.mpbLogo)
        Me.Controls.Add(Me.ButtonOK)
        Me.Name = "AboutForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "About DRADEREX Report Viewer"
        CType(Me.mpbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

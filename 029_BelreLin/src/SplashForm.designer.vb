Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashForm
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
    Private components As IContainer

    Friend WithEvents mpbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents mlblProgramName As System.Windows.Forms.Label
    Friend WithEvents mlblVersion As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashForm))
        Me.mpbLogo = New System.Windows.Forms.PictureBox()
        Me.mlblProgramName = New System.Windows.Forms.Label()
        Me.mlblVersion = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.mpbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mpbLogo
        '
        Me.mpbLogo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.mpbLogo.Image = CType(resources.GetObject("mpbLogo.Image"), System.Drawing.Image)
        Me.mpbLogo.Location = New System.Drawing.Point(7, 7)
        Me.mpbLogo.Name = "mpbLogo"
        Me.mpbLogo.Size = New System.Drawing.Size(326, 187)
        Me.mpbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.mpbLogo.TabIndex = 0
        Me.mpbLogo.TabStop = False
        '
        'mlblProgramName
        '
        Me.mlblProgramName.Location = New System.Drawing.Point(340, 55)
        Me.mlblProgramName.Name = "mlblProgramName"
        Me.mlblProgramName.Size = New System.Drawing.Size(180, 21)
        Me.mlblProgramName.TabIndex = 1
        Me.mlblProgramName.Text = "DRADEREX Report Viewer"
        Me.mlblProgramName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'mlblVersion
        '
        Me.mlblVersion.Location = New System.Drawing.Point(340, 83)
        Me.mlblVersion.Name = "mlblVersion"
        Me.mlblVersion.Size = New System.Drawing.Size(180, 21)
        Me.mlblVersion.TabIndex = 2
        Me.mlblVersion.Text = "Version 2.0.8"
        Me.mlblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(340, 111)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 21)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Copyright (c) 2016 DRADEREX"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SplashForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(526, 208)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.mlblVersion)
        Me.Controls.Add(Me.mlblProgramName)
        Me.Controls.Add(Me.mpbLogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SplashForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Splash Screen"
        CType(Me.mpbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileCopyProgressForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    Friend WithEvents mlblOverallProgress As System.Windows.Forms.Label
    Friend WithEvents mgrpFile As System.Windows.Forms.GroupBox
    Friend WithEvents mlblFileNameString As System.Windows.Forms.Label
    Friend WithEvents mlblFileName As System.Windows.Forms.Label
    Friend WithEvents mProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents mOverallProgressBar As System.Windows.Forms.ProgressBar
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileCopyProgressForm))
        Me.mOverallProgressBar = New System.Windows.Forms.ProgressBar
        Me.mlblOverallProgress = New System.Windows.Forms.Label
        Me.mgrpFile = New System.Windows.Forms.GroupBox
        Me.mlblFileNameString = New System.Windows.Forms.Label
        Me.mlblFileName = New System.Windows.Forms.Label
        Me.mProgressBar = New System.Windows.Forms.ProgressBar
        Me.mgrpFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'mOverallProgressBar
        '
        Me.mOverallProgressBar.Location = New System.Drawing.Point(112, 8)
        Me.mOverallProgressBar.Name = "mOverallProgressBar"
        Me.mOverallProgressBar.Size = New System.Drawing.Size(280, 14)
        Me.mOverallProgressBar.TabIndex = 3
        '
        'mlblOverallProgress
        '
        Me.mlblOverallProgress.Location = New System.Drawing.Point(8, 8)
        Me.mlblOverallProgress.Name = "mlblOverallProgress"
        Me.mlblOverallProgress.Size = New System.Drawing.Size(96, 16)
        Me.mlblOverallProgress.TabIndex = 4
        Me.mlblOverallProgress.Text = "Overall Progress:"
        Me.mlblOverallProgress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mgrpFile
        '
        Me.mgrpFile.Controls.Add(Me.mlblFileNameString)
        Me.mgrpFile.Controls.Add(Me.mlblFileName)
        Me.mgrpFile.Controls.Add(Me.mProgressBar)
        Me.mgrpFile.Location = New System.Drawing.Point(8, 40)
        Me.mgrpFile.Name = "mgrpFile"
        Me.mgrpFile.Size = New System.Drawing.Size(384, 72)
        Me.mgrpFile.TabIndex = 5
        Me.mgrpFile.TabStop = False
        Me.mgrpFile.Text = "File"
        '
        'mlblFileNameString
        '
        Me.mlblFileNameString.Location = New System.Drawing.Point(88, 24)
        Me.mlblFileNameString.Name = "mlblFileNameString"
        Me.mlblFileNameString.Size = New System.Drawing.Size(288, 16)
        Me.mlblFileNameString.TabIndex = 5
        Me.mlblFileNameString.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mlblFileName
        '
        Me.mlblFileName.Location = New System.Drawing.Point(8, 24)
        Me.mlblFileName.Name = "mlblFileName"
        Me.mlblFileName.Size = New System.Drawing.Size(72, 16)
        Me.mlblFileName.TabIndex = 4
        Me.mlblFileName.Text = "Name:"
        Me.mlblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mProgressBar
        '
        Me.mProgressBar.Location = New System.Drawing.Point(8, 48)
        Me.mProgressBar.Name = "mProgressBar"
        Me.mProgressBar.Size = New System.Drawing.Size(368, 14)
        Me.mProgressBar.TabIndex = 3
        '
        'FileCopyProgressForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(400, 124)
        Me.ControlBox = False
        Me.Controls.Add(Me.mgrpFile)
        Me.Controls.Add(Me.mlblOverallProgress)
        Me.Controls.Add(Me.mOverallProgressBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FileCopyProgressForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Copying Installation Files"
        Me.mgrpFile.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

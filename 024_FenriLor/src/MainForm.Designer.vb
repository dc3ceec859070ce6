Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing) Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required for Windows Form Designer support
    Friend WithEvents msbMain As System.Windows.Forms.StatusBar
    Friend WithEvents mlstTasks As System.Windows.Forms.ListBox
    Friend WithEvents mbtnInstall As System.Windows.Forms.Button
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button
    Friend WithEvents mlblTaskList As System.Windows.Forms.Label

    Private components As System.ComponentModel.IContainer

    'Required by the Windows Form Designer
    '   Can be modified using the Windows Form Designer.  
    '   Do not modify using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.msbMain = New System.Windows.Forms.StatusBar()
        Me.mbtnInstall = New System.Windows.Forms.Button()
        Me.mlstTasks = New System.Windows.Forms.ListBox()
        Me.mlblTaskList = New System.Windows.Forms.Label()
        Me.mbtnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'msbMain
        '
        Me.msbMain.Location = New System.Drawing.Point(0, 273)
        Me.msbMain.Name = "msbMain"
        Me.msbMain.Size = New System.Drawing.Size(493, 25)
        Me.msbMain.TabIndex = 1
        Me.msbMain.Text = "Ready"
        '
        'mbtnInstall
        '
        Me.mbtnInstall.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnInstall.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.mbtnInstall.Location = New System.Drawing.Point(380, 14)
        Me.mbtnInstall.Name = "mbtnInstall"
        Me.mbtnInstall.Size = New System.Drawing.Size(102, 28)
        Me.mbtnInstall.TabIndex = 2
        Me.mbtnInstall.Text = "Install"
        '
        'mlstTasks
        '
        Me.mlstTasks.Enabled = False
        Me.mlstTasks.Location = New System.Drawing.Point(10, 104)
        Me.mlstTasks.Name = "mlstTasks"
        Me.mlstTasks.Size = New System.Drawing.Size(473, 121)
        Me.mlstTasks.TabIndex = 3
        '
        'mlblTaskList
        '
        Me.mlblTaskList.Location = New System.Drawing.Point(13, 76)
        Me.mlblTaskList.Name = "mlblTaskList"
        Me.mlblTaskList.Size = New System.Drawing.Size(223, 18)
        Me.mlblTaskList.TabIndex = 4
        Me.mlblTaskList.Text = "Current Task List:"
        '
        'mbtnCancel
        '
        Me.mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnCancel.Location = New System.Drawing.Point(380, 49)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(102, 26)
        Me.mbtnCancel.TabIndex = 5
        Me.mbtnCancel.Text = "Cancel"
        '
        'MainForm
        '
        Me.AcceptButton = Me.mbtnInstall
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.mbtnCancel
        Me.ClientSize = New System.Drawing.Size(493, 298)
        Me.Controls.Add(Me.mbtnCancel)
        Me.Controls.Add(Me.mlblTaskList)
        Me.Controls.Add(Me.mlstTasks)
        Me.Controls.Add(Me.mbtnInstall)
        Me.Controls.Add(Me.msbMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRADEREX Client Setup"
        Me.ResumeLayout(False)

    End Sub

End Class

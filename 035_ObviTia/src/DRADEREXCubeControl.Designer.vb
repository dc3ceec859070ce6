Partial Class DRADEREXCubeControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            If mblnDisposed = False Then
                mblnDisposed = True
                SyncLock Me
                    mintNoOfControls -= 1
                    If mintNoOfControls = 0 Then
                        DRADEREXCubeControl.DeleteLanguageFile()
                    End If
                End SyncLock
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mCubePanel As CubePanel
    Friend WithEvents mPCX As AxPivotCubeXLib.AxPivotCubeX
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DRADEREXCubeControl))
        Me.mCubePanel = New CubePanel
        Me.mPCX = New AxPivotCubeXLib.AxPivotCubeX
        Me.mCubePanel.SuspendLayout()
        CType(Me.mPCX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mCubePanel
        '
        Me.mCubePanel.DRADEREXCubeControl = Nothing
        Me.mCubePanel.Controls.Add(Me.mPCX)
        Me.mCubePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mCubePanel.Location = New System.Drawing.Point(0, 0)
        Me.mCubePanel.Name = "mCubePanel"
        Me.mCubePanel.Size = New System.Drawing.Size(352, 272)
        Me.mCubePanel.TabIndex = 0
        '
        'mPCX
        '
        Me.mPCX.ContainingControl = Me
        Me.mPCX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mPCX.Location = New System.Drawing.Point(0, 0)
        Me.mPCX.Name = "mPCX"
        Me.mPCX.OcxState = CType(resources.GetObject("mPCX.OcxState"), System.Windows.Forms.AxHost.State)
        Me.mPCX.Size = New System.Drawing.Size(352, 272)
        Me.mPCX.TabIndex = 0
        '
        'DRADEREXCubeControl
        '
        Me.Controls.Add(Me.mCubePanel)
        Me.Name = "DRADEREXCubeControl"
        Me.Size = New System.Drawing.Size(352, 272)
        Me.mCubePanel.ResumeLayout(False)
        CType(Me.mPCX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

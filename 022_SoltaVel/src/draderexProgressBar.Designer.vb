<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class draderexProgressBar
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                DestroyTimer()

                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in DraderexProgressBar:Dispose. Please save a copy of this error message and notify DRADEREX." & vbNewLine & ex.Message & vbCrLf & ex.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mPanel As System.Windows.Forms.Panel
    Friend WithEvents mProgressBar As System.Windows.Forms.ProgressBar
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mPanel = New System.Windows.Forms.Panel()
        Me.mProgressBar = New System.Windows.Forms.ProgressBar()
        Me.mbtnCancel = New System.Windows.Forms.Button()
        Me.mPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'mPanel
        '
        Me.mPanel.Controls.Add(Me.mProgressBar)
        Me.mPanel.Controls.Add(Me.mbtnCancel)
        Me.mPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mPanel.Location = New System.Drawing.Point(0, 0)
        Me.mPanel.Name = "mPanel"
        Me.mPanel.Size = New System.Drawing.Size(168, 72)
        Me.mPanel.TabIndex = 9
        '
        'mProgressBar
        '
        Me.mProgressBar.Location = New System.Drawing.Point(8, 8)
        Me.mProgressBar.Name = "mProgressBar"
        Me.mProgressBar.Size = New System.Drawing.Size(150, 22)
        Me.mProgressBar.TabIndex = 13
        '
        'mbtnCancel
        '
        Me.mbtnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.mbtnCancel.Location = New System.Drawing.Point(58, 40)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(52, 23)
        Me.mbtnCancel.TabIndex = 12
        Me.mbtnCancel.Text = "&Cancel"
        '
        'draderexProgressBar
        '
        Me.Controls.Add(Me.mPanel)
        Me.Name = "draderexProgressBar"
        Me.Size = New System.Drawing.Size(168, 72)
        Me.mPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button
End Class

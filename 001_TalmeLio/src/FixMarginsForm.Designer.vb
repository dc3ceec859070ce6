Option Strict On
Option Explicit On 

Partial Class FixMarginsForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents mbtnFix As System.Windows.Forms.Button
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button
    Friend WithEvents mlblStatement As System.Windows.Forms.Label

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mlblStatement = New System.Windows.Forms.Label
        Me.mbtnFix = New System.Windows.Forms.Button
        Me.mbtnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'mlblStatement
        '
        Me.mlblStatement.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mlblStatement.Location = New System.Drawing.Point(36, 16)
        Me.mlblStatement.Name = "mlblStatement"
        Me.mlblStatement.Size = New System.Drawing.Size(488, 64)
        Me.mlblStatement.TabIndex = 0
        Me.mlblStatement.Text = "One or more margins are set outside the printable area of the page.  Choose Fix t" & _
            "o increase the appropriate margins.  Choose Cancel to leave as is the current se" & _
            "ttings.  Page Setup will reappear, regardless of the chosen button."
        '
        'mbtnFix
        '
        Me.mbtnFix.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.mbtnFix.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.mbtnFix.Location = New System.Drawing.Point(176, 96)
        Me.mbtnFix.Name = "mbtnFix"
        Me.mbtnFix.Size = New System.Drawing.Size(96, 32)
        Me.mbtnFix.TabIndex = 1
        Me.mbtnFix.Text = "Fix"
        '
        'mbtnCancel
        '
        Me.mbtnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnCancel.Location = New System.Drawing.Point(288, 96)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(96, 32)
        Me.mbtnCancel.TabIndex = 2
        Me.mbtnCancel.Text = "Cancel"
        '
        'FixMarginsForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.mbtnCancel
        Me.ClientSize = New System.Drawing.Size(560, 144)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.mbtnCancel, Me.mbtnFix, Me.mlblStatement})
        Me.Name = "FixMarginsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fix Margins"
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class draderexMessageLabel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
            RemoveHandler Draderex.Utils.cUtils.onKeyboardIconShouldBeVisibleChanged, AddressOf ShowOrHideKeyboardIcon
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(draderexMessageLabel))
        Me.SuspendLayout()
        '
        'draderexMessageLabel
        '
        Me.Name = "draderexMessageLabel"
        '
        'LeftEndButton
        '
        Me.LeftEndButton.AllowFocus = False
        Me.LeftEndButton.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.LeftEndButton.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.LeftEndButton.Name = "LeftEndButton"
        Me.LeftEndButton.TabStop = False
        Me.LeftEndButton.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftEndButton.ToolTip = "Toggle Fullscreen (Ctrl-L)"
        Me.LeftEndButton.Width = 100
        Me.Controls.Add(Me.LeftEndButton)
        '
        'KeyboardButton
        '
        Me.KeyboardButton.AllowFocus = False
        Me.KeyboardButton.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.KeyboardButton.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.KeyboardButton.Name = "KeyboardButton"
        Me.KeyboardButton.TabStop = False
        Me.KeyboardButton.Dock = System.Windows.Forms.DockStyle.Right
        Me.KeyboardButton.ToolTip = "Toggle Keyboard"
        Me.KeyboardButton.Width = 100
        Me.Controls.Add(Me.KeyboardButton)
        '
        'UnFullscreenMessageLabel
        '
        Me.UnFullscreenMessageLabel.Name = "UnFullscreenMessageLabel"
        Me.UnFullscreenMessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.UnFullscreenMessageLabel.AutoSize = True
        Me.UnFullscreenMessageLabel.Visible = False
        Me.UnFullscreenMessageLabel.Text = "<<<------<<< Click to toggle fullscreen mode (or use keystroke Ctrl-L)"
        Me.UnFullscreenMessageLabel.ForeColor = Color.Black
        Me.UnFullscreenMessageLabel.Dock = DockStyle.Left
        Me.Controls.Add(Me.UnFullscreenMessageLabel)
        '
        'MessageLabel
        '
        Me.MessageLabel.Name = "MessageLabel"
        Me.MessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.MessageLabel.AutoSize = False
        Me.Controls.Add(Me.MessageLabel)

        Me.ResumeLayout(False)

    End Sub

    Private WithEvents LeftEndButton As New DevExpress.XtraEditors.SimpleButton
    Private UnFullscreenMessageLabel As New System.Windows.Forms.Label
    Private WithEvents MessageLabel As New System.Windows.Forms.Label
    Private WithEvents KeyboardButton As New DevExpress.XtraEditors.SimpleButton
    Private WithEvents HideUnFullscreenMessageTimer As New System.Windows.Forms.Timer

End Class

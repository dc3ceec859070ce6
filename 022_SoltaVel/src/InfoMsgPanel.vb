''' <summary>
''' A short-lived message shown in the middle of its owner control (e.g. "Image copied to
''' clipboard"). ShowMsg puts it up; it hides itself after DisplayMilliseconds.
''' </summary>
Public Class InfoMsgPanel
    Inherits Panel

    Private mOwner As Control
    Private mLabel As New Label
    Private WithEvents mTimer As New Timer

    ''' <summary>How long a message stays up, in milliseconds.</summary>
    Public Property DisplayMilliseconds As Integer = 2000

    Public Sub New(ByVal owner As Control)
        mOwner = owner
        Me.Visible = False
        Me.BorderStyle = BorderStyle.FixedSingle
        Me.BackColor = SystemColors.Info
        mLabel.AutoSize = True
        mLabel.ForeColor = SystemColors.InfoText
        mLabel.Location = New Point(8, 6)
        Me.Controls.Add(mLabel)
    End Sub

    ''' <summary>Shows msg centred over the owner and starts the timer that hides it.</summary>
    Public Sub ShowMsg(ByVal msg As String)
        mTimer.Stop()
        mLabel.Text = msg
        Me.Size = New Size(mLabel.PreferredWidth + 16, mLabel.PreferredHeight + 12)
        If Me.Parent IsNot mOwner Then mOwner.Controls.Add(Me)
        Me.Location = New Point(Math.Max(0, (mOwner.ClientSize.Width - Me.Width) \ 2), Math.Max(0, (mOwner.ClientSize.Height - Me.Height) \ 2))
        Me.Visible = True
        Me.BringToFront()
        mTimer.Interval = DisplayMilliseconds
        mTimer.Start()
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        mTimer.Stop()
        Me.Visible = False
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then mTimer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class

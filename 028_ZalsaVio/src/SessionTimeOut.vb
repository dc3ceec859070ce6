' Session-locked dialog: the constructor starts a watchdog timer set to 8 hours, and its tick logs
' the timeout and then clicks the close-client button. Every button here only closes the form, and
' the closing handler stops and disposes the timer.
Imports Draderex.Utils

Public Class SessionTimeOut

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		WatchDogTimer.Interval = 28800000  '8 hours
		WatchDogTimer.Start()
	End Sub

    ''' <summary>
    ''' The tick goes through the close-client button's own click handler, so a timeout closes the
    ''' form the same way a user click does.
    ''' </summary>
    Private Sub WatchDogTimer_Tick(sender As Object, e As EventArgs) Handles WatchDogTimer.Tick
        GarreFenDlg.LogMessage("In SessionTimeOut dialog: Session has been locked for 8 hours and the client will be closed.")
        cmdCloseClient.PerformClick()
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Private Sub cmdResume_Click(sender As Object, e As EventArgs) Handles cmdResume.Click
        Close()
    End Sub

    Private Sub cmdCloseClient_Click(sender As Object, e As EventArgs) Handles cmdCloseClient.Click
        Close()
    End Sub

    Private Sub SessionTimeOut_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The null check guards the dispose-and-clear steps, so they run only while the timer is
        ' still held.
        If WatchDogTimer IsNot Nothing Then
            WatchDogTimer.Stop()
            WatchDogTimer.Dispose()
            WatchDogTimer = Nothing
        End If
    End Sub
End Class

' Captures a burst of keystrokes from a card swipe or scanner that types like a keyboard, on a
' full-screen borderless form. Each key press is appended to a buffer and restarts a stopwatch,
' and a timer watches for a pause of more than 100 ms that ends the burst. A burst of at least
' MinLength characters is written to the output file and the form closes, while a shorter one is
' discarded. The output file is deleted on load, so only a read saved in this session leaves one
' behind.
Imports System.IO
Imports System.Text

Public Class SwipeOrScanCustomerID
    Dim sb As New StringBuilder
    Dim TimeSinceLastKeystrokeSw As New Stopwatch
    ''' <summary>
    ''' Shorter bursts are dropped as stray typing, and reaching this length switches the progress
    ''' caption.
    ''' </summary>
    Const MinLength As Integer = 32
    Const OutputFileName As String = "ScanData.Txt"

    Private Sub SwipeOrScanCustomerID_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim bounds As Rectangle = My.Computer.Screen.Bounds

        Call File.Delete(OutputFileName)

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.Bounds = bounds

    End Sub

    Private Sub SwipeOrScanCustomerID_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        Try
            Dim RemainingHeight As Integer
            Dim StartLocation As New Point
            Dim GapHeight As Integer

            RemainingHeight = Me.ClientRectangle.Height - (PictureBox1.Height + ProgressPanel1.Height + cmdCancel.Height + txtHelp.Height)
            ' Five equal gaps are computed but only four are placed (above the picture and between
            ' controls), leaving the fifth below the help text; e.g. a client height of 1000 with
            ' controls totalling 500 gives gaps of 100.
            GapHeight = CInt(RemainingHeight / 5)

            StartLocation.X = CInt((Me.ClientRectangle.Width - PictureBox1.Width) / 2)
            StartLocation.Y = GapHeight
            PictureBox1.Location = StartLocation

            StartLocation.X = CInt((Me.ClientRectangle.Width - ProgressPanel1.Width) / 2)
            StartLocation.Y = PictureBox1.Bounds.Bottom + GapHeight
            ProgressPanel1.Location = StartLocation

            StartLocation.X = CInt((Me.ClientRectangle.Width - cmdCancel.Width) / 2)
            StartLocation.Y = ProgressPanel1.Bounds.Bottom + GapHeight
            cmdCancel.Location = StartLocation

            ' Centring on 90% of the width shifts the help text right by 5% of its width.
            StartLocation.X = CInt((Me.ClientRectangle.Width - (txtHelp.Width * 0.9)) / 2)
            StartLocation.Y = cmdCancel.Bounds.Bottom + GapHeight
            txtHelp.Location = StartLocation
        Catch ex As Exception
            MessageBox.Show(ex.Message, Caption:="Control positioning error", Buttons:=MessageBoxButtons.OK, Icon:=MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub SwipeOrScanCustomerID_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub


    Private Sub SwipeOrScanCustomerID_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        'Do not propagate key presses out of this form.
        e.Handled = True

        sb.Append(e.KeyChar)
        StateEvaluationTimer.Start()
        ' The stopwatch times the gap since this keystroke, which the timer uses to detect the end
        ' of the burst.
        TimeSinceLastKeystrokeSw.Restart()

        If sb.Length >= MinLength Then
            ProgressPanel1.Caption = "Processing..."
        End If

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        StateEvaluationTimer.Enabled = False
        Me.Close()

    End Sub

    Private Sub StateEvaluationTimer_Tick(sender As Object, e As EventArgs) Handles StateEvaluationTimer.Tick

        If TimeSinceLastKeystrokeSw.ElapsedMilliseconds > 100 Then

            'If enough input has arrived, save it and close

            Debug.Print("[" & sb.ToString & "]")

            If sb.Length < MinLength Then
                sb.Clear()
                ' Reset leaves the stopwatch stopped at zero, so later ticks do nothing until the
                ' next keystroke restarts it, even though the timer keeps running.
                TimeSinceLastKeystrokeSw.Reset()
            Else
                ' Stopping the timer first means no further tick acts on the buffer while the form
                ' closes.
                StateEvaluationTimer.Enabled = False
                File.WriteAllText(OutputFileName, sb.ToString)
                Me.Close()
            End If


        End If

    End Sub

    Private Sub ProgressPanel1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles ProgressPanel1.PreviewKeyDown

        ' Treating keys such as Tab or arrows as input keeps them from moving focus, so scanner
        ' characters still reach the key handlers.
        e.IsInputKey = True

    End Sub

    Private Sub cmdCancel_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles cmdCancel.PreviewKeyDown
        e.IsInputKey = True

    End Sub

    Private Sub txtHelp_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles txtHelp.PreviewKeyDown
        e.IsInputKey = True
    End Sub

    Private Sub txtHelp_TextChanged(sender As Object, e As EventArgs) Handles txtHelp.TextChanged

    End Sub
End Class

' Lets the user drag a rectangle on a form stretched over the whole virtual screen and exposes it,
' in screen coordinates, through SelectedArea. Mouse down records the anchor, each move erases the
' previous dashed XOR frame and draws a new one, and mouse up erases it and hides the form.
' Escape, or five seconds with no mouse event, hides the form with a zero-size area, and every
' mouse event restarts that countdown.
Imports System.Drawing


Public Class PrintScreenGetArea
    ''' <summary>
    ''' True only between a mouse down and its mouse up, so moves without a held button draw
    ''' nothing.
    ''' </summary>
    Private bHaveMouse As Boolean
    Private ptOriginal As Point
    ''' <summary>
    ''' X = -1 marks that no frame is on screen; every erase path checks it first, because drawing
    ''' the same reversible frame a second time is what removes it.
    ''' </summary>
    Private ptLast As Point
    Private WithEvents mTimeoutTimer As New Timer
    Private Const TimeoutMilliseconds As Integer = 5000
    Private mSelectedArea As Rectangle = New Rectangle
    Public Property SelectedArea() As Rectangle
        Get
            Return mSelectedArea
        End Get
        Set(ByVal value As Rectangle)
            mSelectedArea = value
        End Set
    End Property

    Private Sub PrintScreenGetArea_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' KeyPreview lets the form's KeyDown see Escape whichever child has focus.
        Me.KeyPreview = True
        Me.Top = SystemInformation.VirtualScreen.Top
        Me.Left = SystemInformation.VirtualScreen.Left
        Me.Size = SystemInformation.VirtualScreen.Size

        ResetTimer()
    End Sub

    Public Sub MyMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        ResetTimer()
        bHaveMouse = True
        ptOriginal.X = e.X
        ptOriginal.Y = e.Y
        ' Reset to -1 so the first move draws without erasing a frame that was never drawn.
        ptLast.X = -1
        ptLast.Y = -1

    End Sub

    Public Sub MyMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        ResetTimer()
        Dim ptCurrent As New Point(e.X, e.Y)
        If bHaveMouse Then
            If ptLast.X <> -1 Then
                MyDrawReversibleRectangle(ptOriginal, ptLast)
            End If
            ptLast = ptCurrent
            MyDrawReversibleRectangle(ptOriginal, ptCurrent)
        End If
    End Sub

    Public Sub MyMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        ResetTimer()
        bHaveMouse = False
        ' A click without a drag leaves ptLast at -1, so nothing is erased and SelectedArea keeps
        ' its previous value.
        If ptLast.X <> -1 Then
            Dim ptCurrent As New Point(e.X, e.Y)
            MyDrawReversibleRectangle(ptOriginal, ptLast)
        End If
        ptLast.X = -1
        ptLast.Y = -1
        ptOriginal.X = -1
        ptOriginal.Y = -1
        Hide()
    End Sub

    ''' <summary>
    ''' Points arrive in client coordinates and are converted to screen coordinates, then ordered so
    ''' width and height are never negative: p1 (300, 200) and p2 (100, 250) give X 100, Width 200,
    ''' Y 200, Height 50. The result is stored in mSelectedArea, so the last frame drawn or erased
    ''' is the area the caller reads.
    ''' </summary>
    Private Sub MyDrawReversibleRectangle(ByVal p1 As Point, ByVal p2 As Point)
        p1 = (Me.PointToScreen(p1))
        p2 = (Me.PointToScreen(p2))
        If p1.X < p2.X Then
            mSelectedArea.X = p1.X
            mSelectedArea.Width = p2.X - p1.X
        Else
            mSelectedArea.X = p2.X
            mSelectedArea.Width = p1.X - p2.X
        End If
        If p1.Y < p2.Y Then
            mSelectedArea.Y = p1.Y
            mSelectedArea.Height = p2.Y - p1.Y
        Else
            mSelectedArea.Y = p2.Y
            mSelectedArea.Height = p1.Y - p2.Y
        End If
        ControlPaint.DrawReversibleFrame(mSelectedArea, Color.Black, FrameStyle.Dashed)

    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If ptLast.X <> -1 Then MyDrawReversibleRectangle(ptOriginal, ptLast)
            bHaveMouse = False
            ptLast.X = -1
            ptLast.Y = -1
            ' Zero width and height tell the caller the selection was cancelled; X and Y keep
            ' their last values.
            mSelectedArea.Width = 0
            mSelectedArea.Height = 0
            Me.Hide()
        End If
    End Sub


    Private Sub mTimeoutTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTimeoutTimer.Tick
        If ptLast.X <> -1 Then MyDrawReversibleRectangle(ptOriginal, ptLast)
        bHaveMouse = False
        ptLast.X = -1
        ptLast.Y = -1
        mSelectedArea.Width = 0
        mSelectedArea.Height = 0
        Me.Hide()
    End Sub

    Private Sub ResetTimer()
        mTimeoutTimer.Stop()
        mTimeoutTimer.Interval = TimeoutMilliseconds
        mTimeoutTimer.Start()
    End Sub

    Private Sub PrintScreenGetArea_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Hiding stops the countdown so a hidden form never ticks.
        If Not Me.Visible Then mTimeoutTimer.Enabled = False
    End Sub
End Class

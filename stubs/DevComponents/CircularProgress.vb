' Stand-in for DevComponents DotNetBar's CircularProgress control (outside code): a spinner that
' turns a ring of spokes every AnimationSpeed milliseconds while IsRunning is set.

Namespace DevComponents.DotNetBar.Controls

    Public Class CircularProgress
        Inherits Control

        Private Const Spokes As Integer = 12
        Private WithEvents mTimer As New Timer
        Private mStep As Integer

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            mTimer.Interval = 100
        End Sub

        ''' <summary>Milliseconds between two steps of the animation.</summary>
        Public Property AnimationSpeed As Integer
            Get
                Return mTimer.Interval
            End Get
            Set(value As Integer)
                mTimer.Interval = Math.Max(1, value)
            End Set
        End Property

        Public Property IsRunning As Boolean
            Get
                Return mTimer.Enabled
            End Get
            Set(value As Boolean)
                mTimer.Enabled = value
                Invalidate()
            End Set
        End Property

        Public Property ProgressColor As Color = Color.DarkSlateGray

        Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
            mStep = (mStep + 1) Mod Spokes
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim side As Integer = Math.Min(ClientSize.Width, ClientSize.Height)
            If side < 8 Then Return
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim cx As Single = ClientSize.Width / 2.0F, cy As Single = ClientSize.Height / 2.0F
            Dim outer As Single = side * 0.45F, inner As Single = side * 0.22F
            For i As Integer = 0 To Spokes - 1
                ' The spoke at the current step is darkest; the ones behind it fade out.
                Dim age As Integer = (mStep - i + Spokes) Mod Spokes
                Dim alpha As Integer = If(IsRunning, 255 - age * (200 \ Spokes), 90)
                Dim angle As Double = i * 2 * Math.PI / Spokes
                Using p As New Pen(Color.FromArgb(alpha, ProgressColor), Math.Max(2.0F, side / 14.0F))
                    p.StartCap = Drawing2D.LineCap.Round
                    p.EndCap = Drawing2D.LineCap.Round
                    g.DrawLine(p, cx + CSng(Math.Cos(angle)) * inner, cy + CSng(Math.Sin(angle)) * inner,
                               cx + CSng(Math.Cos(angle)) * outer, cy + CSng(Math.Sin(angle)) * outer)
                End Using
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then mTimer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

' Stand-in for NJFLib.Controls.CollapsibleSplitter (a third-party WinForms splitter): a Splitter
' with a grip in its middle; a click on the grip hides or shows ControlToHide, optionally sliding
' it (UseAnimations) and growing or shrinking the parent form by its width (ExpandParentForm).
' Dragging elsewhere on the bar resizes as a plain Splitter does.

Namespace NJFLib.Controls

    Public Enum VisualStyles
        Mozilla
        XP
        Win9x
        DoubleDots
        Lines
    End Enum

    Public Class CollapsibleSplitter
        Inherits Splitter

        Private mControlToHide As Control
        Private mVisualStyle As VisualStyles = VisualStyles.Mozilla
        Private mBorderStyle3D As Border3DStyle = Border3DStyle.Flat
        Private mHot As Boolean
        Private mExpandedSize As Integer
        Private WithEvents mTimer As New Timer
        Private mCollapsing As Boolean

        Public Property AnimationDelay As Integer = 20
        Public Property AnimationStep As Integer = 20
        Public Property UseAnimations As Boolean
        Public Property ExpandParentForm As Boolean

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property ControlToHide As Control
            Get
                Return mControlToHide
            End Get
            Set(value As Control)
                mControlToHide = value
            End Set
        End Property

        Public Property VisualStyle As VisualStyles
            Get
                Return mVisualStyle
            End Get
            Set(value As VisualStyles)
                mVisualStyle = value
                Invalidate()
            End Set
        End Property

        Public Property BorderStyle3D As Border3DStyle
            Get
                Return mBorderStyle3D
            End Get
            Set(value As Border3DStyle)
                mBorderStyle3D = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The thickness of the bar.</summary>
        Public Property MyWidth As Integer
            Get
                Return If(IsHorizontal, Height, Width)
            End Get
            Set(value As Integer)
                If value < 1 Then value = 1
                If IsHorizontal Then Height = value Else Width = value
            End Set
        End Property

        Public ReadOnly Property IsCollapsed As Boolean
            Get
                Return mControlToHide IsNot Nothing AndAlso Not mControlToHide.Visible
            End Get
        End Property

        Private ReadOnly Property IsHorizontal As Boolean
            Get
                Return Dock = DockStyle.Top OrElse Dock = DockStyle.Bottom
            End Get
        End Property

        ''' <summary>The grip: a quarter of the bar's length, centred.</summary>
        Private Function GripBounds() As Rectangle
            If IsHorizontal Then
                Dim len As Integer = Math.Max(20, Width \ 4)
                Return New Rectangle((Width - len) \ 2, 0, len, Height)
            Else
                Dim len As Integer = Math.Max(20, Height \ 4)
                Return New Rectangle(0, (Height - len) \ 2, Width, len)
            End If
        End Function

        Public Sub ToggleState()
            If mControlToHide Is Nothing OrElse mTimer.Enabled Then Return
            mCollapsing = mControlToHide.Visible
            Dim size As Integer = If(IsHorizontal, mControlToHide.Height, mControlToHide.Width)
            If mCollapsing Then mExpandedSize = size
            Dim form As Form = FindForm()
            If UseAnimations Then
                If Not mCollapsing Then
                    SetHiddenSize(0)
                    mControlToHide.Visible = True
                End If
                mTimer.Interval = Math.Max(1, AnimationDelay)
                mTimer.Start()
            Else
                mControlToHide.Visible = Not mCollapsing
            End If
            If ExpandParentForm AndAlso form IsNot Nothing AndAlso form.WindowState = FormWindowState.Normal Then
                Dim delta As Integer = If(mCollapsing, -mExpandedSize, mExpandedSize)
                If IsHorizontal Then form.Height += delta Else form.Width += delta
            End If
            Invalidate()
        End Sub

        Private Sub SetHiddenSize(value As Integer)
            If IsHorizontal Then mControlToHide.Height = value Else mControlToHide.Width = value
        End Sub

        Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
            Dim size As Integer = If(IsHorizontal, mControlToHide.Height, mControlToHide.Width)
            Dim stepBy As Integer = Math.Max(1, AnimationStep)
            If mCollapsing Then
                If size - stepBy <= 0 Then
                    mTimer.Stop()
                    mControlToHide.Visible = False
                    SetHiddenSize(mExpandedSize)
                Else
                    SetHiddenSize(size - stepBy)
                End If
            Else
                If size + stepBy >= mExpandedSize Then
                    mTimer.Stop()
                    SetHiddenSize(mExpandedSize)
                Else
                    SetHiddenSize(size + stepBy)
                End If
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If mControlToHide IsNot Nothing AndAlso (IsCollapsed OrElse GripBounds().Contains(e.Location)) Then
                If e.Button = MouseButtons.Left Then ToggleState()
                Return
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Dim hot As Boolean = mControlToHide IsNot Nothing AndAlso GripBounds().Contains(e.Location)
            If hot <> mHot Then
                mHot = hot
                Invalidate()
            End If
            If hot OrElse IsCollapsed Then
                Cursor = Cursors.Hand
            Else
                Cursor = If(IsHorizontal, Cursors.HSplit, Cursors.VSplit)
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            mHot = False
            Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            ControlPaint.DrawBorder3D(g, ClientRectangle, mBorderStyle3D)
            Dim grip As Rectangle = GripBounds()
            If mHot Then
                Using b As New SolidBrush(ControlPaint.Light(BackColor))
                    g.FillRectangle(b, grip)
                End Using
            End If
            Dim dark As Color = ControlPaint.Dark(BackColor)
            Using darkBrush As New SolidBrush(dark), lightBrush As New SolidBrush(ControlPaint.LightLight(BackColor)), p As New Pen(dark)
                Select Case mVisualStyle
                    Case VisualStyles.Lines
                        For i As Integer = 0 To If(IsHorizontal, grip.Width, grip.Height) - 1 Step 3
                            If IsHorizontal Then
                                g.DrawLine(p, grip.X + i, grip.Y + 1, grip.X + i, grip.Bottom - 2)
                            Else
                                g.DrawLine(p, grip.X + 1, grip.Y + i, grip.Right - 2, grip.Y + i)
                            End If
                        Next
                    Case Else
                        ' Dots along the grip: two rows for DoubleDots, one for the others.
                        Dim rows As Integer = If(mVisualStyle = VisualStyles.DoubleDots, 2, 1)
                        For i As Integer = 4 To If(IsHorizontal, grip.Width, grip.Height) - 4 Step 3
                            For r As Integer = 0 To rows - 1
                                Dim across As Integer = (If(IsHorizontal, Height, Width) - rows * 3) \ 2 + r * 3
                                Dim pt As Point = If(IsHorizontal, New Point(grip.X + i, across), New Point(across, grip.Y + i))
                                g.FillRectangle(lightBrush, pt.X + 1, pt.Y + 1, 2, 2)
                                g.FillRectangle(darkBrush, pt.X, pt.Y, 2, 2)
                            Next
                        Next
                End Select
            End Using
        End Sub
    End Class

End Namespace

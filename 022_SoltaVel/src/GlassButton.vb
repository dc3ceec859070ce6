Imports System.Drawing.Drawing2D

''' <summary>
''' A button drawn as glass: a two-tone gloss over its BackColor, and a halo of GlowColor while
''' the mouse is over it or it has focus. The main window's Start button is one.
''' </summary>
Public Class GlassButton
    Inherits Button

    Private mGlowColor As Color = Color.White
    Private mHot As Boolean

    ''' <summary>Colour of the halo shown while the mouse is over the button.</summary>
    Public Property GlowColor() As Color
        Get
            Return mGlowColor
        End Get
        Set(ByVal value As Color)
            mGlowColor = value
            Invalidate()
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
        BackColor = Color.FromArgb(40, 60, 90)
        ForeColor = Color.White
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        mHot = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        mHot = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        Dim g As Graphics = pevent.Graphics
        Dim r As New Rectangle(0, 0, Width - 1, Height - 1)
        g.SmoothingMode = SmoothingMode.AntiAlias
        If Parent IsNot Nothing Then g.Clear(Parent.BackColor)
        If r.Width <= 0 OrElse r.Height <= 0 Then Exit Sub

        Using body As New SolidBrush(If(Enabled, BackColor, SystemColors.ControlDark))
            g.FillRectangle(body, r)
        End Using
        If mHot OrElse Focused Then
            Using glow As New PathGradientBrush(New Point() {New Point(r.Left, r.Bottom), New Point(r.Right, r.Bottom), New Point(r.Right, r.Top + r.Height \ 2), New Point(r.Left, r.Top + r.Height \ 2)})
                glow.CenterColor = Color.FromArgb(200, mGlowColor)
                glow.SurroundColors = New Color() {Color.FromArgb(0, mGlowColor)}
                g.FillRectangle(glow, r)
            End Using
        End If
        Dim upper As New Rectangle(r.Left, r.Top, r.Width, Math.Max(1, r.Height \ 2))
        Using gloss As New LinearGradientBrush(upper, Color.FromArgb(150, Color.White), Color.FromArgb(30, Color.White), LinearGradientMode.Vertical)
            g.FillRectangle(gloss, upper)
        End Using
        Using border As New Pen(Color.FromArgb(160, Color.Black))
            g.DrawRectangle(border, r)
        End Using
        TextRenderer.DrawText(g, Text, Font, r, If(Enabled, ForeColor, SystemColors.GrayText), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
    End Sub
End Class

' Draws a plain user control as a filled ellipse with a black outline and its Text near the left
' edge. OnPaint draws the resting look in BackgroundColor with a 4-pixel border. OnMouseDown
' paints a yellow face with a 2-pixel border straight onto the control, and OnMouseUp paints the
' resting look back the same way. Because the pressed look is drawn outside the paint cycle, any
' later repaint through OnPaint replaces it with the resting look.
Imports System.ComponentModel
Imports System.Drawing

<ToolboxItem(False)> _
Public Class RoundButton
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fill color for the resting look, read by OnPaint and OnMouseUp; it is a plain field, so
    ''' changing it does not repaint the control by itself.
    ''' </summary>
    Public BackgroundColor As Color = Color.LightBlue

    Public Sub New()
    End Sub

    'Overrides the OnPaint Event
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim borderThickness As Integer = 4
        Dim borderColor As Pen = New Pen(Color.Black, borderThickness)
        Dim fontSize As Integer = 10
        Dim txtFont As Font = New Font("Arial", fontSize)
        Dim bkBrush As SolidBrush = New SolidBrush(BackgroundColor)
        g.FillEllipse(bkBrush, 0, 0, Width, Height)
        Dim txtBrush As SolidBrush = New SolidBrush(Color.Black)
        ' The ellipse is moved in by half the pen width and shrunk by the full width so that the
        ' stroke, which is centred on the path, stays inside the control; with 4 that is an offset
        ' of 2 and a size of Width-4 by Height-4.
        g.DrawEllipse(borderColor, CSng(borderThickness / 2), CSng(borderThickness / 2), Me.Width - borderThickness, Me.Height - borderThickness)
        ' Text starts at x equal to the border thickness, and its top sits one font size above the
        ' middle; for a height of 40 that is y = 20 - 10 = 10.
        g.DrawString(Me.Text, txtFont, txtBrush, borderThickness, (Height / 2) - fontSize)
        txtBrush.Dispose()
        bkBrush.Dispose()
        txtFont.Dispose()
        borderColor.Dispose()

    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' CreateGraphics paints immediately outside OnPaint, so the Graphics must be disposed
        ' here, and the pressed look lasts only until the next repaint.
        Dim g As Graphics = CreateGraphics()
        Dim borderThickness As Integer = 2
        Dim borderColor As Pen = New Pen(Color.Black, borderThickness)
        Dim fontSize As Integer = 10
        Dim txtFont As Font = New Font("Arial", fontSize)
        Dim bkBrush As SolidBrush = New SolidBrush(Color.Yellow)
        g.FillEllipse(bkBrush, 0, 0, Me.Width, Me.Height)
        Dim txtBrush As SolidBrush = New SolidBrush(Color.Black)
        g.DrawEllipse(borderColor, CSng(borderThickness / 2), CSng(borderThickness / 2), Me.Width - borderThickness, Me.Height - borderThickness)
        g.DrawString(Me.Text, txtFont, txtBrush, borderThickness, (Height / 2) - fontSize)
        txtBrush.Dispose()
        bkBrush.Dispose()
        txtFont.Dispose()
        borderColor.Dispose()
        g.Dispose()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Redraws the same resting look as OnPaint so that the control returns from the pressed
        ' look as soon as the button is released.
        Dim g As Graphics = CreateGraphics()
        Dim borderThickness As Integer = 4
        Dim borderColor As Pen = New Pen(Color.Black, borderThickness)
        Dim fontSize As Integer = 10
        Dim txtFont As Font = New Font("Arial", fontSize)
        Dim bkBrush As SolidBrush = New SolidBrush(BackgroundColor)
        g.FillEllipse(bkBrush, 0, 0, Me.Width, Me.Height)
        Dim txtBrush As SolidBrush = New SolidBrush(Color.Black)
        g.DrawEllipse(borderColor, CSng(borderThickness / 2), CSng(borderThickness / 2), Me.Width - borderThickness, Me.Height - borderThickness)
        g.DrawString(Me.Text, txtFont, txtBrush, borderThickness, (Height / 2) - fontSize)
        txtBrush.Dispose()
        bkBrush.Dispose()
        txtFont.Dispose()
        borderColor.Dispose()
        g.Dispose()
    End Sub


End Class

' Paints a button as one tab of a tab strip: a shape with two rounded corners and a highlight band
' along its rounded edge, in three looks for selected, hovered and idle. The owner supplies two
' callbacks before the first paint. One says whether this tab is the selected one, and the other
' says whether tabs sit at the top; OnPaint calls both on every paint to choose the look and the
' edge to round. For each paint, DrawTabPage or DrawTabPageBottom builds and fills the body in
' gfxPath, and then DrawHighLight or DrawHighlightBottom builds the band in gfxPath2. The text is
' drawn last at a size that GetFontSizeToFitRect takes from the tab height. Mouse enter and leave
' switch the hover flag and repaint at once, and Dispose frees the paths and the drawing objects
' this class keeps.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.XtraEditors

<ToolboxItem(False)> _
Public Class draderexTabPage
    Inherits System.Windows.Forms.Button

    ''' <summary>
    ''' Called with this tab on each paint; True selects the selected look, which takes precedence
    ''' over the hover look.
    ''' </summary>
    Public Delegate Function GetSelectedTabPageDelegate(ByVal tp As draderexTabPage) As Boolean
    ''' <summary>
    ''' Called on each paint; True rounds the top corners and draws the band at the top, False does
    ''' both at the bottom.
    ''' </summary>
    Public Delegate Function IsPositionTopDelegate() As Boolean

    ''' <summary>
    ''' Holds the body outline from the most recent paint; each draw disposes the old path before
    ''' building a new one, and Dispose frees the last one.
    ''' </summary>
    Private gfxPath As GraphicsPath
    ''' <summary>
    ''' Holds the highlight band outline, kept apart from gfxPath so the body and the band can be
    ''' built in turn during the same paint.
    ''' </summary>
    Private gfxPath2 As GraphicsPath
    ''' <summary>
    ''' Set by OnMouseEnter and cleared by OnMouseLeave; it only affects a tab that is not selected.
    ''' </summary>
    Private mMouseOver As Boolean

    ''' <summary>
    ''' Outline pen shared by all draw methods; DrawTabPage and DrawTabPageBottom set its width to
    ''' 1, so the highlight methods that follow them compute an inset of 1 pixel, the same as the
    ''' body.
    ''' </summary>
    Private mPen As New Pen(Color.Blue)
    Private mTxtBrush As New SolidBrush(Color.Black)
    Private mMargin As Integer = 2

    Private mGetSelectedTabPage As GetSelectedTabPageDelegate
    Private mIsPositionTop As IsPositionTopDelegate
    ''' <summary>
    ''' Centres the text on both axes and underlines the character after an ampersand, which pairs
    ''' with UseMnemonic.
    ''' </summary>
    Private mFrmtFlags As New StringFormat

    ''' <summary>
    ''' Upper bound for the text size search; it is taken from the font the control has when it is
    ''' constructed, so later Font changes do not move it.
    ''' </summary>
    Private mMaxFontSize As Single

    ''' <summary>
    ''' Used as the width and height of each corner arc, so the rounded part reaches CornerRadius/2
    ''' into the tab; the font search also subtracts it from the text height.
    ''' </summary>
    Private mTopCornerRadius As Integer = 8
    Private mTabBoldSelectedText As Boolean
    Private mTabSelectedTextColor As Color
    Private mTabHighlightColor As Color
    Private mTabSelectedHighlightColor As Color
    Private mTabHoverHighlightColor As Color
    Private mTabPageCode As String
    Private mTabPageCodeIndex As Integer

    ''' <summary>
    ''' Sets owner-drawn, double-buffered painting and redraw on resize, so OnPaint alone produces
    ''' the whole look.
    ''' </summary>
    Public Sub New()
        'Set double buffering on and turn off default painting
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        'Repaint control on resize
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

        ' Keeps tabs out of the keyboard Tab order.
        Me.TabStop = False

        'Turns on Alt hotkey functionality
        Me.UseMnemonic = True

        Me.BackColor = SystemColors.Control
        Me.ForeColor = Color.Black

        mFrmtFlags.Alignment = StringAlignment.Center
        mFrmtFlags.LineAlignment = StringAlignment.Center
        mFrmtFlags.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show

        ' Font.Size here is the control's initial font size, in points.
        mMaxFontSize = Me.Font.Size
    End Sub

    ''' <summary>
    ''' Must be assigned before the control first paints, because OnPaint invokes it without
    ''' checking for Nothing.
    ''' </summary>
    Public Property GetSelectedTabPage() As GetSelectedTabPageDelegate
        Get
            Return mGetSelectedTabPage
        End Get
        Set(ByVal value As GetSelectedTabPageDelegate)
            mGetSelectedTabPage = value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the control first paints; OnPaint invokes it up to twice per paint.
    ''' </summary>
    Public Property IsPositionTop() As IsPositionTopDelegate
        Get
            Return mIsPositionTop
        End Get
        Set(ByVal value As IsPositionTopDelegate)
            mIsPositionTop = value
        End Set
    End Property


    <Category("DRADEREX"), _
        Description("How much to radius the top corners of the tab page."), Browsable(False)> _
    Public Property TopCornerRadius() As Integer
        Get
            Return mTopCornerRadius
        End Get
        Set(ByVal value As Integer)
            mTopCornerRadius = value
        End Set
    End Property


    <Browsable(False), Description("Bold the selected Tab Page's text.")> _
    Public Property TabBoldSelectedText() As Boolean
        Get
            Return mTabBoldSelectedText
        End Get
        Set(ByVal value As Boolean)
            mTabBoldSelectedText = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the foreground color of the selected Tab Page's text.
    ''' </summary>
    <Browsable(False), Description("Foreground color of the selected Tab Page's text.")> _
    Public Property TabSelectedTextColor() As Color
        Get
            Return mTabSelectedTextColor
        End Get
        Set(ByVal value As Color)
            mTabSelectedTextColor = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the color of tab's highlight area.
    ''' </summary>
    <Browsable(False), Description("The color of the tab's highlight area."), _
        Category("DRADEREX")> _
    Public Property TabHighLightColor() As Color
        Get
            Return mTabHighlightColor
        End Get
        Set(ByVal value As Color)
            mTabHighlightColor = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the color of selected tab's highlight area.
    ''' </summary>
    <Browsable(False), Description("The color of the selected tab's highlight area."), _
      Category("DRADEREX")> _
    Public Property TabSelectedHighhLightColor() As Color
        Get
            Return mTabSelectedHighlightColor
        End Get
        Set(ByVal value As Color)
            mTabSelectedHighlightColor = value
        End Set
    End Property

    ''' <remarks>
    ''' Get/Set the color of a tab's highlight area when hovering over with the mouse.
    ''' </remarks>
    <Browsable(False), Description("The color of the a tab's highlight area when hovering over with the mouse."), _
     Category("DRADEREX")> _
    Public Property TabHoverHighLightColor() As Color
        Get
            Return mTabHoverHighlightColor
        End Get
        Set(ByVal value As Color)
            mTabHoverHighlightColor = value
        End Set
    End Property

    Public Property TabPageCode() As String
        Get
            Return mTabPageCode
        End Get
        Set(ByVal value As String)
            mTabPageCode = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Object but stored as an Integer through CInt, so Nothing becomes 0 and a value
    ''' CInt cannot convert raises an exception in the setter.
    ''' </summary>
    Public Property TabPageCodeIndex As Object
        Get
            Return mTabPageCodeIndex
        End Get
        Set(value As Object)
            mTabPageCodeIndex = CInt(value)
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        'Get graphics from the control to draw upon
        Dim gfx As Graphics = e.Graphics
        'Convert our bounds to a float rectangle
        Dim rectTab As New RectangleF(mMargin, mMargin + 2, Width - mMargin, Height - mMargin)

        ' Top tabs centre their text in a rectangle moved down by the margin plus 2, away from the
        ' rounded top, while bottom tabs use a rectangle at the origin that is smaller by the
        ' margin.
        Dim rectTab2 As New Rectangle(0, 0, Width - mMargin, Height - mMargin)

        ' Clearing first leaves the corners outside the rounded shape in BackColor, which matters
        ' because the ControlStyles set in the constructor turn off the default background
        ' painting.
        gfx.Clear(Me.BackColor)

        ' Only the selected look uses the configurable text color and optional bold; both other
        ' looks fall through to the black regular text at the end.
        If mGetSelectedTabPage.Invoke(Me) Then
            If mIsPositionTop.Invoke Then
                'Draw the tab page
                DrawTabPage(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, SystemColors.ControlLightLight)
                DrawHighLight(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, mTabSelectedHighlightColor)
                'Draw the tab page text
                Using txtFont As New Font(Me.Font.FontFamily, GetFontSizeToFitRect(rectTab), _
                     IIf(mTabBoldSelectedText, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point), _
                     txtBrush As New SolidBrush(mTabSelectedTextColor)
                    gfx.DrawString(Me.Text, txtFont, txtBrush, rectTab, mFrmtFlags)
                End Using
            Else
                'Draw the tab page
                DrawTabPageBottom(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, SystemColors.ControlLightLight)
                DrawHighlightBottom(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, mTabSelectedHighlightColor)
                'Draw the tab page text
                Using txtFont As New Font(Me.Font.FontFamily, GetFontSizeToFitRect(rectTab2), _
                     IIf(mTabBoldSelectedText, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point), _
                     txtBrush As New SolidBrush(mTabSelectedTextColor)
                    gfx.DrawString(Me.Text, txtFont, txtBrush, rectTab2, mFrmtFlags)
                End Using
            End If
        Else
            ' Hover and idle differ only in the highlight color; the body fill is ControlLight for
            ' both, while the selected body uses the lighter ControlLightLight.
            If mMouseOver Then
                If mIsPositionTop.Invoke Then
                    DrawTabPage(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, SystemColors.ControlLight)
                    DrawHighLight(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, mTabHoverHighlightColor)
                Else
                    DrawTabPageBottom(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, SystemColors.ControlLight)
                    DrawHighlightBottom(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, mTabHoverHighlightColor)
                End If
            Else
                If mIsPositionTop.Invoke Then
                    DrawTabPage(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, SystemColors.ControlLight)
                    DrawHighLight(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, mTabHighlightColor)
                Else
                    DrawTabPageBottom(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, SystemColors.ControlLight)
                    DrawHighlightBottom(gfx, Me.ClientRectangle, mTopCornerRadius, mPen, mTabHighlightColor)
                End If
            End If

            'Draw the tab page text
            If mIsPositionTop.Invoke Then
                Using txtFont As New Font(Me.Font.FontFamily, GetFontSizeToFitRect(rectTab), _
                        FontStyle.Regular, GraphicsUnit.Point)
                    gfx.DrawString(Me.Text, txtFont, mTxtBrush, rectTab, mFrmtFlags)
                End Using
            Else
                Using txtFont As New Font(Me.Font.FontFamily, GetFontSizeToFitRect(rectTab2), _
                        FontStyle.Regular, GraphicsUnit.Point)
                    gfx.DrawString(Me.Text, txtFont, mTxtBrush, rectTab2, mFrmtFlags)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the largest whole size, counting down from mMaxFontSize, that is smaller than the
    ''' rectangle height minus TopCornerRadius. For a size of 8, a radius of 8 and a height of 28,
    ''' the limit is 20 and the result is 8. With a height of 14 the limit is 6, so 8, 7 and 6 fail
    ''' and the result is 5.
    ''' </summary>
    Private Function GetFontSizeToFitRect(ByVal rect As RectangleF) As Single
        Try

            'Starting with the largest font size possible to fit in the rectangle...
            For i As Integer = mMaxFontSize To 1 Step -1
                ' The comparison is strict, so a size equal to the remaining height is rejected.
                If i < rect.Height - mTopCornerRadius Then
                    Return i
                End If
            Next
            ' Reached when even size 1 fails the test, for example when the tab is no taller than
            ' the corner radius plus 1, so the text never gets a size below 1.
            Return 1.0F
        Catch ex As Exception
            XtraMessageBox.Show("An exception occurred in GetFontSizeToFitRect. mMaxFontSize: " & Me.mMaxFontSize & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)

        ' Refresh repaints at once rather than waiting, so the hover look changes as soon as the
        ' pointer leaves or enters.
        mMouseOver = False

        'Redraw the tab page to show it is no longer hot
        Refresh()
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)

        mMouseOver = True

        'Redraw the tab page to show it is hot
        Refresh()
    End Sub

    ''' <summary>
    ''' Builds the body of a top tab from two figures. The first is the two top corner arcs, closed
    ''' into a band from Y to Y+CornerRadius/2. The second is a rectangle starting at
    ''' Y+CornerRadius/2, so the two figures meet without overlapping and fill as one shape. With a
    ''' radius of 8, the band is 4 pixels tall.
    ''' </summary>
    Private Sub DrawTabPage(ByVal gfx As Graphics, ByVal Bounds As Rectangle, _
                ByVal CornerRadius As Integer, ByVal DrawPen As Pen, ByVal FillColor As Color)

        'Adjust our rectangle to fit the pen/borders
        DrawPen.Width = 1.0F
        ' The shape is inset by the pen width, rounded up to whole pixels, so the outline stays
        ' inside the client area; for width 1 that is 1 pixel on each side.
        Dim offset As Integer = Convert.ToInt32(Math.Ceiling(DrawPen.Width))
        Bounds = Rectangle.Inflate(Bounds, -offset, -offset)
        DrawPen.EndCap = LineCap.Round
        DrawPen.StartCap = LineCap.Round

        'Create a GraphicsPath with all of our various lines/arcs
        If gfxPath IsNot Nothing Then gfxPath.Dispose()
        gfxPath = New GraphicsPath
        gfxPath.StartFigure()
        gfxPath.AddArc(Bounds.X, Bounds.Y, CornerRadius, CornerRadius, 180, 90)
        gfxPath.AddArc(Bounds.X + Bounds.Width - CornerRadius, Bounds.Y, _
                       CornerRadius, CornerRadius, 270, 90)
        ' CornerRadius/2 is a Double in VB, so it is converted back to Integer when the Rectangle
        ' is built; odd radii are rounded by that conversion.
        gfxPath.AddRectangle(New Rectangle(Bounds.X, Bounds.Y + (CornerRadius / 2), Bounds.Width, Bounds.Height - (CornerRadius / 2)))
        gfxPath.CloseAllFigures()

        'Fill the entire shape with our color
        Using fillBrush As New SolidBrush(FillColor)
            gfx.FillPath(fillBrush, gfxPath)
        End Using

        gfx.DrawPath(DrawPen, gfxPath)
    End Sub

    ''' <summary>
    ''' Mirror of DrawTabPage for bottom tabs: a rectangle that ends CornerRadius/2 above the
    ''' bottom, then the bottom-right and bottom-left arcs, which close into a band covering the
    ''' rest of the height.
    ''' </summary>
    Private Sub DrawTabPageBottom(ByVal gfx As Graphics, ByVal Bounds As Rectangle, _
                ByVal CornerRadius As Integer, ByVal DrawPen As Pen, ByVal FillColor As Color)

        'Adjust our rectangle to fit the pen/borders
        DrawPen.Width = 1.0F
        Dim offset As Integer = Convert.ToInt32(Math.Ceiling(DrawPen.Width))
        Bounds = Rectangle.Inflate(Bounds, -offset, -offset)
        DrawPen.EndCap = LineCap.Round
        DrawPen.StartCap = LineCap.Round

        'Create a GraphicsPath with all of our various lines/arcs
        If gfxPath IsNot Nothing Then gfxPath.Dispose()
        gfxPath = New GraphicsPath
        gfxPath.StartFigure()
        gfxPath.AddRectangle(New Rectangle(Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height - (CornerRadius / 2)))
        gfxPath.AddArc(Bounds.X + Bounds.Width - CornerRadius, Bounds.Y + Bounds.Height - CornerRadius, _
               CornerRadius, CornerRadius, 0, 90)
        gfxPath.AddArc(Bounds.X, Bounds.Y + Bounds.Height - CornerRadius, _
                       CornerRadius, CornerRadius, 90, 90)

        gfxPath.CloseAllFigures()

        'Fill the entire shape with our color
        Using fillBrush As New SolidBrush(FillColor)
            gfx.FillPath(fillBrush, gfxPath)
        End Using

        gfx.DrawPath(DrawPen, gfxPath)
    End Sub

    ''' <summary>
    ''' Builds only the rounded band along the bottom edge, the same arcs that DrawTabPageBottom
    ''' adds, so the highlight color covers just that strip of the body drawn before it.
    ''' </summary>
    Private Sub DrawHighlightBottom(ByVal gfx As Graphics, ByVal Bounds As Rectangle, _
          ByVal CornerRadius As Integer, ByVal DrawPen As Pen, ByVal FillColor As Color)

        'Adjust our rectangle to fit the pen/borders
        Dim offset As Integer = Convert.ToInt32(Math.Ceiling(DrawPen.Width))
        Bounds = Rectangle.Inflate(Bounds, -offset, -offset)
        DrawPen.EndCap = LineCap.Round
        DrawPen.StartCap = LineCap.Round

        'Create a GraphicsPath with all of our various lines/arcs
        If gfxPath2 IsNot Nothing Then gfxPath2.Dispose()
        gfxPath2 = New GraphicsPath
        gfxPath2.StartFigure()

        ' The arcs run from the bottom-left to the bottom-right, and CloseAllFigures joins their
        ' ends across the top of the band.
        gfxPath2.AddArc(Bounds.X, Bounds.Y + Bounds.Height - CornerRadius, _
                       CornerRadius, CornerRadius, 90, 90)
        gfxPath2.AddArc(Bounds.X + Bounds.Width - CornerRadius, Bounds.Y + Bounds.Height - CornerRadius, _
              CornerRadius, CornerRadius, 0, 90)

        gfxPath2.CloseAllFigures()

        'Fill the entire shape with our color
        Using fillBrush As New SolidBrush(FillColor)
            gfx.FillPath(fillBrush, gfxPath2)
        End Using

        gfx.DrawPath(DrawPen, gfxPath2)
    End Sub

    ''' <summary>
    ''' Builds all four corner arcs into gfxPath without first resetting it, so the figures are
    ''' appended to whatever path the last body draw left there.
    ''' </summary>
    Private Sub DrawRoundedRectangle(ByVal gfx As Graphics, ByVal Bounds As Rectangle, _
                ByVal CornerRadius As Integer, ByVal DrawPen As Pen, ByVal FillColor As Color)

        'Adjust our rectangle to fit the pen/borders
        Dim offset As Integer = Convert.ToInt32(Math.Ceiling(DrawPen.Width))
        Bounds = Rectangle.Inflate(Bounds, -offset, -offset)
        DrawPen.EndCap = LineCap.Round
        DrawPen.StartCap = LineCap.Round

        'Create a GraphicsPath with all of our various lines/arcs
        gfxPath.StartFigure()
        gfxPath.AddArc(Bounds.X, Bounds.Y, CornerRadius, CornerRadius, 180, 90)
        gfxPath.AddArc(Bounds.X + Bounds.Width - CornerRadius, Bounds.Y, _
                       CornerRadius, CornerRadius, 270, 90)
        gfxPath.AddArc(Bounds.X + Bounds.Width - CornerRadius, Bounds.Y + _
                       Bounds.Height - CornerRadius, CornerRadius, CornerRadius, 0, 90)
        gfxPath.AddArc(Bounds.X, Bounds.Y + Bounds.Height - CornerRadius, _
                       CornerRadius, CornerRadius, 90, 90)
        gfxPath.CloseAllFigures()

        'Fill the entire shape with our color
        gfx.FillPath(New SolidBrush(FillColor), gfxPath)

        gfx.DrawPath(DrawPen, gfxPath)
    End Sub

    ''' <summary>
    ''' Builds only the top band from the two upper corner arcs, the same figure DrawTabPage starts
    ''' with, and fills it with the given highlight color over the body.
    ''' </summary>
    Private Sub DrawHighLight(ByVal gfx As Graphics, ByVal Bounds As Rectangle, _
           ByVal CornerRadius As Integer, ByVal DrawPen As Pen, ByVal FillColor As Color)

        'Adjust our rectangle to fit the pen/borders
        Dim offset As Integer = Convert.ToInt32(Math.Ceiling(DrawPen.Width))
        Bounds = Rectangle.Inflate(Bounds, -offset, -offset)
        DrawPen.EndCap = LineCap.Round
        DrawPen.StartCap = LineCap.Round

        'Create a GraphicsPath with all of our various lines/arcs
        If gfxPath2 IsNot Nothing Then gfxPath2.Dispose()
        gfxPath2 = New GraphicsPath
        gfxPath2.StartFigure()
        ' With a radius of 8 and inset bounds starting at (1,1), the arcs span x from 1 to 9 and
        ' from Width-9 to Width-1, and the closed band runs from y = 1 down to y = 5.
        gfxPath2.AddArc(Bounds.X, Bounds.Y, CornerRadius, CornerRadius, 180, 90)
        gfxPath2.AddArc(Bounds.X + Bounds.Width - CornerRadius, Bounds.Y, _
                       CornerRadius, CornerRadius, 270, 90)
        gfxPath2.CloseAllFigures()

        'Fill the entire shape with our color
        Using fillBrush As New SolidBrush(FillColor)
            gfx.FillPath(fillBrush, gfxPath2)
        End Using

        gfx.DrawPath(DrawPen, gfxPath2)
    End Sub


#Region "IDisposable"
    Private disposed As Boolean = False


    ' IDisposable
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base class is disposed first, and this class's own objects are freed only once
        ' whatever the disposing argument, guarded by the disposed flag so a second call does not
        ' dispose them again.
        MyBase.Dispose(disposing)
        If Not Me.disposed Then
            If gfxPath IsNot Nothing Then
                gfxPath.Dispose()
            End If
            If gfxPath2 IsNot Nothing Then
                gfxPath2.Dispose()
            End If
            If mPen IsNot Nothing Then
                mPen.Dispose()
            End If
            mTxtBrush.Dispose()
            mFrmtFlags.Dispose()
            ' Set our disposed flag.
            Me.disposed = True
        End If
    End Sub


#End Region

End Class

' Stand-in for the ComponentOne C1Command component (C1.Win.C1Command.C1ToolBar): a toolbar
' drawing its command links as flat buttons, in a column (Horizontal False) or a row, scrolling
' when they do not fit. A click on a button invokes the link's command.
Imports System.ComponentModel

Namespace C1.Win.C1Command

    ''' <summary>Which edges of a toolbar get a border line.</summary>
    Public Class ToolBarBorder
        Private ReadOnly mOwner As C1ToolBar
        Private mLeft As Boolean = True, mRight As Boolean = True, mTop As Boolean = True

        Friend Sub New(ByVal owner As C1ToolBar)
            mOwner = owner
        End Sub

        Public Property LeftEdge() As Boolean
            Get
                Return mLeft
            End Get
            Set(ByVal value As Boolean)
                mLeft = value : mOwner.Invalidate()
            End Set
        End Property
        Public Property RightEdge() As Boolean
            Get
                Return mRight
            End Get
            Set(ByVal value As Boolean)
                mRight = value : mOwner.Invalidate()
            End Set
        End Property
        Public Property TopEdge() As Boolean
            Get
                Return mTop
            End Get
            Set(ByVal value As Boolean)
                mTop = value : mOwner.Invalidate()
            End Set
        End Property
    End Class

    Public Class C1ToolBar
        Inherits ScrollableControl

        Private ReadOnly mLinks As C1CommandLinks
        Private ReadOnly mBorder As ToolBarBorder
        Private ReadOnly mToolTip As New ToolTip
        Private mHorizontal As Boolean = True
        Private mButtonLookHorz As ButtonLookFlags = ButtonLookFlags.Default
        Private mButtonLookVert As ButtonLookFlags = ButtonLookFlags.Default
        Private mButtonLookEnforceHorz As Boolean
        Private mButtonLookEnforceVert As Boolean
        Private mButtonLayoutHorz As ButtonLayoutEnum = ButtonLayoutEnum.TextOnRight
        Private mButtonLayoutVert As ButtonLayoutEnum = ButtonLayoutEnum.TextBelow
        Private mButtonAlign As StringAlignment = StringAlignment.Center
        Private mButtonWidth As Integer
        Private mCustomizeOptions As CustomizeOptionsFlags
        Private mCloseMoreOnItemClick As Boolean = True
        Private mHideFirstDelimiter As Boolean
        Private mMovable As Boolean = True
        Private mVisualStyle As VisualStyle = VisualStyle.Custom
        Private mCommandHolder As C1CommandHolder
        Private mHot As C1CommandLink
        Private mPressed As C1CommandLink

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            mLinks = New C1CommandLinks(Me)
            mBorder = New ToolBarBorder(Me)
            AutoScroll = True
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property CommandLinks() As C1CommandLinks
            Get
                Return mLinks
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Border() As ToolBarBorder
            Get
                Return mBorder
            End Get
        End Property

        ''' <summary>False lays the buttons out in a column.</summary>
        Public Property Horizontal() As Boolean
            Get
                Return mHorizontal
            End Get
            Set(ByVal value As Boolean)
                mHorizontal = value : LayoutLinks()
            End Set
        End Property

        Public Property ButtonLookHorz() As ButtonLookFlags
            Get
                Return mButtonLookHorz
            End Get
            Set(ByVal value As ButtonLookFlags)
                mButtonLookHorz = value : LayoutLinks()
            End Set
        End Property

        Public Property ButtonLookVert() As ButtonLookFlags
            Get
                Return mButtonLookVert
            End Get
            Set(ByVal value As ButtonLookFlags)
                mButtonLookVert = value : LayoutLinks()
            End Set
        End Property

        Public Property ButtonLookEnforceHorz() As Boolean
            Get
                Return mButtonLookEnforceHorz
            End Get
            Set(ByVal value As Boolean)
                mButtonLookEnforceHorz = value
            End Set
        End Property

        Public Property ButtonLookEnforceVert() As Boolean
            Get
                Return mButtonLookEnforceVert
            End Get
            Set(ByVal value As Boolean)
                mButtonLookEnforceVert = value
            End Set
        End Property

        Public Property ButtonLayoutHorz() As ButtonLayoutEnum
            Get
                Return mButtonLayoutHorz
            End Get
            Set(ByVal value As ButtonLayoutEnum)
                mButtonLayoutHorz = value : LayoutLinks()
            End Set
        End Property

        Public Property ButtonLayoutVert() As ButtonLayoutEnum
            Get
                Return mButtonLayoutVert
            End Get
            Set(ByVal value As ButtonLayoutEnum)
                mButtonLayoutVert = value : LayoutLinks()
            End Set
        End Property

        ''' <summary>Alignment of the button text (Near = left).</summary>
        Public Property ButtonAlign() As StringAlignment
            Get
                Return mButtonAlign
            End Get
            Set(ByVal value As StringAlignment)
                mButtonAlign = value : Invalidate()
            End Set
        End Property

        ''' <summary>Width of the buttons in a column (0 = the toolbar's width).</summary>
        Public Property ButtonWidth() As Integer
            Get
                Return mButtonWidth
            End Get
            Set(ByVal value As Integer)
                mButtonWidth = Math.Max(0, value) : LayoutLinks()
            End Set
        End Property

        Public Property CustomizeOptions() As CustomizeOptionsFlags
            Get
                Return mCustomizeOptions
            End Get
            Set(ByVal value As CustomizeOptionsFlags)
                mCustomizeOptions = value
            End Set
        End Property

        Public Property CloseMoreOnItemClick() As Boolean
            Get
                Return mCloseMoreOnItemClick
            End Get
            Set(ByVal value As Boolean)
                mCloseMoreOnItemClick = value
            End Set
        End Property

        ''' <summary>Leaves out the separator before the first button.</summary>
        Public Property HideFirstDelimiter() As Boolean
            Get
                Return mHideFirstDelimiter
            End Get
            Set(ByVal value As Boolean)
                mHideFirstDelimiter = value : LayoutLinks()
            End Set
        End Property

        Public Property Movable() As Boolean
            Get
                Return mMovable
            End Get
            Set(ByVal value As Boolean)
                mMovable = value
            End Set
        End Property

        Public Property VisualStyle() As VisualStyle
            Get
                Return mVisualStyle
            End Get
            Set(ByVal value As VisualStyle)
                mVisualStyle = value
            End Set
        End Property

        Public Property CommandHolder() As C1CommandHolder
            Get
                Return mCommandHolder
            End Get
            Set(ByVal value As C1CommandHolder)
                mCommandHolder = value
            End Set
        End Property

        ' Places the buttons: a column of full-width buttons, or a row of buttons as wide as their text.
        Friend Sub LayoutLinks()
            Dim pad As Integer = 4
            Dim lineH As Integer = Font.Height + 2 * pad
            Dim scroll As Point = AutoScrollPosition
            Dim x As Integer = 0, y As Integer = 0
            Dim contentW As Integer = 0, contentH As Integer = 0
            For i As Integer = 0 To mLinks.Count - 1
                Dim l As C1CommandLink = mLinks(i)
                Dim delim As Boolean = l.Delimiter AndAlso Not (i = 0 AndAlso mHideFirstDelimiter)
                If mHorizontal Then
                    If delim Then x += 6
                    Dim w As Integer = TextRenderer.MeasureText(l.Text, Font).Width + 2 * pad
                    l.mBounds = New Rectangle(x + scroll.X, scroll.Y, w, lineH)
                    x += w
                    contentW = x : contentH = lineH
                Else
                    If delim Then y += 3
                    Dim w As Integer = If(mButtonWidth > 0, Math.Min(mButtonWidth, ClientSize.Width), ClientSize.Width)
                    l.mBounds = New Rectangle(scroll.X, y + scroll.Y, Math.Max(0, w), lineH)
                    y += lineH
                    contentH = y
                End If
            Next
            AutoScrollMinSize = If(mHorizontal, New Size(contentW, 0), New Size(0, contentH))
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            LayoutLinks()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            LayoutLinks()
        End Sub

        Protected Overrides Sub OnScroll(ByVal se As ScrollEventArgs)
            MyBase.OnScroll(se)
            LayoutLinks()
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            LayoutLinks()
        End Sub

        Private Function LinkAt(ByVal p As Point) As C1CommandLink
            For Each l As C1CommandLink In mLinks
                If l.mBounds.Contains(p) Then Return l
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim l As C1CommandLink = LinkAt(e.Location)
            If l IsNot mHot Then
                mHot = l
                mToolTip.SetToolTip(Me, If(l Is Nothing, "", l.ToolTipText))
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            mHot = Nothing
            mPressed = Nothing
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then mPressed = LinkAt(e.Location) : Invalidate()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            Dim pressed As C1CommandLink = mPressed
            mPressed = Nothing
            Invalidate()
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Left AndAlso pressed IsNot Nothing AndAlso LinkAt(e.Location) Is pressed Then
                If pressed.Command IsNot Nothing Then pressed.Command.Invoke(New ClickEventArgs(pressed))
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
            Select Case mButtonAlign
                Case StringAlignment.Near : flags = flags Or TextFormatFlags.Left
                Case StringAlignment.Far : flags = flags Or TextFormatFlags.Right
                Case Else : flags = flags Or TextFormatFlags.HorizontalCenter
            End Select
            For i As Integer = 0 To mLinks.Count - 1
                Dim l As C1CommandLink = mLinks(i)
                Dim b As Rectangle = l.mBounds
                If l.Delimiter AndAlso Not (i = 0 AndAlso mHideFirstDelimiter) Then
                    Using p As New Pen(SystemColors.ControlDark)
                        If mHorizontal Then g.DrawLine(p, b.Left - 3, b.Top + 2, b.Left - 3, b.Bottom - 2) Else g.DrawLine(p, b.Left + 2, b.Top - 2, b.Right - 2, b.Top - 2)
                    End Using
                End If
                If l Is mPressed OrElse l Is mHot Then
                    Using br As New SolidBrush(If(l Is mPressed, SystemColors.ControlDark, SystemColors.ControlLight))
                        g.FillRectangle(br, b)
                    End Using
                    ControlPaint.DrawBorder(g, b, SystemColors.Highlight, ButtonBorderStyle.Solid)
                End If
                Dim tr As Rectangle = b
                tr.Inflate(-4, 0)
                TextRenderer.DrawText(g, l.Text, Font, tr, ForeColor, flags)
            Next
            Dim r As Rectangle = ClientRectangle
            Using p As New Pen(SystemColors.ControlDark)
                If mBorder.LeftEdge Then g.DrawLine(p, r.Left, r.Top, r.Left, r.Bottom - 1)
                If mBorder.RightEdge Then g.DrawLine(p, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
                If mBorder.TopEdge Then g.DrawLine(p, r.Left, r.Top, r.Right - 1, r.Top)
            End Using
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then mToolTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

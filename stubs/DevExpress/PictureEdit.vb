' Stand-in for DevExpress.XtraEditors.PictureEdit and its repository settings (outside code): a
' control that shows an Image by a size mode, zooms with the mouse wheel, pans by dragging or by
' its scroll bars, and draws context buttons over the picture that raise Click.

Namespace DevExpress.XtraEditors.Controls
    Public Enum PictureSizeMode
        Clip
        Stretch
        Zoom
        StretchHorizontal
        StretchVertical
        Squeeze
    End Enum

    Public Enum CameraMenuItemVisibility
        Auto
        Always
        Never
    End Enum
End Namespace

Namespace DevExpress.XtraEditors.Repository

    Public Class RepositoryItemPictureEdit
        Implements ComponentModel.ISupportInitialize

        Private mSizeMode As Controls.PictureSizeMode = Controls.PictureSizeMode.Clip
        Private mShowScrollBars As Boolean
        Friend Owner As PictureEdit

        Public Sub New()
            ContextButtons = New Utils.ContextItemCollection
        End Sub

        Public Property SizeMode As Controls.PictureSizeMode
            Get
                Return mSizeMode
            End Get
            Set(value As Controls.PictureSizeMode)
                mSizeMode = value
                Refresh()
            End Set
        End Property

        Public Property ShowScrollBars As Boolean
            Get
                Return mShowScrollBars
            End Get
            Set(value As Boolean)
                mShowScrollBars = value
                Refresh()
            End Set
        End Property

        ''' <summary>Default and True both let the mouse wheel zoom the picture.</summary>
        Public Property AllowZoomOnMouseWheel As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property AllowScrollViaMouseDrag As Boolean
        ''' <summary>The stand-in has no built-in picture menu; the callers set their own.</summary>
        Public Property ShowMenu As Boolean = True
        ''' <summary>How much one wheel notch zooms: 1 is a step of a tenth.</summary>
        Public Property ZoomAccelerationFactor As Double = 1
        Public Property ShowCameraMenuItem As Controls.CameraMenuItemVisibility = Controls.CameraMenuItemVisibility.Auto
        Public ReadOnly Property ContextButtons As Utils.ContextItemCollection

        Private Sub Refresh()
            If Owner IsNot Nothing Then Owner.ResetView()
        End Sub

        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
            Refresh()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Class PictureEdit
        Inherits Control

        Private ReadOnly mProperties As New Repository.RepositoryItemPictureEdit
        Private mImage As Image
        Private mZoom As Double = 1
        Private mOffset As Point
        Private mDragFrom As Point?
        Private mMouseInside As Boolean
        Private mPressedButton As Utils.ContextButton
        Private mTipButton As Utils.ContextButton
        Private ReadOnly mTip As New ToolTip
        Private WithEvents mHScroll As New HScrollBar With {.Dock = DockStyle.Bottom, .Visible = False}
        Private WithEvents mVScroll As New VScrollBar With {.Dock = DockStyle.Right, .Visible = False}

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            mProperties.Owner = Me
            mProperties.ContextButtons.Owner = Me
            Controls.Add(mHScroll)
            Controls.Add(mVScroll)
        End Sub

        Public ReadOnly Property Properties As Repository.RepositoryItemPictureEdit
            Get
                Return mProperties
            End Get
        End Property

        Public Property Image As Image
            Get
                Return mImage
            End Get
            Set(value As Image)
                mImage = value
                ResetView()
            End Set
        End Property

        Friend Sub ResetView()
            mZoom = 1
            mOffset = Point.Empty
            UpdateScrollBars()
            Invalidate()
        End Sub

        Private ReadOnly Property ViewArea As Rectangle
            Get
                Dim r As Rectangle = ClientRectangle
                If mVScroll.Visible Then r.Width -= mVScroll.Width
                If mHScroll.Visible Then r.Height -= mHScroll.Height
                Return r
            End Get
        End Property

        ''' <summary>The picture's size on screen: the size mode's fit, times the wheel zoom.</summary>
        Private Function ShownSize(area As Rectangle) As SizeF
            If mImage Is Nothing Then Return SizeF.Empty
            Dim w As Double = mImage.Width, h As Double = mImage.Height
            Dim fit As Double = Math.Min(area.Width / w, area.Height / h)
            Select Case mProperties.SizeMode
                Case Global.DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch : Return New SizeF(CSng(area.Width * mZoom), CSng(area.Height * mZoom))
                Case Global.DevExpress.XtraEditors.Controls.PictureSizeMode.StretchHorizontal : Return New SizeF(CSng(area.Width * mZoom), CSng(h * mZoom))
                Case Global.DevExpress.XtraEditors.Controls.PictureSizeMode.StretchVertical : Return New SizeF(CSng(w * mZoom), CSng(area.Height * mZoom))
                Case Global.DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom : Return New SizeF(CSng(w * fit * mZoom), CSng(h * fit * mZoom))
                Case Global.DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
                    ' Only a picture larger than the area is made smaller.
                    Dim f As Double = Math.Min(1, fit)
                    Return New SizeF(CSng(w * f * mZoom), CSng(h * f * mZoom))
                Case Else : Return New SizeF(CSng(w * mZoom), CSng(h * mZoom))
            End Select
        End Function

        Private Function ImageBounds() As RectangleF
            Dim area As Rectangle = ViewArea
            Dim size As SizeF = ShownSize(area)
            Dim x As Single, y As Single
            If mProperties.SizeMode = Global.DevExpress.XtraEditors.Controls.PictureSizeMode.Clip AndAlso mZoom = 1 Then
                x = 0 : y = 0
            Else
                x = If(size.Width <= area.Width, (area.Width - size.Width) / 2, 0)
                y = If(size.Height <= area.Height, (area.Height - size.Height) / 2, 0)
            End If
            Return New RectangleF(x - mOffset.X, y - mOffset.Y, size.Width, size.Height)
        End Function

        Private Sub UpdateScrollBars()
            Dim size As SizeF = ShownSize(ClientRectangle)
            Dim showH As Boolean = mProperties.ShowScrollBars AndAlso size.Width > ClientSize.Width
            Dim showV As Boolean = mProperties.ShowScrollBars AndAlso size.Height > ClientSize.Height
            mHScroll.Visible = showH
            mVScroll.Visible = showV
            Dim area As Rectangle = ViewArea
            If showH Then
                mHScroll.Maximum = CInt(size.Width) : mHScroll.LargeChange = Math.Max(1, area.Width)
                mHScroll.Value = Math.Max(0, Math.Min(mOffset.X, Math.Max(0, mHScroll.Maximum - mHScroll.LargeChange + 1)))
            End If
            If showV Then
                mVScroll.Maximum = CInt(size.Height) : mVScroll.LargeChange = Math.Max(1, area.Height)
                mVScroll.Value = Math.Max(0, Math.Min(mOffset.Y, Math.Max(0, mVScroll.Maximum - mVScroll.LargeChange + 1)))
            End If
        End Sub

        Private Sub ClampOffset()
            Dim area As Rectangle = ViewArea
            Dim size As SizeF = ShownSize(area)
            mOffset = New Point(Math.Max(0, Math.Min(mOffset.X, CInt(size.Width - area.Width))),
                                Math.Max(0, Math.Min(mOffset.Y, CInt(size.Height - area.Height))))
        End Sub

        Private Sub Scrolled(sender As Object, e As ScrollEventArgs) Handles mHScroll.Scroll, mVScroll.Scroll
            mOffset = New Point(If(mHScroll.Visible, mHScroll.Value, 0), If(mVScroll.Visible, mVScroll.Value, 0))
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            ClampOffset()
            UpdateScrollBars()
        End Sub

#Region "Context buttons"

        Private Function ButtonShown(b As Utils.ContextButton) As Boolean
            Select Case b.Visibility
                Case Utils.ContextItemVisibility.Visible : Return True
                Case Utils.ContextItemVisibility.Hidden : Return False
                Case Else : Return mMouseInside
            End Select
        End Function

        ''' <summary>Where each shown button is: in a row along its edge, 24 pixels square.</summary>
        Private Function ButtonBounds() As List(Of KeyValuePair(Of Utils.ContextButton, Rectangle))
            Const side As Integer = 24, gap As Integer = 4
            Dim area As Rectangle = ViewArea
            Dim result As New List(Of KeyValuePair(Of Utils.ContextButton, Rectangle))
            Dim counts As New Dictionary(Of Utils.ContextItemAlignment, Integer)
            For Each b As Utils.ContextButton In mProperties.ContextButtons
                If Not ButtonShown(b) Then Continue For
                Dim n As Integer = 0
                counts.TryGetValue(b.Alignment, n)
                counts(b.Alignment) = n + 1
                Dim x As Integer, y As Integer
                Select Case b.Alignment
                    Case Utils.ContextItemAlignment.Near : x = gap + n * (side + gap) : y = gap
                    Case Utils.ContextItemAlignment.NearBottom : x = gap + n * (side + gap) : y = area.Bottom - side - gap
                    Case Utils.ContextItemAlignment.FarBottom : x = area.Right - (n + 1) * (side + gap) : y = area.Bottom - side - gap
                    Case Utils.ContextItemAlignment.Center : x = (area.Width - side) \ 2 + n * (side + gap) : y = (area.Height - side) \ 2
                    Case Else : x = area.Right - (n + 1) * (side + gap) : y = gap
                End Select
                result.Add(New KeyValuePair(Of Utils.ContextButton, Rectangle)(b, New Rectangle(x, y, side, side)))
            Next
            Return result
        End Function

        Private Function ButtonAt(pt As Point) As Utils.ContextButton
            For Each kv In ButtonBounds()
                If kv.Value.Contains(pt) Then Return kv.Key
            Next
            Return Nothing
        End Function

#End Region

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            If mImage IsNot Nothing Then
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.DrawImage(mImage, ImageBounds())
            End If
            For Each kv In ButtonBounds()
                Using back As New SolidBrush(Color.FromArgb(If(kv.Key Is mPressedButton, 220, 160), Color.White))
                    g.FillRectangle(back, kv.Value)
                End Using
                g.DrawRectangle(Pens.Gray, kv.Value)
                If kv.Key.Glyph IsNot Nothing Then
                    Dim r As Rectangle = kv.Value
                    r.Inflate(-3, -3)
                    g.DrawImage(kv.Key.Glyph, r)
                End If
            Next
            ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            mMouseInside = True
            Invalidate()
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            ' Still inside when the mouse went onto one of the scroll bars.
            mMouseInside = ClientRectangle.Contains(PointToClient(Control.MousePosition))
            Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            mPressedButton = ButtonAt(e.Location)
            If mPressedButton Is Nothing AndAlso mProperties.AllowScrollViaMouseDrag Then mDragFrom = e.Location
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If mDragFrom.HasValue Then
                mOffset = New Point(mOffset.X - (e.X - mDragFrom.Value.X), mOffset.Y - (e.Y - mDragFrom.Value.Y))
                mDragFrom = e.Location
                ClampOffset()
                UpdateScrollBars()
                Invalidate()
            End If
            Dim over As Utils.ContextButton = ButtonAt(e.Location)
            If over IsNot mTipButton Then
                mTipButton = over
                mTip.SetToolTip(Me, If(over Is Nothing, Nothing, over.ToolTip))
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            mDragFrom = Nothing
            Dim pressed As Utils.ContextButton = mPressedButton
            mPressedButton = Nothing
            Invalidate()
            If pressed IsNot Nothing AndAlso pressed Is ButtonAt(e.Location) Then pressed.PerformClick()
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If mImage Is Nothing OrElse mProperties.AllowZoomOnMouseWheel = Utils.DefaultBoolean.False Then Return
            Dim factor As Double = Math.Pow(1 + 0.1 * Math.Max(0.1, mProperties.ZoomAccelerationFactor), e.Delta / 120.0)
            mZoom = Math.Max(0.05, Math.Min(20, mZoom * factor))
            ClampOffset()
            UpdateScrollBars()
            Invalidate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then mTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

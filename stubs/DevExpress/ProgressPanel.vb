' Stand-in for DevExpress.XtraWaitForm.ProgressPanel (outside code): a plain wait panel that paints
' a ring of dots as the wait marker, the Caption in AppearanceCaption's font and the Description
' below it in Appearance's font, on Appearance's BackColor when UseBackColor is set.
Namespace DevExpress.XtraWaitForm
    Public Class ProgressPanel
        Inherits Control

        Private WithEvents mAppearance As New DevExpress.Utils.AppearanceObject
        Private WithEvents mAppearanceCaption As New DevExpress.Utils.AppearanceObject
        Private mLookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel
        Private mCaption As String = "Please Wait"
        Private mDescription As String = "Loading ..."

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or
                     ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw, True)
        End Sub

        Public ReadOnly Property Appearance() As DevExpress.Utils.AppearanceObject
            Get
                Return mAppearance
            End Get
        End Property

        Public ReadOnly Property AppearanceCaption() As DevExpress.Utils.AppearanceObject
            Get
                Return mAppearanceCaption
            End Get
        End Property

        Public ReadOnly Property LookAndFeel() As DevExpress.LookAndFeel.UserLookAndFeel
            Get
                Return mLookAndFeel
            End Get
        End Property

        Public Property Caption() As String
            Get
                Return mCaption
            End Get
            Set(ByVal value As String)
                mCaption = value
                Invalidate()
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
                Invalidate()
            End Set
        End Property

        Private Sub Appearance_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles mAppearance.Changed, mAppearanceCaption.Changed
            BackColor = mAppearance.GetBackColor(BackColor)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            ' The wait marker: eight dots on a ring at the left, as high as the panel allows.
            Dim size As Integer = Math.Max(8, Math.Min(Height - 8, 48))
            Dim cx As Single = 4 + size / 2.0F
            Dim cy As Single = Height / 2.0F
            Dim dot As Single = size / 6.0F
            For i As Integer = 0 To 7
                Dim a As Double = i * Math.PI / 4
                Dim x As Single = cx + CSng(Math.Cos(a) * (size / 2.0F - dot / 2))
                Dim y As Single = cy + CSng(Math.Sin(a) * (size / 2.0F - dot / 2))
                Using b As New SolidBrush(Color.FromArgb(80 + i * 20, ForeColor))
                    g.FillEllipse(b, x - dot / 2, y - dot / 2, dot, dot)
                End Using
            Next

            ' The caption, then the description under it, left of centre after the marker.
            Dim left As Integer = size + 16
            Dim captionFont As Font = mAppearanceCaption.GetFont(Font)
            Dim descriptionFont As Font = mAppearance.GetFont(Font)
            Dim captionHeight As Integer = If(String.IsNullOrEmpty(mCaption), 0, TextRenderer.MeasureText(g, mCaption, captionFont).Height)
            Dim descriptionHeight As Integer = If(String.IsNullOrEmpty(mDescription), 0, TextRenderer.MeasureText(g, mDescription, descriptionFont).Height)
            Dim top As Integer = (Height - captionHeight - descriptionHeight) \ 2
            If captionHeight > 0 Then
                TextRenderer.DrawText(g, mCaption, captionFont, New Point(left, top), ForeColor)
            End If
            If descriptionHeight > 0 Then
                TextRenderer.DrawText(g, mDescription, descriptionFont, New Point(left, top + captionHeight), ForeColor)
            End If
        End Sub
    End Class
End Namespace

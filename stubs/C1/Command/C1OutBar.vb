' Stand-in for the ComponentOne C1Command component (C1.Win.C1Command.C1OutBar/C1OutPage): an
' Outlook-style bar. The pages are child controls; the bar draws one caption per page, the
' selected page's content below its caption and the captions of the later pages at the bottom.
' A click on a caption selects that page.
Imports System.ComponentModel

Namespace C1.Win.C1Command

    ''' <summary>One page of an outlook bar; its controls fill the page's content area.</summary>
    <ToolboxItem(False)>
    Public Class C1OutPage
        Inherits Panel

        Friend mCaption As Rectangle

        ''' <summary>The page's caption button, in the bar's client coordinates.</summary>
        <Browsable(False)>
        Public ReadOnly Property CaptionBounds() As Rectangle
            Get
                Return mCaption
            End Get
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Parent IsNot Nothing Then Parent.Invalidate()
        End Sub
    End Class

    ''' <summary>The pages of a bar, in caption order (the order they were added in).</summary>
    Public Class C1OutPageCollection
        Implements IEnumerable

        Private ReadOnly mBar As C1OutBar

        Friend Sub New(ByVal bar As C1OutBar)
            mBar = bar
        End Sub

        Friend Function List() As List(Of C1OutPage)
            Dim l As New List(Of C1OutPage)
            For Each c As Control In mBar.Controls
                If TypeOf c Is C1OutPage Then l.Add(CType(c, C1OutPage))
            Next
            Return l
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return List().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As C1OutPage
            Get
                Return List()(index)
            End Get
        End Property

        Public Sub Add(ByVal page As C1OutPage)
            mBar.Controls.Add(page)
        End Sub

        Public Sub Remove(ByVal page As C1OutPage)
            mBar.Controls.Remove(page)
        End Sub

        Friend Function IndexOf(ByVal page As C1OutPage) As Integer
            Return List().IndexOf(page)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List().GetEnumerator()
        End Function
    End Class

    Public Class C1OutBar
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        ' The designer brackets its settings with these; the bar lays itself out as they come.
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private ReadOnly mPages As C1OutPageCollection
        Private mSelected As C1OutPage
        Private mHot As C1OutPage
        Private mLookAndFeel As LookAndFeelEnum = LookAndFeelEnum.Default
        Private mVisualStyle As VisualStyle = VisualStyle.Custom
        Private mVisualStyleBase As VisualStyle = VisualStyle.Custom
        Private mShowScrollButtons As Boolean = True

        ''' <summary>Raised after another page became the selected one.</summary>
        Public Event SelectedPageChanged As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            mPages = New C1OutPageCollection(Me)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property Pages() As C1OutPageCollection
            Get
                Return mPages
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property SelectedPage() As C1OutPage
            Get
                Return mSelected
            End Get
            Set(ByVal value As C1OutPage)
                If value IsNot Nothing AndAlso value.Parent IsNot Me Then Exit Property
                If value Is mSelected Then Exit Property
                mSelected = value
                ArrangePages()
                OnSelectedPageChanged(EventArgs.Empty)
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property SelectedIndex() As Integer
            Get
                Return mPages.IndexOf(mSelected)
            End Get
            Set(ByVal value As Integer)
                Dim l As List(Of C1OutPage) = mPages.List()
                If value >= 0 AndAlso value < l.Count Then SelectedPage = l(value)
            End Set
        End Property

        Public Property LookAndFeel() As LookAndFeelEnum
            Get
                Return mLookAndFeel
            End Get
            Set(ByVal value As LookAndFeelEnum)
                mLookAndFeel = value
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

        Public Property VisualStyleBase() As VisualStyle
            Get
                Return mVisualStyleBase
            End Get
            Set(ByVal value As VisualStyle)
                mVisualStyleBase = value
            End Set
        End Property

        Public Property ShowScrollButtons() As Boolean
            Get
                Return mShowScrollButtons
            End Get
            Set(ByVal value As Boolean)
                mShowScrollButtons = value
            End Set
        End Property

        Protected Overridable Sub OnSelectedPageChanged(ByVal e As EventArgs)
            RaiseEvent SelectedPageChanged(Me, e)
        End Sub

        Private Function CaptionHeight() As Integer
            Return Font.Height + 8
        End Function

        ' Captions of the pages up to the selected one at the top, the selected page's content
        ' under them, the captions of the later pages at the bottom.
        Private Sub ArrangePages()
            Dim l As List(Of C1OutPage) = mPages.List()
            If mSelected IsNot Nothing AndAlso Not l.Contains(mSelected) Then mSelected = Nothing
            If mSelected Is Nothing AndAlso l.Count > 0 Then mSelected = l(0)
            Dim ch As Integer = CaptionHeight()
            Dim sel As Integer = l.IndexOf(mSelected)
            Dim w As Integer = ClientSize.Width
            Dim contentTop As Integer = (sel + 1) * ch
            Dim contentH As Integer = Math.Max(0, ClientSize.Height - l.Count * ch)
            For i As Integer = 0 To l.Count - 1
                Dim p As C1OutPage = l(i)
                If i <= sel Then
                    p.mCaption = New Rectangle(0, i * ch, w, ch)
                Else
                    p.mCaption = New Rectangle(0, contentTop + contentH + (i - sel - 1) * ch, w, ch)
                End If
                If p Is mSelected Then
                    p.SetBounds(0, contentTop, w, contentH)
                    p.Visible = True
                Else
                    p.Visible = False
                End If
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim had As C1OutPage = mSelected
            ArrangePages()
            If had Is Nothing AndAlso mSelected IsNot Nothing Then OnSelectedPageChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
            MyBase.OnControlRemoved(e)
            Dim removedSelected As Boolean = e.Control Is mSelected
            If removedSelected Then mSelected = Nothing
            ArrangePages()
            If removedSelected Then OnSelectedPageChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            ArrangePages()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            ArrangePages()
        End Sub

        Private Function PageAt(ByVal p As Point) As C1OutPage
            For Each pg As C1OutPage In mPages.List()
                If pg.mCaption.Contains(p) Then Return pg
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim pg As C1OutPage = PageAt(e.Location)
            If pg IsNot mHot Then mHot = pg : Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            mHot = Nothing
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left Then
                Dim pg As C1OutPage = PageAt(e.Location)
                If pg IsNot Nothing Then SelectedPage = pg
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            For Each pg As C1OutPage In mPages.List()
                Dim r As Rectangle = pg.mCaption
                If r.Height <= 0 Then Continue For
                Dim back As Color = If(pg Is mSelected, SystemColors.ControlLight, If(pg Is mHot, SystemColors.ControlLightLight, SystemColors.Control))
                Using br As New SolidBrush(back)
                    g.FillRectangle(br, r)
                End Using
                ControlPaint.DrawBorder3D(g, r, Border3DStyle.RaisedInner)
                Dim tr As Rectangle = r
                tr.Inflate(-6, 0)
                TextRenderer.DrawText(g, pg.Text, Font, tr, SystemColors.ControlText,
                                      TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
            Next
            MyBase.OnPaint(e)
        End Sub
    End Class

End Namespace

' Stand-in for DevExpress.XtraBars (outside code): a BarManager that, once initialised, shows each
' of its bars as a WinForms ToolStrip in the bar dock control of the bar's side, with a button (or
' a drop-down for a sub item) per linked item. A click, or the item's shortcut pressed on the
' manager's form, raises the item's ItemClick.

Namespace DevExpress.XtraBars

    Public Enum BarDockStyle
        None
        Left
        Top
        Right
        Bottom
        Standalone
    End Enum

    Public Enum BarItemPaintStyle
        Standard
        Caption
        CaptionInMenu
        CaptionGlyph
    End Enum

    Public Class BarShortcut
        Public Sub New(key As Keys)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As Keys
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs
        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As BarItem
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class BarItem
        Inherits ComponentModel.Component

        Private mCaption As String = ""
        Private mGlyph As Image
        Private mEnabled As Boolean = True
        Friend ReadOnly Shown As New List(Of ToolStripItem)

        Public Event ItemClick As ItemClickEventHandler

        Public Property Id As Integer
        Public Property Name As String
        Public Property ItemShortcut As BarShortcut
        Public Property PaintStyle As BarItemPaintStyle = BarItemPaintStyle.Standard

        Public Property Caption As String
            Get
                Return mCaption
            End Get
            Set(value As String)
                mCaption = value
                For Each t As ToolStripItem In Shown
                    t.Text = value
                Next
            End Set
        End Property

        Public Property Glyph As Image
            Get
                Return mGlyph
            End Get
            Set(value As Image)
                mGlyph = value
                For Each t As ToolStripItem In Shown
                    t.Image = value
                    t.DisplayStyle = ShowStyle()
                Next
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(value As Boolean)
                mEnabled = value
                For Each t As ToolStripItem In Shown
                    t.Enabled = value
                Next
            End Set
        End Property

        Friend Function ShowStyle() As ToolStripItemDisplayStyle
            If mGlyph Is Nothing Then Return ToolStripItemDisplayStyle.Text
            If PaintStyle = BarItemPaintStyle.CaptionGlyph Then Return ToolStripItemDisplayStyle.ImageAndText
            Return ToolStripItemDisplayStyle.Image
        End Function

        Public Sub PerformClick()
            If mEnabled Then OnClick()
        End Sub

        ''' <summary>What a click does: raise ItemClick (items with a command of their own do more).</summary>
        Protected Overridable Sub OnClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub

        ''' <summary>The WinForms item that shows this bar item on a tool strip or in a menu.</summary>
        Friend Overridable Function CreateToolStripItem(inMenu As Boolean) As ToolStripItem
            Dim t As ToolStripItem = If(inMenu, DirectCast(New ToolStripMenuItem(), ToolStripItem), New ToolStripButton())
            t.Text = mCaption
            t.Image = mGlyph
            t.DisplayStyle = If(inMenu, ToolStripItemDisplayStyle.ImageAndText, ShowStyle())
            t.ToolTipText = mCaption
            t.Enabled = mEnabled
            AddHandler t.Click, Sub() PerformClick()
            Shown.Add(t)
            Return t
        End Function
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarCheckItem
        Inherits BarItem

        Private mChecked As Boolean

        Public Property Checked As Boolean
            Get
                Return mChecked
            End Get
            Set(value As Boolean)
                mChecked = value
                For Each t As ToolStripItem In Shown
                    If TypeOf t Is ToolStripMenuItem Then DirectCast(t, ToolStripMenuItem).Checked = value
                    If TypeOf t Is ToolStripButton Then DirectCast(t, ToolStripButton).Checked = value
                Next
            End Set
        End Property
    End Class

    Public Class LinkPersistInfo
        Public Sub New(item As BarItem)
            Me.New(item, False)
        End Sub
        Public Sub New(item As BarItem, beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property BeginGroup As Boolean
    End Class

    Public Class LinksInfo
        Inherits List(Of LinkPersistInfo)
    End Class

    ''' <summary>An item that opens a drop-down of its own linked items.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Public ReadOnly Property LinksPersistInfo As New LinksInfo

        Friend Overrides Function CreateToolStripItem(inMenu As Boolean) As ToolStripItem
            Dim t As ToolStripDropDownItem = If(inMenu, DirectCast(New ToolStripMenuItem(), ToolStripDropDownItem), New ToolStripDropDownButton())
            t.Text = Caption
            t.Image = Glyph
            t.DisplayStyle = If(Glyph Is Nothing OrElse PaintStyle = BarItemPaintStyle.CaptionInMenu, ToolStripItemDisplayStyle.Text, ShowStyle())
            t.Enabled = Enabled
            AddLinks(t.DropDownItems, LinksPersistInfo, True)
            Shown.Add(t)
            Return t
        End Function

        Friend Shared Sub AddLinks(target As ToolStripItemCollection, links As IEnumerable(Of LinkPersistInfo), inMenu As Boolean)
            For Each link As LinkPersistInfo In links
                If link.BeginGroup AndAlso target.Count > 0 Then target.Add(New ToolStripSeparator)
                target.Add(link.Item.CreateToolStripItem(inMenu))
            Next
        End Sub
    End Class

    Public Class BarOptions
        Public Property AllowQuickCustomization As Boolean = True
        Public Property DisableClose As Boolean
        Public Property DisableCustomization As Boolean
        Public Property DrawDragBorder As Boolean = True
    End Class

    Public Class Bar
        Public Property BarName As String
        Public Property Text As String
        Public Property DockCol As Integer
        Public Property DockRow As Integer
        Public Property DockStyle As BarDockStyle = BarDockStyle.Top
        Public ReadOnly Property LinksPersistInfo As New LinksInfo
        Public ReadOnly Property OptionsBar As New BarOptions
        Friend Strip As ToolStrip
    End Class

    Public Class BarDockControl
        Inherits Panel

        Public Sub New()
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
        End Sub
    End Class

    Public Class BarManager
        Inherits ComponentModel.Component
        Implements ComponentModel.ISupportInitialize

        Private mForm As Control
        Private mInitializing As Boolean

        Public Sub New()
        End Sub

        Public Sub New(container As ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Bars As New List(Of Bar)
        Public ReadOnly Property DockControls As New List(Of BarDockControl)
        Public ReadOnly Property Items As New List(Of BarItem)
        Public Property AllowCustomization As Boolean = True
        Public Property MaxItemId As Integer

        ''' <summary>The form (or control) the bars belong to; its keys reach the items' shortcuts.</summary>
        Public Property Form As Control
            Get
                Return mForm
            End Get
            Set(value As Control)
                If TypeOf mForm Is Form Then RemoveHandler mForm.KeyDown, AddressOf FormKeyDown
                mForm = value
                If TypeOf mForm Is Form Then
                    DirectCast(mForm, Form).KeyPreview = True
                    AddHandler mForm.KeyDown, AddressOf FormKeyDown
                End If
                If Not mInitializing Then Build()
            End Set
        End Property

        Private Sub FormKeyDown(sender As Object, e As KeyEventArgs)
            For Each item As BarItem In Items
                If item.ItemShortcut IsNot Nothing AndAlso item.ItemShortcut.Key = e.KeyData AndAlso item.Enabled Then
                    item.PerformClick()
                    e.Handled = True
                    Return
                End If
            Next
        End Sub

        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
            mInitializing = True
        End Sub

        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
            mInitializing = False
            Build()
        End Sub

        ''' <summary>Puts each bar, as a tool strip, into the dock control of its side.</summary>
        Private Sub Build()
            For Each bar As Bar In Bars
                If bar.Strip IsNot Nothing Then Continue For
                Dim side As DockStyle
                Select Case bar.DockStyle
                    Case BarDockStyle.Left : side = DockStyle.Left
                    Case BarDockStyle.Right : side = DockStyle.Right
                    Case BarDockStyle.Bottom : side = DockStyle.Bottom
                    Case Else : side = DockStyle.Top
                End Select
                Dim host As BarDockControl = DockControls.Find(Function(d) d.Dock = side)
                If host Is Nothing Then Continue For
                Dim strip As New ToolStrip With {.Dock = If(side = DockStyle.Left OrElse side = DockStyle.Right, DockStyle.Fill, DockStyle.Top), .GripStyle = ToolStripGripStyle.Hidden, .Text = bar.Text}
                If side = DockStyle.Left OrElse side = DockStyle.Right Then strip.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow
                BarSubItem.AddLinks(strip.Items, bar.LinksPersistInfo, False)
                bar.Strip = strip
                host.Controls.Add(strip)
            Next
        End Sub
    End Class

End Namespace

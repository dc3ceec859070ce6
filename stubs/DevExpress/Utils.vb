' Stand-in for DevExpress.Utils (outside code): the three-state boolean, the context buttons drawn
' over an editor, and the menu items that views turn into WinForms context menus. (The appearance
' objects are in AppearanceObject.vb.)

Namespace DevExpress.Utils

    ''' <summary>True is 0 and False 1, so that -(Not b) turns a Boolean into its DefaultBoolean.</summary>
    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum ContextItemAlignment
        Near
        Far
        NearBottom
        FarBottom
        Center
    End Enum

    ''' <summary>Default: shown while the mouse is over the editor.</summary>
    Public Enum ContextItemVisibility
        [Default]
        Visible
        Hidden
    End Enum

    Public Class ContextItemClickEventArgs
        Inherits EventArgs
        Public Sub New(item As ContextButton)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As ContextButton
    End Class

    Public Delegate Sub ContextItemClickEventHandler(sender As Object, e As ContextItemClickEventArgs)

    ''' <summary>A small glyph button drawn over an editor at one of its edges.</summary>
    Public Class ContextButton
        Private mVisibility As ContextItemVisibility = ContextItemVisibility.Default
        Private mGlyph As Image
        Friend Owner As Control

        Public Event Click As ContextItemClickEventHandler

        Public Property Name As String
        Public Property ToolTip As String
        Public Property Id As Guid = Guid.NewGuid()
        Public Property Alignment As ContextItemAlignment = ContextItemAlignment.Far

        Public Property Glyph As Image
            Get
                Return mGlyph
            End Get
            Set(value As Image)
                mGlyph = value
                If Owner IsNot Nothing Then Owner.Invalidate()
            End Set
        End Property

        Public Property Visibility As ContextItemVisibility
            Get
                Return mVisibility
            End Get
            Set(value As ContextItemVisibility)
                mVisibility = value
                If Owner IsNot Nothing Then Owner.Invalidate()
            End Set
        End Property

        Friend Sub PerformClick()
            RaiseEvent Click(Me, New ContextItemClickEventArgs(Me))
        End Sub
    End Class

    Public Class ContextItemCollection
        Inherits ObjectModel.Collection(Of ContextButton)

        Private mOwner As Control

        Friend Property Owner As Control
            Get
                Return mOwner
            End Get
            Set(value As Control)
                mOwner = value
                For Each b As ContextButton In Me
                    b.Owner = value
                Next
            End Set
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As ContextButton)
            item.Owner = mOwner
            MyBase.InsertItem(index, item)
            If mOwner IsNot Nothing Then mOwner.Invalidate()
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.Menu

    Public Class DXMenuItem
        Public Event Click As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(caption As String, click As EventHandler)
            Me.Caption = caption
            If click IsNot Nothing Then AddHandler Me.Click, click
        End Sub

        Public Property Caption As String
        Public Property Tag As Object
        ''' <summary>True: a separator comes before the item.</summary>
        Public Property BeginGroup As Boolean

        Public Sub GenerateClickEvent()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The WinForms menu item that shows this item.</summary>
        Friend Overridable Function ToToolStripItem() As ToolStripMenuItem
            Dim mi As New ToolStripMenuItem(Caption) With {.Tag = Me}
            AddHandler mi.Click, Sub() GenerateClickEvent()
            Return mi
        End Function
    End Class

    Public Class DXMenuItemCollection
        Inherits ObjectModel.Collection(Of DXMenuItem)
    End Class

    Public Class DXSubMenuItem
        Inherits DXMenuItem

        Public ReadOnly Property Items As New DXMenuItemCollection

        Friend Overrides Function ToToolStripItem() As ToolStripMenuItem
            Dim mi As ToolStripMenuItem = MyBase.ToToolStripItem()
            AddItems(mi.DropDownItems, Items)
            Return mi
        End Function

        Friend Shared Sub AddItems(target As ToolStripItemCollection, items As IEnumerable(Of DXMenuItem))
            For Each it As DXMenuItem In items
                If it.BeginGroup AndAlso target.Count > 0 Then target.Add(New ToolStripSeparator)
                target.Add(it.ToToolStripItem())
            Next
        End Sub
    End Class

    Public Class DXPopupMenu
        Inherits DXSubMenuItem

        ''' <summary>Shows the items as a context menu at the point of the control.</summary>
        Public Sub ShowPopup(control As Control, pt As Point)
            Dim strip As New ContextMenuStrip
            AddItems(strip.Items, Items)
            If strip.Items.Count = 0 Then Return
            AddHandler strip.Closed, Sub() control.BeginInvoke(New MethodInvoker(AddressOf strip.Dispose))
            strip.Show(control, pt)
        End Sub
    End Class

End Namespace

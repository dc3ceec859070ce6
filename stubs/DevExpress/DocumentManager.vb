' Stand-in for DevExpress.XtraBars.Docking2010 (outside code): a DocumentManager that shows the MDI
' children of its MdiParent as tabs through its View. The documents and events every view has are
' in BaseView; TabbedView.vb draws the tabs and floats and docks the children.

Namespace DevExpress.XtraBars.Docking2010

    Public Class DocumentManager
        Inherits ComponentModel.Component

        Private mMdiParent As Form
        Private mView As Views.BaseView

        Public Sub New()
        End Sub

        Public Sub New(container As ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property ViewCollection As New List(Of Views.BaseView)

        ''' <summary>The MDI form whose children become documents.</summary>
        Public Property MdiParent As Form
            Get
                Return mMdiParent
            End Get
            Set(value As Form)
                mMdiParent = value
                AttachView()
            End Set
        End Property

        Public Property View As Views.BaseView
            Get
                Return mView
            End Get
            Set(value As Views.BaseView)
                mView = value
                If value IsNot Nothing AndAlso Not ViewCollection.Contains(value) Then ViewCollection.Add(value)
                AttachView()
            End Set
        End Property

        Private Sub AttachView()
            If mView IsNot Nothing AndAlso mMdiParent IsNot Nothing Then mView.Attach(Me, mMdiParent)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Docking2010.Views

    Public Class DocumentEventArgs
        Inherits EventArgs
        Public Sub New(document As BaseDocument)
            Me.Document = document
        End Sub
        Public ReadOnly Property Document As BaseDocument
    End Class

    Public Class DocumentCancelEventArgs
        Inherits ComponentModel.CancelEventArgs
        Public Sub New(document As BaseDocument)
            Me.Document = document
        End Sub
        Public ReadOnly Property Document As BaseDocument
    End Class

    Public Delegate Sub DocumentEventHandler(sender As Object, e As DocumentEventArgs)
    Public Delegate Sub DocumentCancelEventHandler(sender As Object, e As DocumentCancelEventArgs)

    Public Class BaseViewHitInfo
        Public Sub New(document As BaseDocument)
            Me.Document = document
        End Sub
        ''' <summary>The document under the mouse, or Nothing.</summary>
        Public ReadOnly Property Document As BaseDocument
    End Class

    Public Class PopupMenuShowingEventArgs
        Inherits EventArgs
        Public Sub New(menu As Utils.Menu.DXPopupMenu, hitInfo As BaseViewHitInfo)
            Me.Menu = menu
            Me.HitInfo = hitInfo
        End Sub
        Public ReadOnly Property Menu As Utils.Menu.DXPopupMenu
        Public ReadOnly Property HitInfo As BaseViewHitInfo
        ''' <summary>False keeps the menu from being shown.</summary>
        Public Property Allow As Boolean = True
    End Class

    Public Delegate Sub PopupMenuShowingEventHandler(sender As Object, e As PopupMenuShowingEventArgs)

    Public Class DocumentProperties
        Friend Owner As BaseDocument
        Private mAllowClose As Utils.DefaultBoolean = Utils.DefaultBoolean.Default

        ''' <summary>False hides the tab's close button and the Close menu item.</summary>
        Public Property AllowClose As Utils.DefaultBoolean
            Get
                Return mAllowClose
            End Get
            Set(value As Utils.DefaultBoolean)
                mAllowClose = value
                If Owner IsNot Nothing AndAlso Owner.View IsNot Nothing Then Owner.View.Repaint()
            End Set
        End Property

        Public Property AllowFloat As Utils.DefaultBoolean = Utils.DefaultBoolean.Default

        Friend ReadOnly Property CanClose As Boolean
            Get
                Return mAllowClose <> Utils.DefaultBoolean.False
            End Get
        End Property
    End Class

    ''' <summary>One MDI child shown by a view.</summary>
    Public Class BaseDocument
        Private mCaption As String
        Friend View As BaseView
        Friend SavedBorderStyle As FormBorderStyle = FormBorderStyle.Sizable
        Friend FloatBounds As Rectangle

        Public Sub New(view As BaseView, control As Control)
            Me.View = view
            Me.Control = control
            Properties = New DocumentProperties With {.Owner = Me}
        End Sub

        Public ReadOnly Property Control As Control
        Public ReadOnly Property Properties As DocumentProperties
        Public Property Tag As Object
        Public Property Tooltip As String
        Public Property IsFloating As Boolean

        Public ReadOnly Property Form As Form
            Get
                Return TryCast(Control, Form)
            End Get
        End Property

        ''' <summary>The tab text: the form's text unless a caption was set.</summary>
        Public Property Caption As String
            Get
                If mCaption IsNot Nothing Then Return mCaption
                Return If(Control Is Nothing, "", Control.Text)
            End Get
            Set(value As String)
                mCaption = value
                If View IsNot Nothing Then View.Repaint()
            End Set
        End Property
    End Class

    Public Class DocumentCollection
        Inherits ObjectModel.Collection(Of BaseDocument)
    End Class

    ''' <summary>What a view of a DocumentManager has: its documents, appearance and events.</summary>
    Public MustInherit Class BaseView
        Inherits ComponentModel.Component

        Public Event DocumentAdded As DocumentEventHandler
        Public Event DocumentActivated As DocumentEventHandler
        Public Event DocumentClosed As DocumentEventHandler
        Public Event BeginFloating As DocumentCancelEventHandler
        Public Event Floating As DocumentEventHandler
        Public Event EndDocking As DocumentEventHandler
        Public Event PopupMenuShowing As PopupMenuShowingEventHandler

        Public ReadOnly Property Documents As New DocumentCollection
        Public ReadOnly Property FloatDocuments As New DocumentCollection
        Public ReadOnly Property Appearance As New Utils.AppearanceObject
        Public Property Manager As DocumentManager

        Friend MustOverride Sub Attach(manager As DocumentManager, mdiParent As Form)
        Friend MustOverride Sub Repaint()

        Protected Sub RaiseDocumentAdded(doc As BaseDocument)
            RaiseEvent DocumentAdded(Me, New DocumentEventArgs(doc))
        End Sub
        Protected Sub RaiseDocumentActivated(doc As BaseDocument)
            RaiseEvent DocumentActivated(Me, New DocumentEventArgs(doc))
        End Sub
        Protected Sub RaiseDocumentClosed(doc As BaseDocument)
            RaiseEvent DocumentClosed(Me, New DocumentEventArgs(doc))
        End Sub
        Protected Function RaiseBeginFloating(doc As BaseDocument) As Boolean
            Dim e As New DocumentCancelEventArgs(doc)
            RaiseEvent BeginFloating(Me, e)
            Return Not e.Cancel
        End Function
        Protected Sub RaiseFloating(doc As BaseDocument)
            RaiseEvent Floating(Me, New DocumentEventArgs(doc))
        End Sub
        Protected Sub RaiseEndDocking(doc As BaseDocument)
            RaiseEvent EndDocking(Me, New DocumentEventArgs(doc))
        End Sub
        Protected Sub RaisePopupMenuShowing(e As PopupMenuShowingEventArgs)
            RaiseEvent PopupMenuShowing(Me, e)
        End Sub

        ''' <summary>The document of a control, docked or floating, or Nothing.</summary>
        Public Function FindDocument(control As Control) As BaseDocument
            For Each d As BaseDocument In Documents
                If d.Control Is control Then Return d
            Next
            For Each d As BaseDocument In FloatDocuments
                If d.Control Is control Then Return d
            Next
            Return Nothing
        End Function
    End Class

End Namespace

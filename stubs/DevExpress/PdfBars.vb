' Stand-in for DevExpress.XtraPdfViewer.Bars (outside code): the PDF viewer's command bar and its
' items. PdfBarController ties each item to the viewer; a click runs the item's command on it
' (open, save as, print, page, find, zoom). The form-data items stay disabled: the page pictures
' the renderer stand-in makes hold no form fields.

Namespace DevExpress.XtraPdfViewer.Bars

    Public Class PdfCommandBar
        Inherits XtraBars.Bar

        Private mControl As PdfViewer

        Public Sub New()
            Text = "PDF Viewer"
        End Sub

        Public Property Control As PdfViewer
            Get
                Return mControl
            End Get
            Set(value As PdfViewer)
                mControl = value
                For Each link As XtraBars.LinkPersistInfo In LinksPersistInfo
                    PdfBarController.Connect(link.Item, value)
                Next
            End Set
        End Property
    End Class

    Public Class PdfBarController
        Inherits ComponentModel.Component
        Implements ComponentModel.ISupportInitialize

        Private mControl As PdfViewer

        Public ReadOnly Property BarItems As New List(Of XtraBars.BarItem)

        Public Property Control As PdfViewer
            Get
                Return mControl
            End Get
            Set(value As PdfViewer)
                If mControl IsNot Nothing Then RemoveHandler mControl.ZoomChanged, AddressOf ViewerZoomChanged
                mControl = value
                If mControl IsNot Nothing Then AddHandler mControl.ZoomChanged, AddressOf ViewerZoomChanged
                ConnectAll()
            End Set
        End Property

        Friend Shared Sub Connect(item As XtraBars.BarItem, viewer As PdfViewer)
            If TypeOf item Is PdfBarItem Then DirectCast(item, PdfBarItem).Viewer = viewer
            If TypeOf item Is PdfCheckItem Then DirectCast(item, PdfCheckItem).Viewer = viewer
        End Sub

        Private Sub ConnectAll()
            For Each item As XtraBars.BarItem In BarItems
                Connect(item, mControl)
            Next
            ViewerZoomChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Ticks the zoom items that match the viewer's zoom.</summary>
        Private Sub ViewerZoomChanged(sender As Object, e As EventArgs)
            For Each item As XtraBars.BarItem In BarItems
                If TypeOf item Is PdfCheckItem Then DirectCast(item, PdfCheckItem).UpdateCheck()
            Next
        End Sub

        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
            ConnectAll()
        End Sub
    End Class

    ''' <summary>A bar button that runs a command on the viewer.</summary>
    Public MustInherit Class PdfBarItem
        Inherits XtraBars.BarButtonItem

        Friend Viewer As PdfViewer

        Protected Sub New(caption As String)
            Me.Caption = caption
        End Sub

        Protected Overrides Sub OnClick()
            MyBase.OnClick()
            If Viewer IsNot Nothing Then Execute(Viewer)
        End Sub

        Protected MustOverride Sub Execute(viewer As PdfViewer)
    End Class

    ''' <summary>A zoom item, ticked while the viewer shows that zoom.</summary>
    Public MustInherit Class PdfCheckItem
        Inherits XtraBars.BarCheckItem

        Friend Viewer As PdfViewer

        Protected Sub New(caption As String)
            Me.Caption = caption
        End Sub

        Protected Overrides Sub OnClick()
            MyBase.OnClick()
            If Viewer IsNot Nothing Then Execute(Viewer)
        End Sub

        Protected MustOverride Sub Execute(viewer As PdfViewer)
        Protected MustOverride Function IsCurrent(viewer As PdfViewer) As Boolean

        Friend Sub UpdateCheck()
            Checked = Viewer IsNot Nothing AndAlso IsCurrent(Viewer)
        End Sub
    End Class

    Public MustInherit Class PdfZoomCheckItem
        Inherits PdfCheckItem
        Private ReadOnly mPercent As Integer
        Protected Sub New(percent As Integer)
            MyBase.New(percent & "%")
            mPercent = percent
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.ZoomFactor = mPercent
        End Sub
        Protected Overrides Function IsCurrent(viewer As PdfViewer) As Boolean
            Return viewer.ZoomMode = PdfZoomMode.Custom AndAlso Math.Abs(viewer.ZoomFactor - mPercent) < 0.5
        End Function
    End Class

    Public MustInherit Class PdfZoomModeCheckItem
        Inherits PdfCheckItem
        Private ReadOnly mMode As PdfZoomMode
        Protected Sub New(caption As String, mode As PdfZoomMode)
            MyBase.New(caption)
            mMode = mode
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.ZoomMode = mMode
        End Sub
        Protected Overrides Function IsCurrent(viewer As PdfViewer) As Boolean
            Return viewer.ZoomMode = mMode
        End Function
    End Class

    Public Class PdfFileOpenBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Open")
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.ShowOpenFileDialog()
        End Sub
    End Class

    Public Class PdfFileSaveAsBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Save As")
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.ShowSaveAsDialog()
        End Sub
    End Class

    Public Class PdfFilePrintBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Print")
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.ShowPrintDialog()
        End Sub
    End Class

    Public Class PdfPreviousPageBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Previous Page")
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.PreviousPage()
        End Sub
    End Class

    Public Class PdfNextPageBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Next Page")
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.NextPage()
        End Sub
    End Class

    Public Class PdfFindTextBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Find")
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.ShowFindDialog()
        End Sub
    End Class

    Public Class PdfZoomOutBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Zoom Out")
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.ZoomOut()
        End Sub
    End Class

    Public Class PdfZoomInBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Zoom In")
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
            viewer.ZoomIn()
        End Sub
    End Class

    Public Class PdfExportFormDataBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Export Form Data")
            Enabled = False
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
        End Sub
    End Class

    Public Class PdfImportFormDataBarItem
        Inherits PdfBarItem
        Public Sub New()
            MyBase.New("Import Form Data")
            Enabled = False
        End Sub
        Protected Overrides Sub Execute(viewer As PdfViewer)
        End Sub
    End Class

    Public Class PdfExactZoomListBarSubItem
        Inherits XtraBars.BarSubItem
        Public Sub New()
            Caption = "Zoom"
        End Sub
    End Class

    Public Class PdfZoom10CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(10)
        End Sub
    End Class

    Public Class PdfZoom25CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(25)
        End Sub
    End Class

    Public Class PdfZoom50CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(50)
        End Sub
    End Class

    Public Class PdfZoom75CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(75)
        End Sub
    End Class

    Public Class PdfZoom100CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(100)
        End Sub
    End Class

    Public Class PdfZoom125CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(125)
        End Sub
    End Class

    Public Class PdfZoom150CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(150)
        End Sub
    End Class

    Public Class PdfZoom200CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(200)
        End Sub
    End Class

    Public Class PdfZoom400CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(400)
        End Sub
    End Class

    Public Class PdfZoom500CheckItem
        Inherits PdfZoomCheckItem
        Public Sub New()
            MyBase.New(500)
        End Sub
    End Class

    Public Class PdfSetActualSizeZoomModeCheckItem
        Inherits PdfZoomModeCheckItem
        Public Sub New()
            MyBase.New("Actual Size", PdfZoomMode.ActualSize)
        End Sub
    End Class

    Public Class PdfSetPageLevelZoomModeCheckItem
        Inherits PdfZoomModeCheckItem
        Public Sub New()
            MyBase.New("Zoom to Page Level", PdfZoomMode.PageLevel)
        End Sub
    End Class

    Public Class PdfSetFitWidthZoomModeCheckItem
        Inherits PdfZoomModeCheckItem
        Public Sub New()
            MyBase.New("Fit Width", PdfZoomMode.FitToWidth)
        End Sub
    End Class

    Public Class PdfSetFitVisibleZoomModeCheckItem
        Inherits PdfZoomModeCheckItem
        Public Sub New()
            MyBase.New("Fit Visible", PdfZoomMode.FitToVisible)
        End Sub
    End Class

End Namespace

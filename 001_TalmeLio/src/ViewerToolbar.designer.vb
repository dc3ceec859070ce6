Imports TalmeLio.Viewer
Partial Public NotInheritable Class ViewerToolbar
	Inherits System.Windows.Forms.ToolStrip

#Region " Windows Form Designer generated code "
	Private components As System.ComponentModel.IContainer
	Friend WithEvents milViewer As System.Windows.Forms.ImageList
	Friend WithEvents mErrorProvider As System.Windows.Forms.ErrorProvider

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ViewerToolbar))
    Me.milViewer = New System.Windows.Forms.ImageList(Me.components)
    Me.mtbbFind = New System.Windows.Forms.ToolStripButton()
    Me.mtbbSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.mtbbFirstPage = New System.Windows.Forms.ToolStripButton()
    Me.mtbbPreviousPage = New System.Windows.Forms.ToolStripButton()
    Me.mtbbNextPage = New System.Windows.Forms.ToolStripButton()
    Me.mtbbLastPage = New System.Windows.Forms.ToolStripButton()
    Me.mtbbSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.mtbbZoomMinus = New System.Windows.Forms.ToolStripButton()
    Me.mtbbZoomPlus = New System.Windows.Forms.ToolStripButton()
    Me.mtbbSeparator15 = New System.Windows.Forms.ToolStripSeparator()
    Me.mtbbFitInWindow = New System.Windows.Forms.ToolStripButton()
    Me.mtbbFitWidth = New System.Windows.Forms.ToolStripButton()
    Me.mtbbSeparator16 = New System.Windows.Forms.ToolStripSeparator()
    Me.mtbbHandTool = New System.Windows.Forms.ToolStripButton()
    Me.mtbbZoomInTool = New System.Windows.Forms.ToolStripButton()
    Me.mtbbZoomOutTool = New System.Windows.Forms.ToolStripButton()
    Me.mtbbTextSelectTool = New System.Windows.Forms.ToolStripButton()
    Me.mtbbSeparator3 = New System.Windows.Forms.ToolStripSeparator()
    Me.mtbbColumnSelectTool = New System.Windows.Forms.ToolStripButton()
    Me.mtbbFullscreenToggle = New System.Windows.Forms.ToolStripButton()
    Me.mErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
    Me.mcboZoom = New TalmeLio.ZoomComboBox()
    CType(Me.mErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'milViewer
    '
    Me.milViewer.ImageStream = CType(resources.GetObject("milViewer.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.milViewer.TransparentColor = System.Drawing.Color.Transparent
    Me.milViewer.Images.SetKeyName(0, "")
    Me.milViewer.Images.SetKeyName(1, "")
    Me.milViewer.Images.SetKeyName(2, "")
    Me.milViewer.Images.SetKeyName(3, "")
    Me.milViewer.Images.SetKeyName(4, "")
    Me.milViewer.Images.SetKeyName(5, "")
    Me.milViewer.Images.SetKeyName(6, "")
    Me.milViewer.Images.SetKeyName(7, "")
    Me.milViewer.Images.SetKeyName(8, "")
    Me.milViewer.Images.SetKeyName(9, "")
    Me.milViewer.Images.SetKeyName(10, "")
    Me.milViewer.Images.SetKeyName(11, "")
    Me.milViewer.Images.SetKeyName(12, "")
    Me.milViewer.Images.SetKeyName(13, "")
    Me.milViewer.Images.SetKeyName(14, "")
    Me.milViewer.Images.SetKeyName(15, "FullScreenToggle.bmp")
    '
    'mtbbFind
    '
    Me.mtbbFind.ImageIndex = 0
    Me.mtbbFind.Name = "mtbbFind"
    Me.mtbbFind.Size = New System.Drawing.Size(23, 25)
    Me.mtbbFind.ToolTipText = "Find"
    '
    'mtbbSeparator1
    '
    Me.mtbbSeparator1.Name = "mtbbSeparator1"
    Me.mtbbSeparator1.Size = New System.Drawing.Size(6, 28)
    '
    'mtbbFirstPage
    '
    Me.mtbbFirstPage.ImageIndex = 1
    Me.mtbbFirstPage.Name = "mtbbFirstPage"
    Me.mtbbFirstPage.Size = New System.Drawing.Size(23, 25)
    Me.mtbbFirstPage.ToolTipText = "First Page"
    '
    'mtbbPreviousPage
    '
    Me.mtbbPreviousPage.ImageIndex = 2
    Me.mtbbPreviousPage.Name = "mtbbPreviousPage"
    Me.mtbbPreviousPage.Size = New System.Drawing.Size(23, 20)
    Me.mtbbPreviousPage.ToolTipText = "Previous Page"
    '
    'mtbbNextPage
    '
    Me.mtbbNextPage.ImageIndex = 3
    Me.mtbbNextPage.Name = "mtbbNextPage"
    Me.mtbbNextPage.Size = New System.Drawing.Size(23, 20)
    Me.mtbbNextPage.ToolTipText = "Next Page"
    '
    'mtbbLastPage
    '
    Me.mtbbLastPage.ImageIndex = 4
    Me.mtbbLastPage.Name = "mtbbLastPage"
    Me.mtbbLastPage.Size = New System.Drawing.Size(23, 20)
    Me.mtbbLastPage.ToolTipText = "Last Page"
    '
    'mtbbSeparator2
    '
    Me.mtbbSeparator2.Name = "mtbbSeparator2"
    Me.mtbbSeparator2.Size = New System.Drawing.Size(6, 6)
    '
    'mtbbZoomMinus
    '
    Me.mtbbZoomMinus.ImageIndex = 9
    Me.mtbbZoomMinus.Name = "mtbbZoomMinus"
    Me.mtbbZoomMinus.Size = New System.Drawing.Size(23, 20)
    Me.mtbbZoomMinus.ToolTipText = "Zoom Out"
    '
    'mtbbZoomPlus
    '
    Me.mtbbZoomPlus.ImageIndex = 8
    Me.mtbbZoomPlus.Name = "mtbbZoomPlus"
    Me.mtbbZoomPlus.Size = New System.Drawing.Size(23, 20)
    Me.mtbbZoomPlus.ToolTipText = "Zoom In"
    '
    'mtbbSeparator15
    '
    Me.mtbbSeparator15.Name = "mtbbSeparator15"
    Me.mtbbSeparator15.Size = New System.Drawing.Size(6, 6)
    '
    'mtbbFitInWindow
    '
    Me.mtbbFitInWindow.ImageIndex = 6
    Me.mtbbFitInWindow.Name = "mtbbFitInWindow"
    Me.mtbbFitInWindow.Size = New System.Drawing.Size(23, 20)
    Me.mtbbFitInWindow.ToolTipText = "Fit In Window"
    '
    'mtbbFitWidth
    '
    Me.mtbbFitWidth.ImageIndex = 7
    Me.mtbbFitWidth.Name = "mtbbFitWidth"
    Me.mtbbFitWidth.Size = New System.Drawing.Size(23, 20)
    Me.mtbbFitWidth.ToolTipText = "Fit Width"
    '
    'mtbbSeparator16
    '
    Me.mtbbSeparator16.Name = "mtbbSeparator16"
    Me.mtbbSeparator16.Size = New System.Drawing.Size(6, 6)
    '
    'mtbbHandTool
    '
    Me.mtbbHandTool.ImageIndex = 10
    Me.mtbbHandTool.Name = "mtbbHandTool"
    Me.mtbbHandTool.Size = New System.Drawing.Size(23, 20)
    Me.mtbbHandTool.ToolTipText = "Hand Tool"
    '
    'mtbbZoomInTool
    '
    Me.mtbbZoomInTool.ImageIndex = 11
    Me.mtbbZoomInTool.Name = "mtbbZoomInTool"
    Me.mtbbZoomInTool.Size = New System.Drawing.Size(23, 20)
    Me.mtbbZoomInTool.ToolTipText = "Zoom In Tool"
    '
    'mtbbZoomOutTool
    '
    Me.mtbbZoomOutTool.ImageIndex = 12
    Me.mtbbZoomOutTool.Name = "mtbbZoomOutTool"
    Me.mtbbZoomOutTool.Size = New System.Drawing.Size(23, 20)
    Me.mtbbZoomOutTool.ToolTipText = "Zoom Out Tool"
    '
    'mtbbTextSelectTool
    '
    Me.mtbbTextSelectTool.ImageIndex = 13
    Me.mtbbTextSelectTool.Name = "mtbbTextSelectTool"
    Me.mtbbTextSelectTool.Size = New System.Drawing.Size(23, 20)
    Me.mtbbTextSelectTool.ToolTipText = "Text Select Tool"
    '
    'mtbbSeparator3
    '
    Me.mtbbSeparator3.Name = "mtbbSeparator3"
    Me.mtbbSeparator3.Size = New System.Drawing.Size(6, 6)
    '
    'mtbbColumnSelectTool
    '
    Me.mtbbColumnSelectTool.ImageIndex = 14
    Me.mtbbColumnSelectTool.Name = "mtbbColumnSelectTool"
    Me.mtbbColumnSelectTool.Size = New System.Drawing.Size(23, 20)
    Me.mtbbColumnSelectTool.ToolTipText = "Column Select Tool"
    '
    'mtbbFullscreenToggle
    '
    Me.mtbbFullscreenToggle.ImageIndex = 15
    Me.mtbbFullscreenToggle.Name = "mtbbFullscreenToggle"
    Me.mtbbFullscreenToggle.Size = New System.Drawing.Size(23, 20)
    Me.mtbbFullscreenToggle.ToolTipText = "Fullscreen Toggle (Ctrl-L)"
    '
    'mErrorProvider
    '
    Me.mErrorProvider.DataMember = ""
    '
    'mcboZoom
    '
    Me.mcboZoom.Name = "mcboZoom"
    Me.mcboZoom.Size = New System.Drawing.Size(121, 23)
    '
    'ViewerToolbar
    '
    Me.ImageList = Me.milViewer
    Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mtbbFind, Me.mtbbSeparator1, Me.mtbbFirstPage, Me.mtbbPreviousPage, Me.mtbbNextPage, Me.mtbbLastPage, Me.mtbbSeparator2, Me.mtbbZoomMinus, Me.mcboZoom, Me.mtbbZoomPlus, Me.mtbbSeparator15, Me.mtbbFitInWindow, Me.mtbbFitWidth, Me.mtbbSeparator16, Me.mtbbHandTool, Me.mtbbZoomInTool, Me.mtbbZoomOutTool, Me.mtbbTextSelectTool, Me.mtbbColumnSelectTool, Me.mtbbSeparator3, Me.mtbbFullscreenToggle})
    Me.Size = New System.Drawing.Size(100, 28)
    CType(Me.mErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents mcboZoom As ZoomComboBox
#End Region

#Region " Dispose() "
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
      RemoveHandler mcboZoom.ZoomChanged, AddressOf Me.mcboZoom_ZoomChanged
      RemoveHandler mcboZoom.ZoomValid, AddressOf Me.mcboZoom_ZoomValid

      ZoomChangedEvent = Nothing

      Do While Me.Items.Count > 0
        Me.Items(0).Dispose()
      Loop

      If Not mcboZoom Is Nothing Then
        mcboZoom.Dispose()
        mcboZoom = Nothing
      End If
      If Not milViewer Is Nothing Then
        milViewer.Dispose()
        milViewer = Nothing
      End If
      If Not mErrorProvider Is Nothing Then
        mErrorProvider.Dispose()
        mErrorProvider = Nothing
      End If
      If Not Me.mcboZoom Is Nothing Then
        Me.mcboZoom.Dispose()
        Me.mcboZoom = Nothing
      End If
      mtbbFind = Nothing
      mtbbSeparator1 = Nothing
      mtbbFirstPage = Nothing
      mtbbPreviousPage = Nothing
      mtbbNextPage = Nothing
      mtbbLastPage = Nothing
      mtbbSeparator2 = Nothing
      mtbbZoomMinus = Nothing
      mtbbZoomPlus = Nothing
      mtbbSeparator15 = Nothing
      mtbbFitInWindow = Nothing
      mtbbFitWidth = Nothing
      mtbbSeparator16 = Nothing
      mtbbHandTool = Nothing
      mtbbZoomInTool = Nothing
      mtbbZoomOutTool = Nothing
      mtbbTextSelectTool = Nothing
      mtbbColumnSelectTool = Nothing
      mtbbSeparator3 = Nothing
      mtbbFullscreenToggle = Nothing
    End If
    MyBase.Dispose(disposing)
  End Sub
#End Region

	Friend mtbbFind As System.Windows.Forms.ToolStripButton
	Friend mtbbSeparator1 As System.Windows.Forms.ToolStripSeparator
	Friend mtbbFirstPage As System.Windows.Forms.ToolStripButton
	Friend mtbbPreviousPage As System.Windows.Forms.ToolStripButton
	Friend mtbbNextPage As System.Windows.Forms.ToolStripButton
	Friend mtbbLastPage As System.Windows.Forms.ToolStripButton
	Friend mtbbSeparator2 As System.Windows.Forms.ToolStripSeparator
	Friend mtbbZoomMinus As System.Windows.Forms.ToolStripButton
	Friend mtbbZoomPlus As System.Windows.Forms.ToolStripButton
	Friend mtbbSeparator15 As System.Windows.Forms.ToolStripSeparator
	Friend mtbbFitInWindow As System.Windows.Forms.ToolStripButton
	Friend mtbbFitWidth As System.Windows.Forms.ToolStripButton
	Friend mtbbSeparator16 As System.Windows.Forms.ToolStripSeparator
	Friend mtbbHandTool As System.Windows.Forms.ToolStripButton
	Friend mtbbZoomInTool As System.Windows.Forms.ToolStripButton
	Friend mtbbZoomOutTool As System.Windows.Forms.ToolStripButton
	Friend mtbbTextSelectTool As System.Windows.Forms.ToolStripButton
	Friend mtbbColumnSelectTool As System.Windows.Forms.ToolStripButton
	Friend mtbbSeparator3 As System.Windows.Forms.ToolStripSeparator
	Friend mtbbFullscreenToggle As System.Windows.Forms.ToolStripButton
End Class

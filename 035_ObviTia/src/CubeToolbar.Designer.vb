Partial Public Class CubeToolbar
	Inherits VelveRel.AppendableToolbar

#Region " Windows Form Designer generated code "

	'UserControl overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents milCube As System.Windows.Forms.ImageList
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CubeToolbar))
		Me.milCube = New System.Windows.Forms.ImageList(Me.components)
		Me.mtbbCubeView = New System.Windows.Forms.ToolBarButton
		Me.mtbbSendToExcel = New System.Windows.Forms.ToolBarButton
		Me.mtbbSendToBelreLin = New System.Windows.Forms.ToolBarButton
		Me.mtbbSeparator1 = New System.Windows.Forms.ToolBarButton
		'
		'milCube
		'
		Me.milCube.ImageSize = New System.Drawing.Size(16, 16)
		Me.milCube.ImageStream = CType(resources.GetObject("milCube.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.milCube.TransparentColor = System.Drawing.Color.Transparent
		'
		'mtbbCubeView
		'
		Me.mtbbCubeView.ImageIndex = 0
		Me.mtbbCubeView.ToolTipText = "Open Cube View"
		'
		'mtbbSendToExcel
		'
		Me.mtbbSendToExcel.ImageIndex = 1
		Me.mtbbSendToExcel.ToolTipText = "Send To Excel"
		'
		'mtbbSendToBelreLin
		'
		Me.mtbbSendToBelreLin.ImageIndex = 2
		Me.mtbbSendToBelreLin.ToolTipText = "Send To BelreLin"
		'
		'mtbbSeparator1
		'
		Me.mtbbSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
		'
		'CubeToolbar
		'
		Me.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.mtbbCubeView, Me.mtbbSeparator1, Me.mtbbSendToExcel, Me.mtbbSendToBelreLin})
		Me.ImageList = Me.milCube
		Me.Size = New System.Drawing.Size(288, 28)

	End Sub
	Friend WithEvents mtbbCubeView As System.Windows.Forms.ToolBarButton
	Friend WithEvents mtbbSendToExcel As System.Windows.Forms.ToolBarButton
	Friend WithEvents mtbbSendToBelreLin As System.Windows.Forms.ToolBarButton
	Friend WithEvents mtbbSeparator1 As System.Windows.Forms.ToolBarButton

#End Region

End Class

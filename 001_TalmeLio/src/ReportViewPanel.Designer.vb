Imports System.ComponentModel

Partial Class ReportViewPanel
	Inherits System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then components.Dispose()
            If Not mTimer Is Nothing Then
                mTimer.Stop()
                mTimer.Dispose()
                mTimer = Nothing
            End If
            If Not milViewer Is Nothing Then
                milViewer.Dispose()
                milViewer = Nothing
            End If
            If Not mReport Is Nothing Then
                mReport.Dispose()
                mReport = Nothing
            End If
            If Not Me.ContextMenuStrip Is Nothing Then
                RemoveHandler Me.ContextMenuStrip.Opening, AddressOf ContextMenu_Opening
                If Not mMergedContextMenus Then
                    Me.ContextMenuStrip.Items.Clear()
                    Me.ContextMenuStrip.Dispose()
                    Me.ContextMenuStrip = Nothing
                End If
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  
	'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents mTimer As System.Windows.Forms.Timer
    Friend WithEvents milViewer As System.Windows.Forms.ImageList
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportViewPanel))
        Me.mTimer = New System.Windows.Forms.Timer(Me.components)
        Me.milViewer = New System.Windows.Forms.ImageList(Me.components)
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
        '
        'ReportViewPanel
        '
        Me.AllowDrop = True
        Me.ResumeLayout(False)

    End Sub

End Class

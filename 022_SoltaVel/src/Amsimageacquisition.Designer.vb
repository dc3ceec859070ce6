<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AMSImageAcquisition
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            'Delete all image files created so far
            For Each sFile As String In mListOfTempFilesToDelete
                Try
                    If IO.File.Exists(sFile) Then
                        IO.File.Delete(sFile)
                    End If
                    Catch ex As Exception
                End Try
            Next
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents mPanel As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AMSImageAcquisition))
        Me.mPanel = New System.Windows.Forms.Panel()
        Me.mbtnClear = New DevExpress.XtraEditors.SimpleButton()
        Me.mbtnDragDrop = New DevExpress.XtraEditors.SimpleButton()
        Me.mbtnCamera = New DevExpress.XtraEditors.SimpleButton()
        Me.mbtnPaste = New DevExpress.XtraEditors.SimpleButton()
        Me.mbtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.PicEd = New DevExpress.XtraEditors.PictureEdit()
        Me.mPanel.SuspendLayout()
        CType(Me.PicEd.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mPanel
        '
        Me.mPanel.Controls.Add(Me.mbtnClear)
        Me.mPanel.Controls.Add(Me.mbtnDragDrop)
        Me.mPanel.Controls.Add(Me.mbtnCamera)
        Me.mPanel.Controls.Add(Me.mbtnPaste)
        Me.mPanel.Controls.Add(Me.mbtnOpen)
        Me.mPanel.Controls.Add(Me.PicEd)
        Me.mPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mPanel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mPanel.Location = New System.Drawing.Point(0, 0)
        Me.mPanel.Name = "mPanel"
        Me.mPanel.Size = New System.Drawing.Size(402, 274)
        Me.mPanel.TabIndex = 2
        '
        'mbtnClear
        '
        Me.mbtnClear.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.mbtnClear.Location = New System.Drawing.Point(227, 244)
        Me.mbtnClear.Name = "mbtnClear"
        Me.mbtnClear.Size = New System.Drawing.Size(68, 24)
        Me.mbtnClear.TabIndex = 24
        Me.mbtnClear.Text = "Clear"
        Me.mbtnClear.ToolTipTitle = "Clear picture"
        '
        'mbtnDragDrop
        '
        Me.mbtnDragDrop.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.mbtnDragDrop.Enabled = False
        Me.mbtnDragDrop.Location = New System.Drawing.Point(311, 244)
        Me.mbtnDragDrop.Name = "mbtnDragDrop"
        Me.mbtnDragDrop.Size = New System.Drawing.Size(82, 24)
        Me.mbtnDragDrop.TabIndex = 23
        Me.mbtnDragDrop.Text = "Also drag drop"
        Me.mbtnDragDrop.ToolTipTitle = "You may use drag-and-drop"
        '
        'mbtnCamera
        '
        Me.mbtnCamera.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.mbtnCamera.Location = New System.Drawing.Point(145, 244)
        Me.mbtnCamera.Name = "mbtnCamera"
        Me.mbtnCamera.Size = New System.Drawing.Size(76, 24)
        Me.mbtnCamera.TabIndex = 22
        Me.mbtnCamera.Text = "Camera"
        Me.mbtnCamera.ToolTipTitle = "Get picture from webcam"
        '
        'mbtnPaste
        '
        Me.mbtnPaste.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.mbtnPaste.Location = New System.Drawing.Point(77, 244)
        Me.mbtnPaste.Name = "mbtnPaste"
        Me.mbtnPaste.Size = New System.Drawing.Size(61, 24)
        Me.mbtnPaste.TabIndex = 21
        Me.mbtnPaste.Text = "Paste"
        Me.mbtnPaste.ToolTipTitle = "Paste image from clipboard"
        '
        'mbtnOpen
        '
        Me.mbtnOpen.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.mbtnOpen.Location = New System.Drawing.Point(3, 244)
        Me.mbtnOpen.Name = "mbtnOpen"
        Me.mbtnOpen.Size = New System.Drawing.Size(68, 24)
        Me.mbtnOpen.TabIndex = 20
        Me.mbtnOpen.Text = "Open"
        Me.mbtnOpen.ToolTipTitle = "Open a picture"
        '
        'PicEd
        '
        Me.PicEd.Dock = System.Windows.Forms.DockStyle.Top
        Me.PicEd.Location = New System.Drawing.Point(0, 0)
        Me.PicEd.Name = "PicEd"
        Me.PicEd.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.PicEd.Properties.ZoomAccelerationFactor = 1.0R
        Me.PicEd.Size = New System.Drawing.Size(402, 238)
        Me.PicEd.TabIndex = 19
        '
        'AMSImageAcquisition
        '
        Me.Controls.Add(Me.mPanel)
        Me.Name = "AMSImageAcquisition"
        Me.Size = New System.Drawing.Size(402, 274)
        Me.mPanel.ResumeLayout(False)
        CType(Me.PicEd.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PicEd As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents mbtnDragDrop As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents mbtnCamera As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents mbtnPaste As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents mbtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents mbtnClear As DevExpress.XtraEditors.SimpleButton

End Class

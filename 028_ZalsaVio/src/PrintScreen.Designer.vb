Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents tbbPrint As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbPrintSetup As System.Windows.Forms.ToolBarButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tbbCopyToClipboard As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSelectArea As System.Windows.Forms.ToolBarButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tbbSaveAs As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSaveNum As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSepBar1 As System.Windows.Forms.ToolBarButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrintScreen))
        Me.ToolBar1 = New System.Windows.Forms.ToolBar()
        Me.tbbPrint = New System.Windows.Forms.ToolBarButton()
        Me.tbbPrintSetup = New System.Windows.Forms.ToolBarButton()
        Me.tbbSepBar1 = New System.Windows.Forms.ToolBarButton()
        Me.tbbCopyToClipboard = New System.Windows.Forms.ToolBarButton()
        Me.tbbSelectArea = New System.Windows.Forms.ToolBarButton()
        Me.tbbSaveAs = New System.Windows.Forms.ToolBarButton()
        Me.tbbSaveNum = New System.Windows.Forms.ToolBarButton()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolBar1
        '
        Me.ToolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbPrint, Me.tbbPrintSetup, Me.tbbSepBar1, Me.tbbCopyToClipboard, Me.tbbSelectArea, Me.tbbSaveAs, Me.tbbSaveNum})
        Me.ToolBar1.DropDownArrows = True
        Me.ToolBar1.ImageList = Me.ImageList1
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.ShowToolTips = True
        Me.ToolBar1.Size = New System.Drawing.Size(871, 42)
        Me.ToolBar1.TabIndex = 1
        '
        'tbbPrint
        '
        Me.tbbPrint.ImageIndex = 0
        Me.tbbPrint.Name = "tbbPrint"
        Me.tbbPrint.Tag = "Print"
        Me.tbbPrint.Text = "Print"
        '
        'tbbPrintSetup
        '
        Me.tbbPrintSetup.ImageIndex = 0
        Me.tbbPrintSetup.Name = "tbbPrintSetup"
        Me.tbbPrintSetup.Tag = "Print Setup"
        Me.tbbPrintSetup.Text = "Printer Setup..."
        '
        'tbbSepBar1
        '
        Me.tbbSepBar1.Name = "tbbSepBar1"
        Me.tbbSepBar1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbCopyToClipboard
        '
        Me.tbbCopyToClipboard.ImageIndex = 1
        Me.tbbCopyToClipboard.Name = "tbbCopyToClipboard"
        Me.tbbCopyToClipboard.Tag = "To Clipboard"
        Me.tbbCopyToClipboard.Text = "To Clipboard"
        '
        'tbbSelectArea
        '
        Me.tbbSelectArea.ImageIndex = 2
        Me.tbbSelectArea.Name = "tbbSelectArea"
        Me.tbbSelectArea.Tag = "Select Area"
        Me.tbbSelectArea.Text = "Select Area"
        '
        'tbbSaveAs
        '
        Me.tbbSaveAs.ImageIndex = 3
        Me.tbbSaveAs.Name = "tbbSaveAs"
        Me.tbbSaveAs.Tag = "Save As"
        Me.tbbSaveAs.Text = "Save As"
        '
        'tbbSaveNum
        '
        Me.tbbSaveNum.ImageIndex = 3
        Me.tbbSaveNum.Name = "tbbSaveNum"
        Me.tbbSaveNum.Tag = "Save Numbered"
        Me.tbbSaveNum.Text = "Save Numbered"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "Selection.ico")
        Me.ImageList1.Images.SetKeyName(3, "Save16.ico")
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Silver
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(0, 42)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(871, 488)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'PrintScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(871, 530)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ToolBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrintScreen"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Print Preview"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

Partial Class DirectoryChooser
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
            If Not mFolderContextMenu Is Nothing Then
                mFolderContextMenu.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents NewFolderButton As System.Windows.Forms.Button
    Friend WithEvents tvFolders As System.Windows.Forms.TreeView
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DirectoryChooser))
        Me.NewFolderButton = New System.Windows.Forms.Button
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.tvFolders = New System.Windows.Forms.TreeView
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.txtFolder = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'NewFolderButton
        '
        Me.NewFolderButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.NewFolderButton.Enabled = False
        Me.NewFolderButton.Location = New System.Drawing.Point(203, 328)
        Me.NewFolderButton.Name = "NewFolderButton"
        Me.NewFolderButton.Size = New System.Drawing.Size(162, 32)
        Me.NewFolderButton.TabIndex = 6
        Me.NewFolderButton.Text = "&New Folder..."
        '
        'lblInstructions
        '
        Me.lblInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInstructions.Location = New System.Drawing.Point(16, 272)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(536, 40)
        Me.lblInstructions.TabIndex = 5
        Me.lblInstructions.Text = "Select a folder.  To create a new folder, click the ""New Folder"" button."
        '
        'tvFolders
        '
        Me.tvFolders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvFolders.ImageList = Me.ImageList
        Me.tvFolders.Location = New System.Drawing.Point(16, 8)
        Me.tvFolders.Name = "tvFolders"
        Me.tvFolders.Size = New System.Drawing.Size(536, 216)
        Me.tvFolders.TabIndex = 4
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'txtFolder
        '
        Me.txtFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFolder.Location = New System.Drawing.Point(16, 232)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.ReadOnly = True
        Me.txtFolder.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.txtFolder.Size = New System.Drawing.Size(536, 22)
        Me.txtFolder.TabIndex = 7
        Me.txtFolder.Text = ""
        '
        'DirectoryChooser
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtFolder, Me.NewFolderButton, Me.lblInstructions, Me.tvFolders})
        Me.Name = "DirectoryChooser"
        Me.Size = New System.Drawing.Size(568, 376)
        Me.ResumeLayout(False)

    End Sub

End Class

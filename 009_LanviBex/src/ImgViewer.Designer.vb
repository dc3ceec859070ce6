Partial Class ImgViewer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub 'Dispose

    ''Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''NOTE: The following procedure is required by the Windows Form Designer

    ''This procedure is private
    ''Do not modify it using the code editor.
    Friend WithEvents DraderexImage1 As SoltaVel.AMSImage
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim ContextButton1 As New DevExpress.Utils.ContextButton
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImgViewer))
        Dim ContextButton2 As New DevExpress.Utils.ContextButton
        Me.DraderexImage1 = New SoltaVel.AMSImage
        CType(Me.DraderexImage1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DraderexImage1
        '
        Me.DraderexImage1.AllowDrop = True
        Me.DraderexImage1.AmsAllowCopySave = True
        Me.DraderexImage1.amsColumn = 0
        Me.DraderexImage1.amsFieldType = Global.SoltaVel.Main.draderexFieldTypes.ftDisplay
        Me.DraderexImage1.amsInBuffer = False
        Me.DraderexImage1.amsKeyableScreens = Nothing
        Me.DraderexImage1.amsMaxLength = 0
        Me.DraderexImage1.amsName = Nothing
        Me.DraderexImage1.amsNumber = 0
        Me.DraderexImage1.amsOriginalDimensions = New System.Drawing.Rectangle(0, 0, 592, 487)
        Me.DraderexImage1.amsOriginalEnhancement = Nothing
        Me.DraderexImage1.amsOriginalReadOnlyState = False
        Me.DraderexImage1.amsReadonly = False
        Me.DraderexImage1.amsRow = 0
        Me.DraderexImage1.amsTextBuffer = ""
        Me.DraderexImage1.Cursor = System.Windows.Forms.Cursors.Default
        Me.DraderexImage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DraderexImage1.Location = New System.Drawing.Point(0, 0)
        Me.DraderexImage1.Name = "DraderexImage1"
        ContextButton1.Alignment = DevExpress.Utils.ContextItemAlignment.Far
        ContextButton1.Glyph = CType(resources.GetObject("ContextButton1.Glyph"), System.Drawing.Image)
        ContextButton1.Id = New System.Guid("90df1148-e262-4fb8-aa36-02957e1a2ef3")
        ContextButton1.Name = "Save"
        ContextButton1.ToolTip = "Save"
        ContextButton1.Visibility = DevExpress.Utils.ContextItemVisibility.Default
        ContextButton2.Alignment = DevExpress.Utils.ContextItemAlignment.Far
        ContextButton2.Glyph = CType(resources.GetObject("ContextButton2.Glyph"), System.Drawing.Image)
        ContextButton2.Id = New System.Guid("84a1a1bf-3ee0-45d1-9625-f2ffe2fdebb5")
        ContextButton2.Name = "CopyToClipboard"
        ContextButton2.ToolTip = "Copy to clipboard"
        ContextButton2.Visibility = DevExpress.Utils.ContextItemVisibility.Default
        Me.DraderexImage1.Properties.ContextButtons.Add(ContextButton1)
        Me.DraderexImage1.Properties.ContextButtons.Add(ContextButton2)
        Me.DraderexImage1.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        Me.DraderexImage1.Properties.ZoomAccelerationFactor = 1.0R
        Me.DraderexImage1.Size = New System.Drawing.Size(592, 487)
        Me.DraderexImage1.TabIndex = 0
        '
        'ImgViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 487)
        Me.Controls.Add(Me.DraderexImage1)
        Me.Name = "ImgViewer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "DRADEREX ImageViewer"
        CType(Me.DraderexImage1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileMaint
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
    Friend WithEvents AmsListBox1 As SoltaVel.draderexListBox
    Friend WithEvents AmsLabel1 As SoltaVel.draderexLabel
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdContinue As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cmdNewPage As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileMaint))
        Me.AmsListBox1 = New SoltaVel.draderexListBox()
        Me.AmsLabel1 = New SoltaVel.draderexLabel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.cmdNewPage = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'AmsListBox1
        '
        Me.HelpProvider1.SetHelpString(Me.AmsListBox1, "The File Pages list is a list of the pages you currently have setup in the Files " & _
        "Tab. Choose the page you want to move or copy the file to.")
        Me.AmsListBox1.Location = New System.Drawing.Point(16, 64)
        Me.AmsListBox1.Name = "AmsListBox1"
        Me.HelpProvider1.SetShowHelp(Me.AmsListBox1, True)
        Me.AmsListBox1.Size = New System.Drawing.Size(144, 108)
        Me.AmsListBox1.TabIndex = 0
        '
        'AmsLabel1
        '
        Me.AmsLabel1.draderexAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.AmsLabel1.draderexAutoEnterField = False
        Me.AmsLabel1.draderexBlink = False
        Me.AmsLabel1.draderexColumn = 0
        Me.AmsLabel1.draderexControlState = SoltaVel.iDraderexBufferControl.buffCtlState.G
        Me.AmsLabel1.draderexDataSource = Nothing
        Me.AmsLabel1.draderexEnhancement = Nothing
        Me.AmsLabel1.garreFenString = Nothing
        Me.AmsLabel1.draderexFieldChanged = False
        Me.AmsLabel1.draderexFieldPosition = 0
        Me.AmsLabel1.draderexFieldType = SoltaVel.Main.draderexFieldTypes.ftOptional
        Me.AmsLabel1.draderexHasError = False
        Me.AmsLabel1.draderexKeyableScreens = Nothing
        Me.AmsLabel1.draderexLength = 0
        Me.AmsLabel1.draderexMaxLength = 0
        Me.AmsLabel1.draderexName = Nothing
        Me.AmsLabel1.draderexNumber = 0
        Me.AmsLabel1.draderexOriginalDimensions = New System.Drawing.Rectangle(16, 16, 232, 16)
        Me.AmsLabel1.draderexOriginalEnhancement = Nothing
        Me.AmsLabel1.draderexOriginalReadOnlyState = False
        Me.AmsLabel1.draderexReadonly = False
        Me.AmsLabel1.draderexRow = 0
        Me.AmsLabel1.draderexText = "Choose a new location for the file"
        Me.AmsLabel1.draderexTextBuffer = Nothing
        Me.AmsLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AmsLabel1.Location = New System.Drawing.Point(16, 16)
        Me.AmsLabel1.Name = "AmsLabel1"
        Me.AmsLabel1.Size = New System.Drawing.Size(232, 16)
        Me.AmsLabel1.TabIndex = 1
        Me.AmsLabel1.Text = "Choose a new location for the file"
        Me.AmsLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "File Pages"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(176, 144)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "C&ancel"
        '
        'cmdContinue
        '
        Me.cmdContinue.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdContinue.Location = New System.Drawing.Point(176, 112)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(72, 24)
        Me.cmdContinue.TabIndex = 5
        Me.cmdContinue.Text = "&Continue"
        '
        'cmdNewPage
        '
        Me.HelpProvider1.SetHelpString(Me.cmdNewPage, "This will create a new page on the Files Tab. This allows you to create a new pag" & _
        "e without having to leave this dialog.")
        Me.cmdNewPage.Location = New System.Drawing.Point(176, 64)
        Me.cmdNewPage.Name = "cmdNewPage"
        Me.HelpProvider1.SetShowHelp(Me.cmdNewPage, True)
        Me.cmdNewPage.Size = New System.Drawing.Size(72, 40)
        Me.cmdNewPage.TabIndex = 2
        Me.cmdNewPage.Text = "&New Page..."
        '
        'HelpProvider1
        '
        '
        'FileMaint
        '
        Me.AcceptButton = Me.cmdContinue
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(264, 184)
        Me.Controls.Add(Me.cmdNewPage)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.AmsLabel1)
        Me.Controls.Add(Me.AmsListBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpString(Me, "This Dialog is for copying, moving and saving files.")
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FileMaint"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.Text = "File Maintenance"
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
 Partial Class Connect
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
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdAddNew As System.Windows.Forms.Button
    Friend WithEvents cboConnections As System.Windows.Forms.ComboBox
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Connect))
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdAddNew = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cboConnections = New System.Windows.Forms.ComboBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdOK)
        Me.GroupBox2.Controls.Add(Me.cmdEdit)
        Me.GroupBox2.Controls.Add(Me.cmdCancel)
        Me.GroupBox2.Controls.Add(Me.cmdAddNew)
        Me.GroupBox2.Controls.Add(Me.cmdDelete)
        Me.GroupBox2.Controls.Add(Me.cboConnections)
        Me.GroupBox2.Location = New System.Drawing.Point(17, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(272, 240)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Existing Connections"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(48, 200)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 24)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        '
        'cmdEdit
        '
        Me.HelpProvider1.SetHelpString(Me.cmdEdit, "This will enable you to Edit the currently selected connection.")
        Me.cmdEdit.Location = New System.Drawing.Point(64, 112)
        Me.cmdEdit.Name = "cmdEdit"
        Me.HelpProvider1.SetShowHelp(Me.cmdEdit, True)
        Me.cmdEdit.Size = New System.Drawing.Size(136, 23)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "&Edit Connection..."
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(144, 200)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "C&ancel"
        '
        'cmdAddNew
        '
        Me.HelpProvider1.SetHelpString(Me.cmdAddNew, "This will enable you to add a new connection.")
        Me.cmdAddNew.Location = New System.Drawing.Point(64, 80)
        Me.cmdAddNew.Name = "cmdAddNew"
        Me.HelpProvider1.SetShowHelp(Me.cmdAddNew, True)
        Me.cmdAddNew.Size = New System.Drawing.Size(136, 23)
        Me.cmdAddNew.TabIndex = 1
        Me.cmdAddNew.Text = "Add &New Connection..."
        '
        'cmdDelete
        '
        Me.HelpProvider1.SetHelpString(Me.cmdDelete, "This option will Delete the currently selected connection.")
        Me.cmdDelete.Location = New System.Drawing.Point(64, 144)
        Me.cmdDelete.Name = "cmdDelete"
        Me.HelpProvider1.SetShowHelp(Me.cmdDelete, True)
        Me.cmdDelete.Size = New System.Drawing.Size(136, 23)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Text = "&Delete Connection"
        '
        'cboConnections
        '
        Me.cboConnections.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboConnections.DropDownWidth = 255
        Me.HelpProvider1.SetHelpString(Me.cboConnections, "This is a list of saved connections. You can create new connections by clicking t" & _
        "he Add New Connection button.")
        Me.cboConnections.Location = New System.Drawing.Point(16, 24)
        Me.cboConnections.Name = "cboConnections"
        Me.HelpProvider1.SetShowHelp(Me.cboConnections, True)
        Me.cboConnections.Size = New System.Drawing.Size(240, 21)
        Me.cboConnections.TabIndex = 0
        '
        'Connect
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(306, 272)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpString(Me, "The Connections Dialog is for selecting a connection to connect to. It also allo" & _
        "ws you to Add New Connections, Edit existing connections and Delete connections." & _
        "")
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Connect"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Connections"
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportGrid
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbComma As System.Windows.Forms.RadioButton
    Friend WithEvents rbTab As System.Windows.Forms.RadioButton
    Friend WithEvents chkOpenFile As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncludeHeader As System.Windows.Forms.CheckBox
    Friend WithEvents rbExcelXlsx As System.Windows.Forms.RadioButton
    Friend WithEvents rbExcelXls As System.Windows.Forms.RadioButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportGrid))
        Me.cmdExport = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbExcelXls = New System.Windows.Forms.RadioButton
        Me.rbTab = New System.Windows.Forms.RadioButton
        Me.rbComma = New System.Windows.Forms.RadioButton
        Me.chkOpenFile = New System.Windows.Forms.CheckBox
        Me.chkIncludeHeader = New System.Windows.Forms.CheckBox
        Me.rbExcelXlsx = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdExport
        '
        Me.cmdExport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExport.Location = New System.Drawing.Point(120, 192)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(75, 23)
        Me.cmdExport.TabIndex = 2
        Me.cmdExport.Text = "&Export Grid"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(208, 192)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "C&ancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbExcelXlsx)
        Me.GroupBox1.Controls.Add(Me.rbExcelXls)
        Me.GroupBox1.Controls.Add(Me.rbTab)
        Me.GroupBox1.Controls.Add(Me.rbComma)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(264, 120)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Format to Export As:"
        '
        'rbExcelXls
        '
        Me.rbExcelXls.Location = New System.Drawing.Point(16, 69)
        Me.rbExcelXls.Name = "rbExcelXls"
        Me.rbExcelXls.Size = New System.Drawing.Size(200, 16)
        Me.rbExcelXls.TabIndex = 2
        Me.rbExcelXls.Text = "Excel (XLS)"
        '
        'rbTab
        '
        Me.rbTab.Location = New System.Drawing.Point(16, 45)
        Me.rbTab.Name = "rbTab"
        Me.rbTab.Size = New System.Drawing.Size(200, 16)
        Me.rbTab.TabIndex = 1
        Me.rbTab.Text = "Tab Delimited"
        '
        'rbComma
        '
        Me.rbComma.Checked = True
        Me.rbComma.Location = New System.Drawing.Point(16, 21)
        Me.rbComma.Name = "rbComma"
        Me.rbComma.Size = New System.Drawing.Size(200, 16)
        Me.rbComma.TabIndex = 0
        Me.rbComma.TabStop = True
        Me.rbComma.Text = "Comma Separated Values (CSV)"
        '
        'chkOpenFile
        '
        Me.chkOpenFile.AutoSize = True
        Me.chkOpenFile.Checked = True
        Me.chkOpenFile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOpenFile.Location = New System.Drawing.Point(16, 139)
        Me.chkOpenFile.Name = "chkOpenFile"
        Me.chkOpenFile.Size = New System.Drawing.Size(89, 17)
        Me.chkOpenFile.TabIndex = 0
        Me.chkOpenFile.Text = "Open the File"
        Me.chkOpenFile.UseVisualStyleBackColor = True
        '
        'chkIncludeHeader
        '
        Me.chkIncludeHeader.AutoSize = True
        Me.chkIncludeHeader.Checked = True
        Me.chkIncludeHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkIncludeHeader.Location = New System.Drawing.Point(16, 162)
        Me.chkIncludeHeader.Name = "chkIncludeHeader"
        Me.chkIncludeHeader.Size = New System.Drawing.Size(216, 17)
        Me.chkIncludeHeader.TabIndex = 1
        Me.chkIncludeHeader.Text = "Include Grid's Header Row (if it has one)"
        Me.chkIncludeHeader.UseVisualStyleBackColor = True
        '
        'rbExcelXlsx
        '
        Me.rbExcelXlsx.Location = New System.Drawing.Point(16, 93)
        Me.rbExcelXlsx.Name = "rbExcelXlsx"
        Me.rbExcelXlsx.Size = New System.Drawing.Size(200, 16)
        Me.rbExcelXlsx.TabIndex = 3
        Me.rbExcelXlsx.Text = "Excel (XLSX)"
        '
        'ExportGrid
        '
        Me.AcceptButton = Me.cmdExport
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(292, 224)
        Me.Controls.Add(Me.chkIncludeHeader)
        Me.Controls.Add(Me.chkOpenFile)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdExport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExportGrid"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Export Grid"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

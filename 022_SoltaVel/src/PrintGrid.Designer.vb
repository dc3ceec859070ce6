<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintGrid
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

    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboLayout As System.Windows.Forms.ComboBox
    Friend WithEvents cboPrintMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtHdrLeft As System.Windows.Forms.TextBox
    Friend WithEvents txtHdrCenter As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents gbx1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtFooterRight As System.Windows.Forms.TextBox
    Friend WithEvents txtFooterLeft As System.Windows.Forms.TextBox
    Friend WithEvents txtFooterCenter As System.Windows.Forms.TextBox
    Friend WithEvents txtHdrRight As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PrintGrid))
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cboLayout = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboPrintMethod = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtHdrLeft = New System.Windows.Forms.TextBox
        Me.txtHdrCenter = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.gbx1 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtHdrRight = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtFooterRight = New System.Windows.Forms.TextBox
        Me.txtFooterLeft = New System.Windows.Forms.TextBox
        Me.txtFooterCenter = New System.Windows.Forms.TextBox
        Me.gbx1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdPrint
        '
        Me.cmdPrint.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdPrint.Location = New System.Drawing.Point(144, 416)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.TabIndex = 2
        Me.cmdPrint.Text = "&Print"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(232, 416)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "C&ancel"
        '
        'cboLayout
        '
        Me.cboLayout.Location = New System.Drawing.Point(112, 312)
        Me.cboLayout.Name = "cboLayout"
        Me.cboLayout.Size = New System.Drawing.Size(152, 21)
        Me.cboLayout.TabIndex = 0
        Me.cboLayout.Text = "ComboBox1"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(40, 312)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Layout:"
        '
        'cboPrintMethod
        '
        Me.cboPrintMethod.Location = New System.Drawing.Point(112, 360)
        Me.cboPrintMethod.Name = "cboPrintMethod"
        Me.cboPrintMethod.Size = New System.Drawing.Size(152, 21)
        Me.cboPrintMethod.TabIndex = 1
        Me.cboPrintMethod.Text = "ComboBox1"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(40, 360)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Print Options:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 23)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Left:"
        '
        'txtHdrLeft
        '
        Me.txtHdrLeft.Location = New System.Drawing.Point(64, 32)
        Me.txtHdrLeft.Name = "txtHdrLeft"
        Me.txtHdrLeft.Size = New System.Drawing.Size(216, 20)
        Me.txtHdrLeft.TabIndex = 0
        Me.txtHdrLeft.Text = ""
        '
        'txtHdrCenter
        '
        Me.txtHdrCenter.Location = New System.Drawing.Point(64, 64)
        Me.txtHdrCenter.Name = "txtHdrCenter"
        Me.txtHdrCenter.Size = New System.Drawing.Size(216, 20)
        Me.txtHdrCenter.TabIndex = 1
        Me.txtHdrCenter.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 64)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 23)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Center:"
        '
        'gbx1
        '
        Me.gbx1.Controls.Add(Me.Label4)
        Me.gbx1.Controls.Add(Me.Label5)
        Me.gbx1.Controls.Add(Me.Label3)
        Me.gbx1.Controls.Add(Me.txtHdrRight)
        Me.gbx1.Controls.Add(Me.txtHdrLeft)
        Me.gbx1.Controls.Add(Me.txtHdrCenter)
        Me.gbx1.Location = New System.Drawing.Point(8, 8)
        Me.gbx1.Name = "gbx1"
        Me.gbx1.Size = New System.Drawing.Size(296, 128)
        Me.gbx1.TabIndex = 10
        Me.gbx1.TabStop = False
        Me.gbx1.Text = "Header Text (Optional): "
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 96)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 23)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Right:"
        '
        'txtHdrRight
        '
        Me.txtHdrRight.Location = New System.Drawing.Point(64, 96)
        Me.txtHdrRight.Name = "txtHdrRight"
        Me.txtHdrRight.Size = New System.Drawing.Size(216, 20)
        Me.txtHdrRight.TabIndex = 2
        Me.txtHdrRight.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtFooterRight)
        Me.GroupBox1.Controls.Add(Me.txtFooterLeft)
        Me.GroupBox1.Controls.Add(Me.txtFooterCenter)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 144)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(296, 128)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Footer Text (Optional): "
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 64)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 23)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Center:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 96)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 23)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Right:"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 32)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(48, 23)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Left:"
        '
        'txtFooterRight
        '
        Me.txtFooterRight.Location = New System.Drawing.Point(64, 96)
        Me.txtFooterRight.Name = "txtFooterRight"
        Me.txtFooterRight.Size = New System.Drawing.Size(216, 20)
        Me.txtFooterRight.TabIndex = 2
        Me.txtFooterRight.Text = ""
        '
        'txtFooterLeft
        '
        Me.txtFooterLeft.Location = New System.Drawing.Point(64, 32)
        Me.txtFooterLeft.Name = "txtFooterLeft"
        Me.txtFooterLeft.Size = New System.Drawing.Size(216, 20)
        Me.txtFooterLeft.TabIndex = 0
        Me.txtFooterLeft.Text = ""
        '
        'txtFooterCenter
        '
        Me.txtFooterCenter.Location = New System.Drawing.Point(64, 64)
        Me.txtFooterCenter.Name = "txtFooterCenter"
        Me.txtFooterCenter.Size = New System.Drawing.Size(216, 20)
        Me.txtFooterCenter.TabIndex = 1
        Me.txtFooterCenter.Text = ""
        '
        'PrintGrid
        '
        Me.AcceptButton = Me.cmdPrint
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(314, 448)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbx1)
        Me.Controls.Add(Me.cboPrintMethod)
        Me.Controls.Add(Me.cboLayout)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrintGrid"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Print Grid"
        Me.gbx1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectWizardControl
    Inherits SoltaVel.AssistorTextBoxControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectWizardControl))
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblCharCount = New System.Windows.Forms.Label()
        Me.lblMaxChars = New System.Windows.Forms.Label()
        Me.fgSelect = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.lblSelect = New System.Windows.Forms.Label()
        CType(Me.fgSelect, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Size = New System.Drawing.Size(736, 16)
        Me.lblCaption.Text = "Select Wizard"
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Location = New System.Drawing.Point(13, 441)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(553, 23)
        Me.lblStatus.TabIndex = 25
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCharCount
        '
        Me.lblCharCount.AutoSize = True
        Me.lblCharCount.Location = New System.Drawing.Point(303, 98)
        Me.lblCharCount.Name = "lblCharCount"
        Me.lblCharCount.Size = New System.Drawing.Size(14, 15)
        Me.lblCharCount.TabIndex = 24
        Me.lblCharCount.Text = "0"
        '
        'lblMaxChars
        '
        Me.lblMaxChars.AutoSize = True
        Me.lblMaxChars.Location = New System.Drawing.Point(10, 98)
        Me.lblMaxChars.Name = "lblMaxChars"
        Me.lblMaxChars.Size = New System.Drawing.Size(14, 15)
        Me.lblMaxChars.TabIndex = 22
        Me.lblMaxChars.Text = "0"
        '
        'fgSelect
        '
        Me.fgSelect.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgSelect.ColumnInfo = resources.GetString("fgSelect.ColumnInfo")
        Me.fgSelect.ExtendLastCol = True
        Me.fgSelect.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.fgSelect.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.fgSelect.Location = New System.Drawing.Point(13, 137)
        Me.fgSelect.Name = "fgSelect"
        Me.fgSelect.Rows.Count = 16
        Me.fgSelect.Rows.DefaultSize = 18
        Me.fgSelect.Size = New System.Drawing.Size(731, 292)
        Me.fgSelect.StyleInfo = resources.GetString("fgSelect.StyleInfo")
        Me.fgSelect.TabIndex = 20
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(669, 444)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 19
        Me.cmdCancel.Text = "C&ancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(588, 444)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(75, 23)
        Me.cmdContinue.TabIndex = 18
        Me.cmdContinue.Text = "&Continue"
        Me.cmdContinue.UseVisualStyleBackColor = True
        '
        'lblSelect
        '
        Me.lblSelect.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSelect.Location = New System.Drawing.Point(13, 32)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.Size = New System.Drawing.Size(731, 66)
        Me.lblSelect.TabIndex = 17
        Me.lblSelect.Text = "Selection..."
        '
        'SelectWizardControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblCharCount)
        Me.Controls.Add(Me.lblMaxChars)
        Me.Controls.Add(Me.fgSelect)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.lblSelect)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SelectWizardControl"
        Me.Size = New System.Drawing.Size(756, 475)
        Me.Controls.SetChildIndex(Me.lblSelect, 0)
        Me.Controls.SetChildIndex(Me.cmdContinue, 0)
        Me.Controls.SetChildIndex(Me.cmdCancel, 0)
        Me.Controls.SetChildIndex(Me.fgSelect, 0)
        Me.Controls.SetChildIndex(Me.lblMaxChars, 0)
        Me.Controls.SetChildIndex(Me.lblCharCount, 0)
        Me.Controls.SetChildIndex(Me.lblStatus, 0)
        CType(Me.fgSelect, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSelect As System.Windows.Forms.Label
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents fgSelect As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents lblMaxChars As System.Windows.Forms.Label
    Friend WithEvents lblCharCount As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label

End Class

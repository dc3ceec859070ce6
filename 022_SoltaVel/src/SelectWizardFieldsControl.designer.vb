<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectWizardFieldsControl
    Inherits AssistorTextBoxControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectWizardFieldsControl))
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cmdGetRows = New System.Windows.Forms.Button()
        Me.txtDescFilter = New System.Windows.Forms.TextBox()
        Me.txtCodeFilter = New System.Windows.Forms.TextBox()
        Me.lblFilters = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.fgFields = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.fgFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Size = New System.Drawing.Size(637, 16)
        Me.lblCaption.Text = "Select Fields"
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Location = New System.Drawing.Point(13, 338)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(471, 23)
        Me.lblStatus.TabIndex = 15
        Me.lblStatus.Text = "All rows loaded"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdGetRows
        '
        Me.cmdGetRows.Location = New System.Drawing.Point(550, 41)
        Me.cmdGetRows.Name = "cmdGetRows"
        Me.cmdGetRows.Size = New System.Drawing.Size(96, 23)
        Me.cmdGetRows.TabIndex = 11
        Me.cmdGetRows.Text = "&Update Grid"
        Me.cmdGetRows.UseVisualStyleBackColor = True
        '
        'txtDescFilter
        '
        Me.txtDescFilter.Location = New System.Drawing.Point(188, 44)
        Me.txtDescFilter.Name = "txtDescFilter"
        Me.txtDescFilter.Size = New System.Drawing.Size(198, 21)
        Me.txtDescFilter.TabIndex = 9
        '
        'txtCodeFilter
        '
        Me.txtCodeFilter.Location = New System.Drawing.Point(38, 44)
        Me.txtCodeFilter.Name = "txtCodeFilter"
        Me.txtCodeFilter.Size = New System.Drawing.Size(145, 21)
        Me.txtCodeFilter.TabIndex = 8
        '
        'lblFilters
        '
        Me.lblFilters.Location = New System.Drawing.Point(38, 26)
        Me.lblFilters.Name = "lblFilters"
        Me.lblFilters.Size = New System.Drawing.Size(272, 18)
        Me.lblFilters.TabIndex = 10
        Me.lblFilters.Text = "Optional Selection Filters:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(571, 338)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "C&ancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(490, 338)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(75, 23)
        Me.cmdContinue.TabIndex = 13
        Me.cmdContinue.Text = "&Continue"
        Me.cmdContinue.UseVisualStyleBackColor = True
        '
        'fgFields
        '
        Me.fgFields.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgFields.ColumnInfo = resources.GetString("fgFields.ColumnInfo")
        Me.fgFields.ExtendLastCol = True
        Me.fgFields.Location = New System.Drawing.Point(13, 70)
        Me.fgFields.Name = "fgFields"
        Me.fgFields.Rows.DefaultSize = 18
        Me.fgFields.Size = New System.Drawing.Size(633, 259)
        Me.fgFields.StyleInfo = resources.GetString("fgFields.StyleInfo")
        Me.fgFields.TabIndex = 12
        '
        'SelectWizardFieldsControl
        '
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdGetRows)
        Me.Controls.Add(Me.txtDescFilter)
        Me.Controls.Add(Me.txtCodeFilter)
        Me.Controls.Add(Me.lblFilters)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.fgFields)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SelectWizardFieldsControl"
        Me.Size = New System.Drawing.Size(659, 372)
        Me.Controls.SetChildIndex(Me.fgFields, 0)
        Me.Controls.SetChildIndex(Me.cmdContinue, 0)
        Me.Controls.SetChildIndex(Me.cmdCancel, 0)
        Me.Controls.SetChildIndex(Me.lblFilters, 0)
        Me.Controls.SetChildIndex(Me.txtCodeFilter, 0)
        Me.Controls.SetChildIndex(Me.txtDescFilter, 0)
        Me.Controls.SetChildIndex(Me.cmdGetRows, 0)
        Me.Controls.SetChildIndex(Me.lblStatus, 0)
        CType(Me.fgFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fgFields As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblFilters As System.Windows.Forms.Label
    Friend WithEvents txtCodeFilter As System.Windows.Forms.TextBox
    Friend WithEvents txtDescFilter As System.Windows.Forms.TextBox
    Friend WithEvents cmdGetRows As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectWizardValuesControl
    Inherits AssistorTextBoxControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectWizardValuesControl))
        Me.cmdClearSelected = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cmdGetRows = New System.Windows.Forms.Button()
        Me.txtDescFilter = New System.Windows.Forms.TextBox()
        Me.txtCodeFilter = New System.Windows.Forms.TextBox()
        Me.lblFilters = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.fgValues = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmdSelectAll = New System.Windows.Forms.Button()
        CType(Me.fgValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Size = New System.Drawing.Size(528, 16)
        Me.lblCaption.Text = "Select Values"
        '
        'cmdClearSelected
        '
        Me.cmdClearSelected.Location = New System.Drawing.Point(14, 42)
        Me.cmdClearSelected.Name = "cmdClearSelected"
        Me.cmdClearSelected.Size = New System.Drawing.Size(66, 23)
        Me.cmdClearSelected.TabIndex = 8
        Me.cmdClearSelected.Text = "Clear Sel"
        Me.cmdClearSelected.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Location = New System.Drawing.Point(14, 336)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(361, 23)
        Me.lblStatus.TabIndex = 16
        Me.lblStatus.Text = "All rows loaded"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdGetRows
        '
        Me.cmdGetRows.Location = New System.Drawing.Point(441, 42)
        Me.cmdGetRows.Name = "cmdGetRows"
        Me.cmdGetRows.Size = New System.Drawing.Size(96, 23)
        Me.cmdGetRows.TabIndex = 12
        Me.cmdGetRows.Text = "&Update Grid"
        Me.cmdGetRows.UseVisualStyleBackColor = True
        '
        'txtDescFilter
        '
        Me.txtDescFilter.Location = New System.Drawing.Point(158, 42)
        Me.txtDescFilter.Name = "txtDescFilter"
        Me.txtDescFilter.Size = New System.Drawing.Size(277, 21)
        Me.txtDescFilter.TabIndex = 10
        '
        'txtCodeFilter
        '
        Me.txtCodeFilter.Location = New System.Drawing.Point(83, 42)
        Me.txtCodeFilter.Name = "txtCodeFilter"
        Me.txtCodeFilter.Size = New System.Drawing.Size(72, 21)
        Me.txtCodeFilter.TabIndex = 9
        '
        'lblFilters
        '
        Me.lblFilters.Location = New System.Drawing.Point(80, 27)
        Me.lblFilters.Name = "lblFilters"
        Me.lblFilters.Size = New System.Drawing.Size(147, 15)
        Me.lblFilters.TabIndex = 11
        Me.lblFilters.Text = "Optional Selection Filters:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(462, 336)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 15
        Me.cmdCancel.Text = "C&ancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(381, 336)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(75, 23)
        Me.cmdContinue.TabIndex = 14
        Me.cmdContinue.Text = "&Continue"
        Me.cmdContinue.UseVisualStyleBackColor = True
        '
        'fgValues
        '
        Me.fgValues.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgValues.ColumnInfo = resources.GetString("fgValues.ColumnInfo")
        Me.fgValues.ExtendLastCol = True
        Me.fgValues.Location = New System.Drawing.Point(14, 68)
        Me.fgValues.Name = "fgValues"
        Me.fgValues.Rows.DefaultSize = 18
        Me.fgValues.Size = New System.Drawing.Size(523, 259)
        Me.fgValues.StyleInfo = resources.GetString("fgValues.StyleInfo")
        Me.fgValues.TabIndex = 13
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.Location = New System.Drawing.Point(14, 20)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.Size = New System.Drawing.Size(66, 23)
        Me.cmdSelectAll.TabIndex = 17
        Me.cmdSelectAll.Text = "Select All"
        Me.cmdSelectAll.UseVisualStyleBackColor = True
        '
        'SelectWizardValuesControl
        '
        Me.Controls.Add(Me.cmdSelectAll)
        Me.Controls.Add(Me.cmdClearSelected)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdGetRows)
        Me.Controls.Add(Me.txtDescFilter)
        Me.Controls.Add(Me.txtCodeFilter)
        Me.Controls.Add(Me.lblFilters)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.fgValues)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SelectWizardValuesControl"
        Me.Size = New System.Drawing.Size(550, 369)
        Me.Controls.SetChildIndex(Me.fgValues, 0)
        Me.Controls.SetChildIndex(Me.cmdContinue, 0)
        Me.Controls.SetChildIndex(Me.cmdCancel, 0)
        Me.Controls.SetChildIndex(Me.lblFilters, 0)
        Me.Controls.SetChildIndex(Me.txtCodeFilter, 0)
        Me.Controls.SetChildIndex(Me.txtDescFilter, 0)
        Me.Controls.SetChildIndex(Me.cmdGetRows, 0)
        Me.Controls.SetChildIndex(Me.lblStatus, 0)
        Me.Controls.SetChildIndex(Me.cmdClearSelected, 0)
        Me.Controls.SetChildIndex(Me.cmdSelectAll, 0)
        CType(Me.fgValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fgValues As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblFilters As System.Windows.Forms.Label
    Friend WithEvents txtCodeFilter As System.Windows.Forms.TextBox
    Friend WithEvents txtDescFilter As System.Windows.Forms.TextBox
    Friend WithEvents cmdGetRows As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmdClearSelected As System.Windows.Forms.Button
    Friend WithEvents cmdSelectAll As System.Windows.Forms.Button

End Class

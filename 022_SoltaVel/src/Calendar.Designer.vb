<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Calendar
    Inherits AssistorTextBoxForm

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar
    Friend WithEvents mbtnOK As System.Windows.Forms.Button
    Friend WithEvents lbShortCutHints As System.Windows.Forms.Label
    Friend WithEvents mbtnNumMonths As System.Windows.Forms.Button
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.mbtnOK = New System.Windows.Forms.Button()
        Me.mbtnCancel = New System.Windows.Forms.Button()
        Me.lbShortCutHints = New System.Windows.Forms.Label()
        Me.mbtnNumMonths = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MonthCalendar1.CalendarDimensions = New System.Drawing.Size(1, 2)
        Me.MonthCalendar1.Location = New System.Drawing.Point(0, 0)
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.TabIndex = 0
        '
        'mbtnOK
        '
        Me.mbtnOK.Location = New System.Drawing.Point(239, 19)
        Me.mbtnOK.Name = "mbtnOK"
        Me.mbtnOK.Size = New System.Drawing.Size(130, 23)
        Me.mbtnOK.TabIndex = 1
        Me.mbtnOK.Text = "OK"
        '
        'mbtnCancel
        '
        Me.mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnCancel.Location = New System.Drawing.Point(239, 48)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(130, 24)
        Me.mbtnCancel.TabIndex = 2
        Me.mbtnCancel.Text = "Cancel"
        '
        'lbShortCutHints
        '
        Me.lbShortCutHints.AutoSize = True
        Me.lbShortCutHints.Location = New System.Drawing.Point(240, 108)
        Me.lbShortCutHints.Name = "lbShortCutHints"
        Me.lbShortCutHints.Size = New System.Drawing.Size(96, 13)
        Me.lbShortCutHints.TabIndex = 3
        Me.lbShortCutHints.Text = "Date Hints go here"
        '
        'mbtnNumMonths
        '
        Me.mbtnNumMonths.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnNumMonths.Location = New System.Drawing.Point(239, 78)
        Me.mbtnNumMonths.Name = "mbtnNumMonths"
        Me.mbtnNumMonths.Size = New System.Drawing.Size(130, 24)
        Me.mbtnNumMonths.TabIndex = 4
        Me.mbtnNumMonths.Text = "Show 12 Months"
        '
        'Calendar
        '
        Me.AcceptButton = Me.mbtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.mbtnCancel
        Me.ClientSize = New System.Drawing.Size(376, 321)
        Me.ControlBox = False
        Me.Controls.Add(Me.mbtnNumMonths)
        Me.Controls.Add(Me.lbShortCutHints)
        Me.Controls.Add(Me.mbtnCancel)
        Me.Controls.Add(Me.mbtnOK)
        Me.Controls.Add(Me.MonthCalendar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.KeyPreview = True
        Me.Name = "Calendar"
        Me.ShowInTaskbar = False
        Me.Text = "Date Selection"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

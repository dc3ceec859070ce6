<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZoomToForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
                If Not mcboZoomTo Is Nothing Then
                    mcboZoomTo.Dispose()
                    mcboZoomTo = Nothing
                End If
            End If
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ZoomToForm.Dispose.", exc)
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mbtnOK As System.Windows.Forms.Button
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button
    Friend WithEvents mlblScale As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ZoomComboBox1 As Global.TalmeLio.ZoomComboBox
    Friend WithEvents mcboZoomTo As ZoomComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        mbtnOK = New System.Windows.Forms.Button()
        mbtnCancel = New System.Windows.Forms.Button()
        mlblScale = New System.Windows.Forms.Label()
        mcboZoomTo = New TalmeLio.ZoomComboBox()
        ToolStrip1 = New System.Windows.Forms.ToolStrip()
        ZoomComboBox1 = New TalmeLio.ZoomComboBox()
        ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mbtnOK
        '
        mbtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        mbtnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        mbtnOK.Location = New System.Drawing.Point(314, 14)
        mbtnOK.Name = "mbtnOK"
        mbtnOK.Size = New System.Drawing.Size(73, 28)
        mbtnOK.TabIndex = 0
        mbtnOK.Text = "OK"
        '
        'mbtnCancel
        '
        mbtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        mbtnCancel.CausesValidation = False
        mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        mbtnCancel.Location = New System.Drawing.Point(314, 49)
        mbtnCancel.Name = "mbtnCancel"
        mbtnCancel.Size = New System.Drawing.Size(73, 27)
        mbtnCancel.TabIndex = 1
        mbtnCancel.Text = "Cancel"
        '
        'mlblScale
        '
        mlblScale.Location = New System.Drawing.Point(13, 28)
        mlblScale.Name = "mlblScale"
        mlblScale.Size = New System.Drawing.Size(47, 21)
        mlblScale.TabIndex = 2
        mlblScale.Text = "Scale:"
        '
        'mcboZoomTo
        '
        mcboZoomTo.Items.AddRange(New Object() {"800%", "600%", "400%", "300%", "200%", "150%", "125%", "100%", "87.5%", "75%", "62.5%", "50%", "37.5%", "25%", "12.5%", "8.33%", "800%", "600%", "400%", "300%", "200%", "150%", "125%", "100%", "87.5%", "75%", "62.5%", "50%", "37.5%", "25%", "12.5%", "8.33%"})
        mcboZoomTo.Name = "mcboZoomTo"
        mcboZoomTo.Size = New System.Drawing.Size(168, 21)
        '
        'ToolStrip1
        '
        ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {ZoomComboBox1})
        ToolStrip1.Location = New System.Drawing.Point(63, 28)
        ToolStrip1.Name = "ToolStrip1"
        ToolStrip1.Size = New System.Drawing.Size(126, 25)
        ToolStrip1.TabIndex = 3
        ToolStrip1.Text = "ToolStrip1"
        '
        'ZoomComboBox1
        '
        ZoomComboBox1.Name = "ZoomComboBox1"
        ZoomComboBox1.Size = New System.Drawing.Size(121, 25)
        '
        'ZoomToForm
        '
        Me.AcceptButton = mbtnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = mbtnCancel
        Me.ClientSize = New System.Drawing.Size(400, 176)
        Me.Controls.Add(ToolStrip1)
        Me.Controls.Add(mlblScale)
        Me.Controls.Add(mbtnCancel)
        Me.Controls.Add(mbtnOK)
        Me.Name = "ZoomToForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Zoom To"
        ToolStrip1.ResumeLayout(False)
        ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

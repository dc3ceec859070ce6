Partial Class TenKeyAdderForm
    Inherits SoltaVel.AssistorTextBoxForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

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
    Friend WithEvents mtbEntry As System.Windows.Forms.TextBox
    Friend WithEvents mtbInput As SoltaVel.TenKeyAdderTextBox
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents mbtnOK As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mtbEntry = New System.Windows.Forms.TextBox
        Me.mtbInput = New SoltaVel.TenKeyAdderTextBox
        Me.mbtnCancel = New System.Windows.Forms.Button
        Me.mbtnOK = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'mtbEntry
        '
        Me.mtbEntry.BackColor = System.Drawing.Color.White
        Me.mtbEntry.CausesValidation = False
        Me.mtbEntry.ForeColor = System.Drawing.Color.Black
        Me.mtbEntry.Location = New System.Drawing.Point(8, 8)
        Me.mtbEntry.Multiline = True
        Me.mtbEntry.Name = "mtbEntry"
        Me.mtbEntry.ReadOnly = True
        Me.mtbEntry.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.mtbEntry.Size = New System.Drawing.Size(170, 166)
        Me.mtbEntry.TabIndex = 1
        Me.mtbEntry.TabStop = False
        Me.mtbEntry.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'mtbInput
        '
        Me.mtbInput.DecimalDigits = 2
        Me.mtbInput.DigitsToLeftOfDecimal = 5
        Me.mtbInput.Location = New System.Drawing.Point(8, 176)
        Me.mtbInput.Name = "mtbInput"
        Me.mtbInput.Size = New System.Drawing.Size(168, 20)
        Me.mtbInput.TabIndex = 2
        Me.mtbInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'mbtnCancel
        '
        Me.mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnCancel.Location = New System.Drawing.Point(192, 40)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(75, 24)
        Me.mbtnCancel.TabIndex = 4
        Me.mbtnCancel.Text = "C&ancel"
        '
        'mbtnOK
        '
        Me.mbtnOK.Location = New System.Drawing.Point(192, 8)
        Me.mbtnOK.Name = "mbtnOK"
        Me.mbtnOK.Size = New System.Drawing.Size(75, 23)
        Me.mbtnOK.TabIndex = 3
        Me.mbtnOK.Text = "&OK"
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Location = New System.Drawing.Point(192, 84)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 24)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "&Clear"
        '
        'TenKeyAdderForm
        '
        Me.AcceptButton = Me.mbtnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.mbtnCancel
        Me.ClientSize = New System.Drawing.Size(270, 202)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.mbtnCancel)
        Me.Controls.Add(Me.mbtnOK)
        Me.Controls.Add(Me.mtbEntry)
        Me.Controls.Add(Me.mtbInput)
        Me.Name = "TenKeyAdderForm"
        Me.Text = "Ten Key Adder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

Option Strict On
Option Explicit On 

Partial Class PropertiesForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents mbtnOK As System.Windows.Forms.Button
    Friend WithEvents mlblFileSize As System.Windows.Forms.Label
    Friend WithEvents mlblBytes As System.Windows.Forms.Label
    Friend WithEvents mlblNumberOfPages As System.Windows.Forms.Label
    Friend WithEvents mlblPageCount As System.Windows.Forms.Label

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mbtnOK = New System.Windows.Forms.Button
        Me.mlblFileSize = New System.Windows.Forms.Label
        Me.mlblBytes = New System.Windows.Forms.Label
        Me.mlblNumberOfPages = New System.Windows.Forms.Label
        Me.mlblPageCount = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'mbtnOK
        '
        Me.mbtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.mbtnOK.Location = New System.Drawing.Point(248, 16)
        Me.mbtnOK.Name = "mbtnOK"
        Me.mbtnOK.Size = New System.Drawing.Size(80, 32)
        Me.mbtnOK.TabIndex = 0
        Me.mbtnOK.Text = "&OK"
        '
        'mlblFileSize
        '
        Me.mlblFileSize.Location = New System.Drawing.Point(16, 80)
        Me.mlblFileSize.Name = "mlblFileSize"
        Me.mlblFileSize.Size = New System.Drawing.Size(120, 24)
        Me.mlblFileSize.TabIndex = 1
        Me.mlblFileSize.Text = "File Size (in bytes):"
        Me.mlblFileSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mlblBytes
        '
        Me.mlblBytes.Location = New System.Drawing.Point(144, 80)
        Me.mlblBytes.Name = "mlblBytes"
        Me.mlblBytes.Size = New System.Drawing.Size(104, 24)
        Me.mlblBytes.TabIndex = 2
        Me.mlblBytes.Text = "0"
        Me.mlblBytes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mlblNumberOfPages
        '
        Me.mlblNumberOfPages.Location = New System.Drawing.Point(16, 128)
        Me.mlblNumberOfPages.Name = "mlblNumberOfPages"
        Me.mlblNumberOfPages.Size = New System.Drawing.Size(120, 24)
        Me.mlblNumberOfPages.TabIndex = 3
        Me.mlblNumberOfPages.Text = "Number of Pages:"
        Me.mlblNumberOfPages.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mlblPageCount
        '
        Me.mlblPageCount.Location = New System.Drawing.Point(144, 128)
        Me.mlblPageCount.Name = "mlblPageCount"
        Me.mlblPageCount.Size = New System.Drawing.Size(104, 24)
        Me.mlblPageCount.TabIndex = 4
        Me.mlblPageCount.Text = "0"
        Me.mlblPageCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PropertiesForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(344, 216)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.mlblPageCount, Me.mlblNumberOfPages, Me.mlblBytes, Me.mlblFileSize, Me.mbtnOK})
        Me.Name = "PropertiesForm"
        Me.Text = "AMS Report Properties"
        Me.ResumeLayout(False)

    End Sub

End Class

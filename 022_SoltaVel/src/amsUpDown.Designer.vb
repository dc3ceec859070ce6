Partial Class amsUpDown

#Region "Windows Form Designer generated code "

    ' Overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' Do not modify it using the code editor.
    Friend WithEvents mPanel As System.Windows.Forms.Panel
    Friend WithEvents mbtnUp As System.Windows.Forms.Button
    Friend WithEvents mbtnDown As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mPanel = New System.Windows.Forms.Panel
        Me.mbtnUp = New System.Windows.Forms.Button
        Me.mbtnDown = New System.Windows.Forms.Button
        Me.mPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mPanel.Location = New System.Drawing.Point(123, 17)
        Me.mPanel.Name = "mPanel"
        Me.mPanel.TabIndex = 0
        Me.mbtnUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.mbtnUp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mbtnUp.Location = New System.Drawing.Point(211, 17)
        Me.mbtnUp.Name = "mbtnUp"
        Me.mbtnUp.TabIndex = 0
        Me.mbtnDown.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.mbtnDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mbtnDown.Location = New System.Drawing.Point(17, 17)
        Me.mbtnDown.Name = "mbtnDown"
        Me.mbtnDown.TabIndex = 0

    End Sub

#End Region

End Class

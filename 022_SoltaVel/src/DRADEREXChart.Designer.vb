Partial Public Class DRADEREXChart
    Inherits ChartFX.WinForms.Chart

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Control Designer
    ' It can be modified using the Windows Control Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'DRADEREXChart
        '
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Gallery = ChartFX.WinForms.Gallery.Lines
        Me.Name = "DRADEREXChart"
        Me.Data.Series = 2
        Me.Data.Points = 5
        Me.Size = New System.Drawing.Size(368, 280)
        Me.ToolBar.Visible = True

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class draderexPanel
    Inherits System.Windows.Forms.Panel

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'Panel
        '
        Me.Name = "Panel"

    End Sub

End Class

Partial Class AssistorTextBoxForm
	Inherits System.Windows.Forms.Form

	'////////////////////////////////////////////////////////////////////////////
	' Dispose - Called to explicitly release unmanaged and managed resources.
	'////////////////////////////////////////////////////////////////////////////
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

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		'
		'AssistorTextBoxForm
		'
		Me.SuspendLayout()
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(292, 266)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
		Me.Name = "AssistorTextBoxForm"
		Me.Text = "AssistorTextBoxForm"
		Me.ResumeLayout(False)

	End Sub
End Class

''' <summary>
''' Hosts a zoom combo box, sizes it to the tool strip's width on load, focuses it on each
''' activation, and reports its percentage, or -1 if reading it throws.
''' </summary>
Public Class ZoomToForm

    Public Function GetZoomPercentage() As Single
        Try
            Return ZoomComboBox1.GetZoomPercentage()
        Catch
            Return -1
        End Try
    End Function

    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        ZoomComboBox1.Focus()
    End Sub

    Private Sub ZoomToForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ZoomComboBox1.Width = ToolStrip1.Width
    End Sub
End Class

''' <summary>
''' Form class whose Load handler is wired up but has an empty body.
''' </summary>
Public Class MainForm

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class

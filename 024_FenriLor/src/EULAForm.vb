''' <summary>
''' Shows a plain-text agreement that is read on load from mstrAMSEULAPathname, which the caller
''' must set before the form is shown. Continue and Cancel both only close the form, and neither
''' handler records which one was pressed.
''' </summary>
Public Class EULAForm

#Region " Local Variables "
    Friend mstrAMSEULAPathname As String = String.Empty
#End Region

#Region " Control Events "
    Private Sub mbtnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnContinue.Click
        Me.Close()
    End Sub

    Private Sub mbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnCancel.Click
        Me.Close()
    End Sub
#End Region

#Region " Override Method "
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        mrtbEULAAgreement.LoadFile(mstrAMSEULAPathname, RichTextBoxStreamType.PlainText)
    End Sub
#End Region

End Class

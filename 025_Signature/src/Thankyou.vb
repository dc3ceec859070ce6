''' <summary>
''' Shown full screen after OK has saved the signature. Form1 is only hidden at that point, so
''' this form ends the program after a short pause by closing Form1, the main form; the caller
''' then finds Signature.gif beside the exe.
''' </summary>
Public Class Thankyou

    Private Sub Thankyou_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Form1.Close()
    End Sub
End Class

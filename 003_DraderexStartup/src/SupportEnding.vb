''' <summary>
''' The warning Module1 shows, at most once in 30 days, when the workstation runs a Windows version
''' whose support has ended (Windows XP or Windows Vista, in Module1.OsName).
''' </summary>
Public Class SupportEnding

    Private Sub SupportEnding_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMessage.Text = "This workstation runs " & OsName & ", which Microsoft no longer supports." & vbCrLf & vbCrLf & _
            "Support of DRADEREX on " & OsName & " is ending as well. Please plan to move this workstation to a supported version of Windows soon."
    End Sub

End Class

' Opens a visible Internet Explorer window through its COM automation class and navigates it to
' the given URL, showing any failure in an error dialog.
Imports SHDocVw

Public Class InternetExplorer
    Sub OpenBrowser(ByVal url As String)
        Try
            Dim IE As New InternetExplorerClass
            With IE
                .Visible = True
                .Navigate(url)
            End With

        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in Utils.InternetExplorer", ex)
        End Try
    End Sub
End Class

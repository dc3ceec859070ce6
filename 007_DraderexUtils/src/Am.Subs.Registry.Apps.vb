' Returns an executable's path from the default value of its App Paths key. A missing key throws
' inside the Try and yields Nothing, and any opened key is closed.
Imports Microsoft.Win32
Partial Public Class WindowStuff

    Public Function GetApplicationPath(ByVal exeName As String) As String
        Dim rk As RegistryKey = Nothing
        Try
            rk = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\" & exeName)
            Return CType(rk.GetValue(""), String)
        Catch ex As Exception
            ' app not installed
        Finally
            If Not rk Is Nothing Then rk.Close()
        End Try
    End Function
End Class

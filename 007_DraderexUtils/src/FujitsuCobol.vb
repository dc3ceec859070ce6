''' <summary>
''' Returns the COBOL runtime version from the RTS_CurrentVersion registry value with its first
''' character dropped, "0" when the key is missing, or String.Empty after showing an error.
''' </summary>
Public Class FujitsuCobol
  Public Shared Function GetCobolRuntimeVersion() As String
    Dim regkey As Microsoft.Win32.RegistryKey = Nothing
    Try
      Dim RuntimeVersion As String

      regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Fujitsu\Cobol")

      If (regkey Is Nothing) Then
        Return "0"
      Else
        ' A missing value defaults to 0, which has one character and so comes back as "0".
        RuntimeVersion = CStr(regkey.GetValue("RTS_CurrentVersion", 0))
        If (RuntimeVersion.Length > 1) Then
          Return RuntimeVersion.Substring(1)
        Else
          Return RuntimeVersion
        End If
      End If
    Catch ex As Exception
      GarreFenDlg.ShowError("An error occurred in GetCobolRuntimeVersion.", ex)
    Finally
      If (regkey IsNot Nothing) Then regkey.Close()
    End Try

    Return String.Empty
  End Function
End Class

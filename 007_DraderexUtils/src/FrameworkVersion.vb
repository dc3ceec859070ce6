''' <summary>
''' Reports which .NET Framework versions are installed by reading the "Version" value under each
''' version's setup key in HKEY_LOCAL_MACHINE, with one function each for 2.0, 3.0, 3.5, 4 Client
''' and 4 Full. Every function opens its key read-only, reads the value, closes the key and returns
''' the text. An empty string means the key is missing, the value is absent or reading failed, so
''' callers test for "" instead of catching exceptions. The functions share no state and can be
''' called in any order.
''' </summary>
Public Class FrameworkVersion

    ''' <summary>
    ''' The 2.0 key name carries a full build number while 3.0 and 3.5 use short names; version 4
    ''' splits into Client and Full subkeys, and each is probed separately.
    ''' </summary>
    Const NET_FX_20_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v2.0.50727"
    Const NET_FX_30_CORE_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v3.0"
    Const NET_FX_35_CORE_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v3.5"
    Const NET_FX_40_CLIENT_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v4\Client"
    Const NET_FX_40_FULL_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v4\Full"

    Public Function Netfx20Installed() As String

        Try
            Dim key As Microsoft.Win32.RegistryKey
            ' False opens the key read-only; a Nothing result means that version's key does not
            ' exist.
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_20_REG_KEY_NAME, False)

            If key Is Nothing Then
                Return ""
            End If

            ' The "" default comes back when the Version value is absent, and CStr turns any other
            ' value type into text.
            Dim version As String = CStr(key.GetValue("Version", ""))
            key.Close()

            If version Is Nothing Then
                Return ""
            End If

            Return version

        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Function Netfx30Installed() As String

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_30_CORE_REG_KEY_NAME, False)

            If key Is Nothing Then
                Return ""
            End If

            Dim version As String = CStr(key.GetValue("Version", ""))
            key.Close()

            If version Is Nothing Then
                Return ""
            End If

            Return version

        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Function Netfx35Installed() As String

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_35_CORE_REG_KEY_NAME, False)

            If key Is Nothing Then
                Return ""
            End If

            Dim version As String = CStr(key.GetValue("Version", ""))
            key.Close()

            If version Is Nothing Then
                Return ""
            End If

            Return version

        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Function Netfx40ClientInstalled() As String

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_40_CLIENT_REG_KEY_NAME, False)

            If key Is Nothing Then
                Return ""
            End If

            Dim version As String = CStr(key.GetValue("Version", ""))
            key.Close()

            If version Is Nothing Then
                Return ""
            End If

            Return version

        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Function Netfx40FullInstalled() As String

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_40_FULL_REG_KEY_NAME, False)

            If key Is Nothing Then
                Return ""
            End If

            Dim version As String = CStr(key.GetValue("Version", ""))
            key.Close()

            If version Is Nothing Then
                Return ""
            End If

            Return version

        Catch ex As Exception
            Return ""
        End Try

    End Function

End Class

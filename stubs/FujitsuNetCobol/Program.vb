' Stand-in for the installer of the Fujitsu NetCOBOL V10.1 run-time (outside code), which the setup
' (FenriLor.exe) runs from its FujitsuNetCobolSVR101 folder and the launcher (Draderex.exe) runs with
' "/S /V /qn" when an update of that name waits in Updates. It installs only what both read afterwards
' to decide the run-time is there: RTS_CurrentVersion V91L10 (run-time 10.1, this file's version)
' under HKEY_LOCAL_MACHINE\Software\Fujitsu\Cobol. Its switches change nothing here. When that key
' cannot be written, it says why and ends with 1603, as a failed installation does.
<Assembly: Reflection.AssemblyFileVersion("10.1.0.0")>

Module Program

    Function Main() As Integer
        Try
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Fujitsu\Cobol")
                key.SetValue("RTS_CurrentVersion", "V91L10")
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("The Fujitsu NetCOBOL run-time was not installed: " & ex.Message)
            Return 1603
        End Try
    End Function

End Module

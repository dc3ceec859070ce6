''' <summary>
''' FixZalsaVioInstallation.exe (002) runs C:\Draderex\Draderex Client\FixZalsaVioInstallation.cmd
''' through %SystemRoot%\System32\Cmd.EXE; here drive C is a temp folder (SystemDrive) holding the .cmd
''' shipped in bin/, SystemRoot is bin/Windows (the cmd stand-in) and the associations land in the
''' registry Mono keeps.
''' </summary>
Public Class FixZalsaVioInstallationTests

    <Fact>
    Public Sub RunsTheShippedCmdThatSetsTheFileAssociations()
        Dim drive As String = NewFolder("FixZalsaVio")
        Dim client As String = Path.Combine(drive, "Draderex", "Draderex Client")
        Directory.CreateDirectory(client)
        File.Copy(Path.Combine(Bin, "FixZalsaVioInstallation.cmd"), Path.Combine(client, "FixZalsaVioInstallation.cmd"))
        Try
            Using associations As IDisposable = FileAssociations(),
                  env As IDisposable = WindowsEnvironment("SystemRoot", Path.Combine(Bin, "Windows"), "SystemDrive", drive)
                Dim program As Type = Assembly.LoadFrom(Path.Combine(Bin, "FixZalsaVioInstallation.exe")).GetType("FixZalsaVioInstallation.Module1")
                CallMember(program, Nothing, "Main")

                AssertAssociatedWith(client)
            End Using
        Finally
            Directory.Delete(drive, True)
        End Try
    End Sub

End Class

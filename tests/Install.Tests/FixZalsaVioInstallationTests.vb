''' <summary>
''' J24: FixZalsaVioInstallation.exe (002) runs C:\Draderex\Draderex Client\FixZalsaVioInstallation.cmd
''' through %SystemRoot%\System32\Cmd.EXE; here drive C is a temp folder (SystemDrive) holding the .cmd
''' shipped in bin/, SystemRoot is bin/Windows (the cmd stand-in) and the associations land in the
''' registry Mono keeps.
''' </summary>
Public Class FixZalsaVioInstallationTests

    <Fact>
    Public Sub RunsTheShippedCmdThatSetsTheFileAssociations()
        Dim drive As String = NewFolder("J24")
        Dim client As String = Path.Combine(drive, "Draderex", "Draderex Client")
        Directory.CreateDirectory(client)
        File.Copy(Path.Combine(Bin, "FixZalsaVioInstallation.cmd"), Path.Combine(client, "FixZalsaVioInstallation.cmd"))
        Dim keys As String() = {".ARF", "DRADEREX Report", ".YAC", "Draderex Cube File", ".ZCD", "Draderex Cube View File", ".DraderexCNF", ".AmsCNF", "Draderex Connection File"}
        Dim fresh As String() = keys.Where(Function(k) Registry.ClassesRoot.OpenSubKey(k) Is Nothing).ToArray()
        Try
            Using env As IDisposable = WindowsEnvironment("SystemRoot", Path.Combine(Bin, "Windows"), "SystemDrive", drive)
                Dim program As Type = Assembly.LoadFrom(Path.Combine(Bin, "FixZalsaVioInstallation.exe")).GetType("FixZalsaVioInstallation.Module1")
                CallMember(program, Nothing, "Main")
            End Using

            Assert.Equal("DRADEREX Report", Registry.ClassesRoot.OpenSubKey(".ARF").GetValue(""))
            Assert.Equal("""" & client & "/BelreLin.exe"" ""%1""", Registry.ClassesRoot.OpenSubKey("DRADEREX Report\shell\open\command").GetValue(""))
            Assert.Equal("Draderex Connection File", Registry.ClassesRoot.OpenSubKey(".DraderexCNF").GetValue(""))
            Assert.Equal("""" & client & "/Draderex.exe"" ""%1""", Registry.ClassesRoot.OpenSubKey("Draderex Connection File\shell\open\command").GetValue(""))
        Finally
            For Each key As String In fresh
                Registry.ClassesRoot.DeleteSubKeyTree(key, False)
            Next
            Directory.Delete(drive, True)
        End Try
    End Sub

End Class

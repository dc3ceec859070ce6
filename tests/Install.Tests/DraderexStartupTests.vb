Imports System.Threading

''' <summary>
''' Draderex.exe (003), behind its checks (Module1.Main: install folder, single instance, 32-bit
''' process), runs UpdateAndStartClient with bin/ as the client's folder, as Main does once they pass.
''' </summary>
Public Class DraderexStartupTests

    Private Shared ReadOnly Module1 As Type = GetType(Draderex.Startup.Startup).Assembly.GetType("Draderex.Startup.Module1")
    Private Shared ReadOnly ClientExe As String = Path.Combine(Bin, "ZalsaVio.exe")
    Private Shared ReadOnly Updates As String = Path.Combine(Bin, "Updates")
    Private Shared ReadOnly NorL As String = Path.Combine(Bin, "NorL.txt")

    ''' <summary>
    ''' Runs what Main does after its checks; gives back the command line of the ZalsaVio.exe it
    ''' started (read from /proc while that runs), once that process has ended.
    ''' </summary>
    Private Shared Function RunBehindTheChecks() As String
        Directory.SetCurrentDirectory(Bin)
        SetField(Module1, Nothing, "mAppPath", Bin & "\")
        ' Module1's state as a new process has it: the update window is closed at the end of an update.
        SetField(Module1, Nothing, "mInstallFujitsuCobol", False)
        SetField(Module1, Nothing, "fStartup", New Draderex.Startup.Startup())
        Dim before As New HashSet(Of String)(Processes())
        Dim started As String = Nothing
        Dim watch As New Thread(Sub() started = WatchForClient(before, 20000))
        watch.Start()
        ' ZalsaVio.exe is started as bin\ZalsaVio.exe; Mono looks for its assemblies only in the folder
        ' before the last "/", so MONO_PATH names bin/ (Windows finds them beside the exe).
        Using env As IDisposable = WindowsEnvironment("MONO_PATH", Bin)
            CallMember(Module1, Nothing, "UpdateAndStartClient", Stopwatch.StartNew())
        End Using
        watch.Join()
        Return started
    End Function

    Private Shared Function Processes() As IEnumerable(Of String)
        Return Directory.GetDirectories("/proc").Where(Function(d) Path.GetFileName(d).All(AddressOf Char.IsDigit))
    End Function

    ''' <summary>
    ''' Looks at each process that starts (one shows this runner's command line, or none, until it
    ''' has loaded its own program, so it is looked at again) until Mono runs ZalsaVio.exe in one.
    ''' </summary>
    Private Shared Function WatchForClient(ByVal known As HashSet(Of String), ByVal timeoutMs As Integer) As String
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < timeoutMs
            For Each proc As String In Processes().Where(Function(p) Not known.Contains(p)).ToList()
                Try
                    Dim argv As String() = File.ReadAllText(Path.Combine(proc, "cmdline")).Split(ChrW(0))
                    Dim cmdLine As String = String.Join(" ", argv)
                    If argv.Length > 1 AndAlso argv(1).EndsWith("ZalsaVio.exe") Then
                        While Directory.Exists(proc) AndAlso sw.ElapsedMilliseconds < timeoutMs
                            Thread.Sleep(20)
                        End While
                        Return cmdLine
                    End If
                    If cmdLine.Trim().Length > 0 AndAlso Not cmdLine.Contains("xunit") Then known.Add(proc)
                Catch ex As IOException
                    known.Add(proc)
                End Try
            Next
            Thread.Sleep(1)
        End While
        Return Nothing
    End Function

    <Fact>
    Public Sub AppliesNewerUpdatesAfterLaterThreeTimesRegistersAndStartsTheClient()
        Assert.True(File.Exists(ClientExe), "bin/ZalsaVio.exe (028) is needed: Draderex.exe starts it")
        Dim installedTime As Date = File.GetLastWriteTime(ClientExe)
        Dim newer As Date = installedTime.AddMinutes(5)
        Dim dll As String = Path.Combine(Bin, "NewUpdate.dll")
        Directory.CreateDirectory(Updates)
        File.Copy(ClientExe, Path.Combine(Updates, "ZalsaVio.exe"), True)
        File.SetLastWriteTime(Path.Combine(Updates, "ZalsaVio.exe"), newer)
        newer = File.GetLastWriteTime(Path.Combine(Updates, "ZalsaVio.exe")) ' as set: Mono keeps whole microseconds
        File.WriteAllBytes(Path.Combine(Updates, "NewUpdate.dll"), New Byte() {77, 90, 0, 1})
        File.Delete(NorL)
        Dim list As String = Path.Combine(NewFolder("regsvr32"), "registered")
        Dim asked As Integer = 0
        Try
            Using env As IDisposable = WindowsEnvironment("REGSVR32_LIST", list),
                  person As New User(Function(f)
                                         If Not TypeOf f Is Draderex.Utils.DraderexMessage Then Return False
                                         asked += 1
                                         DirectCast(f, Draderex.Utils.DraderexMessage).Button2.PerformClick()
                                         Return True
                                     End Function)
                ' LATER is allowed three times (counted down in NorL.txt); nothing is copied then.
                For round As Integer = 1 To 3
                    RunBehindTheChecks()
                    Assert.Equal(round, asked)
                    Assert.Equal((3 - round).ToString(), File.ReadAllText(NorL))
                    Assert.False(File.Exists(dll))
                    Assert.Equal(installedTime, File.GetLastWriteTime(ClientExe))
                Next

                ' The fourth start asks no more: it copies and registers, then starts the client.
                Dim started As String = RunBehindTheChecks()

                Assert.Equal(3, asked)
                Assert.DoesNotContain(person.Seen, Function(s) s.StartsWith("MessageBox"))
                Dim window As Object = GetField(Module1, Nothing, "fStartup")
                Assert.Equal("Finished!", GetField(window.GetType(), window, "lblInfo").Text)
                Assert.Equal(2, GetField(window.GetType(), window, "pBar1").Value)
                Assert.True(File.Exists(dll))
                Assert.Equal(newer, File.GetLastWriteTime(ClientExe))
                Assert.False(File.Exists(NorL))
                Assert.Contains(Path.GetFullPath(dll), Registered(list))
                Dim log As String = File.ReadAllText(Path.Combine(Bin, "FilesUpdated.txt"))
                Assert.Contains("ZalsaVio.exe - Updated!", log)
                Assert.Contains("NewUpdate.dll - Registered", log)
                Assert.NotNull(started)
                For Each arg As String In Environment.GetCommandLineArgs().Skip(1)
                    Assert.Contains(arg, started)
                Next
            End Using
        Finally
            File.Delete(Path.Combine(Updates, "ZalsaVio.exe"))
            File.Delete(Path.Combine(Updates, "NewUpdate.dll"))
            File.Delete(dll)
            File.Delete(NorL)
            File.Delete(Path.Combine(Bin, "FilesUpdated.txt"))
            File.SetLastWriteTime(ClientExe, installedTime)
            Directory.Delete(Path.GetDirectoryName(list), True)
        End Try
    End Sub

    <Fact>
    Public Sub InstallsTheCobolRunTimeUpdateAndSaysWhenItDidNotInstall()
        Assert.True(File.Exists(ClientExe), "bin/ZalsaVio.exe (028) is needed: Draderex.exe starts it")
        Dim update As String = Path.Combine(Updates, "FujitsuNetCobolSVR101.exe")
        Directory.CreateDirectory(Updates)
        File.Copy(Path.Combine(Bin, "FujitsuNetCobolSVR101.exe"), update, True)
        Dim notAFolder As String = Path.Combine(NewFolder("CobolRuntime"), "file")
        File.WriteAllText(notAFolder, "")
        Try
            Using cobol As IDisposable = NoCobolRunTime(),
                  person As New User(Function(f)
                                         If Not TypeOf f Is Draderex.Utils.DraderexMessage Then Return False
                                         DirectCast(f, Draderex.Utils.DraderexMessage).Button1.PerformClick() ' NOW
                                         Return True
                                     End Function)
                ' The installer cannot write the machine's registry (its folder would be under a file).
                Using env As IDisposable = WindowsEnvironment("MONO_REGISTRY_PATH", Path.Combine(notAFolder, "registry"))
                    RunBehindTheChecks()
                End Using
                Assert.Contains("CobolUpdateMsg: Updating the Fujitsu Runtime", person.Seen)
                Assert.Contains("MessageBoxForm: Fujitsu runtime did not install properly.", person.Seen)
                Assert.Null(CobolRunTime())

                person.Seen.Clear()
                RunBehindTheChecks()
                Assert.Contains("CobolUpdateMsg: Updating the Fujitsu Runtime", person.Seen)
                Assert.DoesNotContain(person.Seen, Function(s) s.StartsWith("MessageBox"))
                Assert.Equal("V91L10", CobolRunTime())
            End Using
        Finally
            File.Delete(update)
            File.Delete(NorL)
            File.Delete(Path.Combine(Bin, "FilesUpdated.txt"))
            Directory.Delete(Path.GetDirectoryName(notAFolder), True)
        End Try
    End Sub

    <Fact>
    Public Sub BlockUpdateKeepsTheUpdatesWhereTheyAre()
        Assert.True(File.Exists(ClientExe), "bin/ZalsaVio.exe (028) is needed: Draderex.exe starts it")
        Directory.CreateDirectory(Updates)
        File.WriteAllText(Path.Combine(Updates, "BlockUpdate"), "")
        File.WriteAllBytes(Path.Combine(Updates, "Blocked.dll"), New Byte() {77, 90})
        Try
            Using person As New User(Function(f) False)
                ' With Updates\BlockUpdate nothing is asked or copied; the client is still started.
                Dim started As String = RunBehindTheChecks()
                Assert.Empty(person.Seen.Where(Function(s) Not s.StartsWith("Splash")))
                Assert.NotNull(started)
            End Using
            Assert.False(File.Exists(Path.Combine(Bin, "Blocked.dll")))
            Assert.False(File.Exists(NorL))
        Finally
            File.Delete(Path.Combine(Updates, "BlockUpdate"))
            File.Delete(Path.Combine(Updates, "Blocked.dll"))
        End Try
    End Sub

End Class

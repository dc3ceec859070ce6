''' <summary>
''' The client setup FenriLor.exe (024), behind the checks in MainForm.OnLoad (administrator,
''' Windows, run from C:\DRADEREX\AMSSETUP): the form is made, the setup folder and the client folder
''' are set as OnLoad sets them, then BuildTaskList and Install run as the Install button runs them.
''' Drive C is a temp folder (SystemDrive), with the Windows folder (SystemRoot) on it; no Fujitsu
''' run-time is installed, so its installer in the setup folder (the stand-in bin/FujitsuNetCobolSVR101.exe)
''' runs first.
''' </summary>
Public Class FenriLorTests
    Implements IDisposable

    Private ReadOnly mRoot As String = NewFolder("FenriLor")
    Private ReadOnly mSetup As String = Path.Combine(mRoot, "AMSSETUP")
    Private ReadOnly mDrive As String = Path.Combine(mRoot, "C")
    Private ReadOnly mCobol As IDisposable = NoCobolRunTime()
    Private ReadOnly mAssociations As IDisposable = FileAssociations()

    Public Sub Dispose() Implements IDisposable.Dispose
        mAssociations.Dispose()
        mCobol.Dispose()
        Directory.Delete(mRoot, True)
    End Sub

    ''' <summary>
    ''' The setup folder: the client as the build makes it (the files of bin/, FixZalsaVioInstallation.cmd
    ''' among them) with the setup's own pieces (EULA, ActiveX files, shortcuts), and the run-time's installer.
    ''' </summary>
    Private Sub MakeSetupFolder()
        Dim tree As String = Path.Combine(mSetup, "DRADEREX", "DRADEREX Client")
        Directory.CreateDirectory(tree)
        For Each f As String In Directory.GetFiles(Bin)
            File.Copy(f, Path.Combine(tree, Path.GetFileName(f)))
        Next
        Directory.CreateDirectory(Path.Combine(mSetup, "FujitsuNetCobolSVR101"))
        File.Copy(Path.Combine(Bin, "FujitsuNetCobolSVR101.exe"), Path.Combine(mSetup, "FujitsuNetCobolSVR101", "FujitsuNetCobolSVR101.exe"))
        For Each f As String In {"AMSEULA.TXT", "Data/Sample.csv", "SPECIAL/ACTIVEX/APPLICATION/PivotCubeX.ocx",
                                 "SPECIAL/ACTIVEX/SYSTEM32/Comdlg32.ocx", "SPECIAL/SHORTCUTS/DESKTOP/DRADEREX.lnk", "SPECIAL/SHORTCUTS/STARTMENU/DRADEREX.lnk"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(tree, f)))
            File.WriteAllText(Path.Combine(tree, f), "DRADEREX " & f & vbCrLf & New String("x"c, 70000))
        Next
        Directory.CreateDirectory(Path.Combine(mDrive, "Windows", "System32"))
    End Sub

    ''' <summary>Makes the setup form and runs its install as the Install button does.</summary>
    Private Function Install(ByVal agree As Boolean) As (Setup As FenriLor.MainForm, Person As User)
        Dim env As IDisposable = WindowsEnvironment("SystemDrive", mDrive, "SystemRoot", Path.Combine(mDrive, "Windows"), "ALLUSERSPROFILE", Nothing,
                                                    "REGSVR32_LIST", Path.Combine(mRoot, "registered"))
        Dim person As New User(Function(f)
                                   If Not TypeOf f Is FenriLor.EULAForm Then Return False
                                   DirectCast(f.Controls.Find(If(agree, "mrbIAgree", "mrbIDoNotAgree"), True)(0), RadioButton).Checked = True
                                   User.Click(f, "mbtnContinue")
                                   Return True
                               End Function)
        Try
            Dim setup As New FenriLor.MainForm()
            Dim drive As String = CStr(GetField(GetType(FenriLor.MainForm), setup, "mstrSystemDrive"))
            SetField(GetType(FenriLor.MainForm), setup, "mstrInstallationFilesFolder", mSetup)
            SetField(GetType(FenriLor.MainForm), setup, "mstrDRADEREXFolderName", drive & "\DRADEREX")
            SetField(GetType(FenriLor.MainForm), setup, "mstrZalsaVioFolderName", drive & "\DRADEREX\DRADEREX Client")
            CallMember(GetType(FenriLor.MainForm), setup, "BuildTaskList")
            CallMember(GetType(FenriLor.MainForm), setup, "Install")
            Return (setup, person)
        Finally
            person.Dispose()
            env.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub InstallsTheRunTimeAndTheClientTreeRegistersActiveXMakesShortcutsAndSetsTheAssociations()
        MakeSetupFolder()
        Dim client As String = Path.Combine(mDrive, "DRADEREX", "DRADEREX Client")
        Dim allUsers As String = Path.Combine(mDrive, "Documents and Settings", "All Users")

        Dim run = Install(agree:=True)

        Assert.Equal("Status: The DRADEREX Client was successfully installed.", run.Setup.Controls.Find("msbMain", True)(0).Text)
        Assert.Equal("V91L10", CobolRunTime())
        Assert.Contains(run.Person.Seen, Function(s) s.StartsWith("FileCopyProgressForm: Copying Installation Files"))
        Assert.DoesNotContain(run.Person.Seen, Function(s) s.StartsWith("MessageBox"))
        Assert.Equal("DRADEREX Data/Sample.csv" & vbCrLf & New String("x"c, 70000), File.ReadAllText(Path.Combine(client, "Data", "Sample.csv")))
        Assert.True(File.Exists(Path.Combine(client, "ZalsaVio.exe.config")))
        Assert.Equal({Path.Combine(client, "PivotCubeX.ocx"), Path.Combine(mDrive, "Windows", "System32", "Comdlg32.ocx")}, Registered(Path.Combine(mRoot, "registered")))
        Assert.True(File.Exists(Path.Combine(allUsers, "Desktop", "DRADEREX.lnk")))
        Assert.True(File.Exists(Path.Combine(allUsers, "Start Menu", "Programs", "JalnoRex", "DRADEREX.lnk")))
        AssertAssociatedWith(client)
        Assert.False(Directory.Exists(Path.Combine(client, "SPECIAL")))
        Assert.False(Directory.Exists(mSetup))
    End Sub

    <Fact>
    Public Sub DecliningTheEulaInstallsNothing()
        MakeSetupFolder()

        Dim run = Install(agree:=False)

        Assert.Contains("MessageBoxForm: Installation Failure", run.Person.Seen)
        Assert.True(run.Setup.IsDisposed)
        Assert.False(Directory.Exists(Path.Combine(mDrive, "DRADEREX")))
        Assert.Empty(Registered(Path.Combine(mRoot, "registered")))
        Assert.True(File.Exists(Path.Combine(mSetup, "DRADEREX", "DRADEREX Client", "AMSEULA.TXT")))
    End Sub

End Class

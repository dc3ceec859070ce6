Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Partial Public Class MainForm

    ''' <summary>
    ''' Each value is the task number stored in a TaskListItem, so UpdateTaskStatus can find the
    ''' list entry to mark. BuildTaskList adds entries numbered 3 (COBOL V8 removal), 4 (COBOL V10
    ''' install) and 6 (client install).
    ''' </summary>
    Private Enum InstallationTask As Integer
        IT_REMOVE_COBOL_V6 = 1
        IT_REMOVE_MULTI_THREADED_COBOL_V8 = 3
        IT_INSTALL_MULTI_THREADED_COBOL_V10 = 4
        IT_REMOVE_PRIOR_VERSIONS_OF_DRADEREX_PRODUCTS = 5
        IT_INSTALL_DRADEREX_CLIENT = 6
    End Enum

    ''' <summary>
    ''' One row of the mlstTasks list box. The list box shows ToString, which returns Description,
    ''' and UpdateTaskStatus matches rows by Number.
    ''' </summary>
    Private NotInheritable Class TaskListItem
        Private mstrDescription As String
        ''' <summary>
        ''' Starts at -1, which matches no InstallationTask value, so an item that was never given a
        ''' number is never marked done.
        ''' </summary>
        Private mintNumber As Integer = -1

        Public Property Description() As String
            Get
                Return mstrDescription
            End Get
            Set(ByVal Value As String)
                mstrDescription = Value
            End Set
        End Property
        Public Property Number() As Integer
            Get
                Return mintNumber
            End Get
            Set(ByVal Value As Integer)
                mintNumber = Value
            End Set
        End Property
        'Override the ToString() to simplify binding 
        Public Overrides Function ToString() As String
            Return mstrDescription
        End Function
    End Class

    ''' <summary>
    ''' The installer refuses to run from any other folder. OnLoad upper-cases the folder it
    ''' computes before comparing, so this constant must stay in upper case.
    ''' </summary>
    Private Const RequiredInstallFolder As String = "C:\DRADEREX\AMSSETUP"

    Private mstrSystemDrive As String
    Private mstrWindowsDirectory As String
    Private mstrAllUsersProfile As String
    Private mstrDRADEREXFolderName As String
    Private mstrZalsaVioFolderName As String
    Private mstrInstallationFilesFolder As String
    ''' <summary>
    ''' Set in OnLoad before any registry or uninstaller lookup. It selects the Wow6432Node registry
    ''' view and the "Program Files (x86)" uninstaller path.
    ''' </summary>
    Private mWow64 As Boolean

    ''' <summary>
    ''' These three flags are set only by BuildTaskList and read by Install. They decide which steps
    ''' run, in the same order as the task list.
    ''' </summary>
    Private mblnRemoveFujitsuNetCobolMultiThreadedRuntimeV8 As Boolean
    Private mblnInstallFujitsuNetCobolMultiThreadedRuntimeV10 As Boolean
    Private mblnInstallZalsaVio As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The system drive (e.g. "C:"), the Windows folder and the All Users profile, as Windows
        ' sets them in the environment; without them the XP defaults on drive C are used.
        mstrSystemDrive = Environment.GetEnvironmentVariable("SystemDrive")
        ' Each fallback builds on mstrSystemDrive, so the drive must be settled first. For
        ' example, with SystemRoot unset and SystemDrive "D:", the Windows folder becomes
        ' "D:\Windows".
        If String.IsNullOrWhiteSpace(mstrSystemDrive) Then mstrSystemDrive = "C:"
        mstrWindowsDirectory = Environment.GetEnvironmentVariable("SystemRoot")
        If String.IsNullOrWhiteSpace(mstrWindowsDirectory) Then mstrWindowsDirectory = mstrSystemDrive & "\Windows"
        mstrAllUsersProfile = Environment.GetEnvironmentVariable("ALLUSERSPROFILE")
        If String.IsNullOrWhiteSpace(mstrAllUsersProfile) Then mstrAllUsersProfile = mstrSystemDrive & "\Documents and Settings\All Users"
    End Sub

    'The main entry point for the application.
    <STAThread()> Public Shared Sub Main()
        ' My.Forms.MainForm is the default instance, so the form created here is the one the
        ' handlers and InstallThread work on.
        Application.Run(My.Forms.MainForm)
    End Sub

    Protected Overrides Sub OnLoad( _
    ByVal e As System.EventArgs)

        ' Call the base class event handler
        MyBase.OnLoad(e)
        ' The checks run in a fixed order: admin rights, then OS version, then the 64-bit flag,
        ' then paths, then the install-folder check, then the task list. Any exception shows one
        ' dialog and disables the Install button, but the form stays open.
        Try
            If Not IsRunningAsAdmin() Then
                MsgBox("The DRADEREX Client installer must run as an administrator.")
                ' The form is hidden before Close so that it does not flash up after the message
                ' box.
                Me.Visible = False
                Me.Close()
                Exit Sub
            End If

            If Not OSIsWinXpOrLater() Then
                Throw New Exception("You must be running Windows XP or a later version of the operating system.")
            End If

            ' Must run before BuildTaskList, because the registry checks inside it read mWow64 to
            ' pick the key.
            If SixtyFourBit.IsWow64() Then mWow64 = True

            mstrDRADEREXFolderName = mstrSystemDrive & "\DRADEREX"
            mstrZalsaVioFolderName = mstrSystemDrive & "\DRADEREX\DRADEREX Client"

            mstrInstallationFilesFolder = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.CodeBase).ToUpper
            ' Removing the six characters of "FILE:\" leaves "C:\DRADEREX\AMSSETUP", which
            ' compares equal to RequiredInstallFolder.
            If mstrInstallationFilesFolder.StartsWith("FILE:\") Then mstrInstallationFilesFolder = mstrInstallationFilesFolder.Substring(6)
            If mstrInstallationFilesFolder <> RequiredInstallFolder Then
                Throw New Exception("This installer must be run from C:\DRADEREX\AMSSETUP")
            End If

            UpdateStatus("Building task list...")
            BuildTaskList()

            Dim strArgs() As String = Environment.GetCommandLineArgs
            If strArgs.Length > 1 Then
                ' The match is exact and case-sensitive, so only "/C" as the first argument starts
                ' installation without a click. The thread it starts hands the work straight back
                ' to the UI thread; see InstallThread.
                If strArgs(1).Equals("/C") Then
                    Dim objThread As New Threading.Thread(AddressOf InstallThread)
                    objThread.Start()
                End If
            End If

        Catch x As Exception
            MessageBoxToVB6MsgBox.Show( _
             x.Message, _
             "DRADEREX Client Setup Error", _
             MessageBoxButtons.OK, _
             MessageBoxIcon.Exclamation, _
             MessageBoxDefaultButton.Button1)
            mbtnInstall.Enabled = False
        End Try

        BringToFront()
    End Sub

    ''' <summary>
    ''' Platform and version decide the result. Version 5.1 (XP) and anything 6.x or later pass. 5.0
    ''' fails on the minor check, and any non-NT platform fails at once.
    ''' </summary>
    Private Function OSIsWinXpOrLater() As Boolean
        Dim OS As OperatingSystem = Environment.OSVersion()

        With OS
            If .Platform <> PlatformID.Win32NT Then
                Return False
            ElseIf .Version.Major < 5 Then
                Return False
            ElseIf (.Version.Major = 5 AndAlso .Version.Minor < 1) Then
                Return False
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' Runs the uninstaller from GetFujitsuUninstallString by splitting it into an executable and
    ''' its arguments. Any failure is shown to the user and swallowed, so Install learns the outcome
    ''' only by checking the registry again.
    ''' </summary>
    Private Sub UninstallFujitsuCobolRuntimeV8()
        Dim objProcess As Process = Nothing
        Dim strParameters As String
        Dim strApplication As String
        Dim strUninstallString As String
        Dim intApplicationEndPosition As Integer

        Try
            msbMain.Text = "Removing Fujitsu Cobol V8 runtime...please wait..."

            strUninstallString = GetFujitsuUninstallString()

            If strUninstallString Is Nothing Then
                Throw New Exception("Could not find uninstall string in registry.")
            End If
            ' The search for "DRIVER.EXE" also matches the tail of "IDRIVER.EXE". The executable
            ' part therefore runs up to and including ".EXE", whatever precedes the file name.
            intApplicationEndPosition = strUninstallString.ToUpper.IndexOf("DRIVER.EXE")
            If intApplicationEndPosition < 0 Then
                Throw New Exception("Failed to parse uninstall string")
            End If

            ' For example, with "...\INTEL 32\IDRIVER.EXE /M{...}", the end index lands just after
            ' ".EXE". The application becomes the whole path, and the parameters, after LTrim,
            ' become "/M{...}".
            intApplicationEndPosition = intApplicationEndPosition + "DRIVER.EXE".Length
            strApplication = strUninstallString.ToUpper.Substring(0, intApplicationEndPosition)
            strParameters = LTrim(strUninstallString.ToUpper.Substring(intApplicationEndPosition))

            ' Both the path and the arguments are passed in upper case, because the split was done
            ' on the upper-cased string.
            objProcess = Utils.StartProcess(strApplication, strParameters, False, True, True, ProcessWindowStyle.Maximized, False, True)

            Exit Sub
        Catch x As Exception
            MessageBoxToVB6MsgBox.Show( _
             x.Message, _
             "Application Startup Error", _
             MessageBoxButtons.OK, _
             MessageBoxIcon.Exclamation, _
             MessageBoxDefaultButton.Button1)
            Exit Sub
        Finally
            If objProcess IsNot Nothing Then
                objProcess.Close()
                objProcess.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns one of two fixed command lines, chosen only by mWow64. It never reads the registry,
    ''' and the two strings differ only in the Program Files folder.
    ''' </summary>
    Private Function GetFujitsuUninstallString() As String
        Dim strUninstallString As String = ""

        Try
            If mWow64 Then
                strUninstallString = "C:\Program Files (x86)\Common Files\InstallShield\Driver\1050\Intel 32\IDriver.exe /M{ED668272-E255-4CA9-8E0C-9DD6CF990416}"
            Else
                strUninstallString = "C:\Program Files\Common Files\InstallShield\Driver\1050\Intel 32\IDriver.exe /M{ED668272-E255-4CA9-8E0C-9DD6CF990416}"
            End If
        Catch x As Exception

        End Try

        Return strUninstallString
    End Function

    ''' <summary>
    ''' Runs the bundled setup program from the installation files folder with no arguments. Any
    ''' failure is rethrown with a prefix, so Install stops there instead of continuing.
    ''' </summary>
    Private Sub InstallFujitsuNetCobolMultiThreadedRuntimeV10()
        Dim objProcess As Process = Nothing
        Dim strParameters As String
        Dim strApplication As String

        Try
            msbMain.Text = "Installing the Fujitsu Net Cobol V10 (MT) runtime...please wait..."

            strApplication = mstrInstallationFilesFolder & "\FujitsuNetCobolSVR101\FujitsuNetCobolSVR101.exe"
            strParameters = String.Empty
            objProcess = Utils.StartProcess(strApplication, strParameters, False, True, True, ProcessWindowStyle.Maximized, False, True)

            Exit Sub
        Catch x As Exception
            Throw New Exception("Failed to install Fujitsu NetCobol V10 (MT) runtime.  " & x.Message)
        Finally
            If objProcess IsNot Nothing Then
                objProcess.Close()
                objProcess.Dispose()
            End If
        End Try
    End Sub

    Private Function FujitsuNetCobolRuntimeV8Installed() As Boolean
        ' Both wrappers pass an exact version string. The check succeeds only when the registry
        ' value equals it character for character.
        Return FujitsuNetCobolRuntimeInstalled("V80L10", "Checking for the Fujitsu Net Cobol V8 runtime...please wait...")
    End Function

    Private Function FujitsuNetCobolRuntimeV10Installed() As Boolean
        Return FujitsuNetCobolRuntimeInstalled("V91L10", "Checking for the Fujitsu Net Cobol V10 runtime...please wait...")
    End Function

    ''' <summary>
    ''' Reads RTS_CurrentVersion from the COBOL key in the 32-bit registry view. A missing key or
    ''' value, any mismatch, or any exception all return False. The key is always closed in Finally.
    ''' </summary>
    Private Function FujitsuNetCobolRuntimeInstalled(ByVal strVersion As String, ByVal strStatus As String) As Boolean
        Dim blnIsInstalled As Boolean = False
        Dim strRuntimeVersion As String
        Dim registry_key As RegistryKey = Nothing

        Try
            msbMain.Text = strStatus

            If mWow64 Then
                registry_key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\Fujitsu\Cobol")
            Else
                registry_key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Fujitsu\Cobol")
            End If

            If Not registry_key Is Nothing Then
                ' GetValue returns Nothing when the value is absent. Nothing never equals a
                ' non-empty strVersion, so the result stays False.
                strRuntimeVersion = CType(registry_key.GetValue("RTS_CurrentVersion"), String)
                If strRuntimeVersion = strVersion Then
                    blnIsInstalled = True
                End If
            End If
        Catch x As Exception

        Finally
            If Not registry_key Is Nothing Then
                registry_key.Close()
            End If
        End Try

        Return blnIsInstalled
    End Function

    ''' <summary>
    ''' Counts only files directly in the client folder; subfolders alone do not make an
    ''' installation. A missing folder, an empty folder and any read error all give False.
    ''' </summary>
    Private Function ZalsaVioInstallationExists() As Boolean
        If Not IO.Directory.Exists(mstrZalsaVioFolderName) Then
            Return False
        End If

        Try
            Dim dir_info As New IO.DirectoryInfo(mstrZalsaVioFolderName)
            Dim files() As IO.FileInfo = dir_info.GetFiles
            If IsNothing(files) Then
                Return False
            ElseIf files.Length = 0 Then
                Return False
            End If
        Catch x As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Refreshes the client folder in a fixed order: unregister old controls, then clear
    ''' attributes, then delete the old files, then create the folders and set access, then copy.
    ''' After that it clears attributes again, registers controls, places shortcuts, runs the fix-up
    ''' script and drops SPECIAL. Later steps read files that earlier steps place, so the order
    ''' matters.
    ''' </summary>
    Private Sub InstallZalsaVio()
        Dim intAttributes As Integer
        Dim strFolder As String
        Dim strSetupErrorFilepath As String
        Dim strFilepath As String

        Try
            '----------------------------------------------------------------------------------------
            UpdateStatus("Unregistering ActiveX objects...")
            ' Runs while the old DLL and OCX files still exist, because unregistering needs the
            ' files that are about to be deleted.
            UnregisterActiveX()

            '----------------------------------------------------------------------------------------
            UpdateStatus("Resetting file attributes in DRADEREX Client folder...")
            ' Clears hidden and read-only flags first, so the File.Delete calls below do not fail
            ' on protected files.
            ResetFileAttributes(mstrZalsaVioFolderName)

            '----------------------------------------------------------------------------------------
            UpdateStatus("Removing existing DRADEREX Client installation...")
            Try
                If IO.Directory.Exists(mstrZalsaVioFolderName) Then
                    ' Deletes every file in every subfolder except files named AMSDEFAULT.AMSESF,
                    ' which survive the reinstall. Other subfolders remain as empty folders, apart
                    ' from the two removed next.
                    For Each strFilepath In My.Computer.FileSystem.GetFiles(mstrZalsaVioFolderName, FileIO.SearchOption.SearchAllSubDirectories, _
                                                        "*.*")
                        If Not strFilepath.ToUpper.EndsWith("\AMSDEFAULT.AMSESF") Then
                            IO.File.Delete(strFilepath)
                        End If
                    Next

                    strFolder = mstrZalsaVioFolderName & "\UnSentLogs"
                    If IO.Directory.Exists(strFolder) Then
                        IO.Directory.Delete(strFolder, True)
                    End If

                    strFolder = mstrZalsaVioFolderName & "\Updates"
                    If IO.Directory.Exists(strFolder) Then
                        IO.Directory.Delete(strFolder, True)
                    End If
                End If
            Catch x As Exception
                ' A removal error is only shown. The install carries on and copies over whatever
                ' is left.
                MsgBox(x.Message)
            End Try

            '----------------------------------------------------------------------------------------
            UpdateStatus("Creating DRADEREX and DRADEREX Client folders as needed...")
            If Not IO.Directory.Exists(mstrDRADEREXFolderName) Then
                IO.Directory.CreateDirectory(mstrDRADEREXFolderName)
            End If
            If Not IO.Directory.Exists(mstrZalsaVioFolderName) Then
                IO.Directory.CreateDirectory(mstrZalsaVioFolderName)
            End If

            '----------------------------------------------------------------------------------------
            UpdateStatus("Setting security on the DRADEREX Client folder...")

            ' The access mask is passed unchanged to FileSecurity.AddAccessRights for the
            ' "Everyone" account.
            intAttributes = &H1301BF

            ' A False result only brings up a message; the copy still goes ahead.
            If Not FileSecurity.AddAccessRights(mstrZalsaVioFolderName, "Everyone", intAttributes) Then
                MessageBoxToVB6MsgBox.Show( _
                 "AddAccessRights() failed.", _
                 "AddAccessRights", _
                 MessageBoxButtons.OK, _
                 MessageBoxIcon.Information, _
                 MessageBoxDefaultButton.Button1)
            End If

            '----------------------------------------------------------------------------------------
            UpdateStatus("Copying installation files...")
            ' Copies the whole "DRADEREX\DRADEREX Client" tree from the installation files into
            ' the client folder, including the SPECIAL subfolder that the next steps consume.
            CopyInstallationTree()

            '----------------------------------------------------------------------------------------
            System.Windows.Forms.Application.DoEvents()
            UpdateStatus("Resetting file attributes in DRADEREX Client folder...")
            ' Copied files can carry the read-only or hidden flags from the setup media. These are
            ' cleared before the moves and overwrites that follow.
            ResetFileAttributes(mstrZalsaVioFolderName)

            UpdateStatus("Registering ActiveX objects...")
            ' Moves controls out of SPECIAL\ACTIVEX and registers them, so it must run after the
            ' copy and before SPECIAL is deleted.
            RegisterActiveX()

            '----------------------------------------------------------------------------------------
            UpdateStatus("Installing desktop shortcut...")
            InstallDesktopShortcut()

            '----------------------------------------------------------------------------------------
            UpdateStatus("Installing start menu shortcut...")
            InstallStartMenuShortcut()

            '----------------------------------------------------------------------------------------
            strSetupErrorFilepath = mstrZalsaVioFolderName & "\FixZalsaVioInstallation.cmd"
            If IO.File.Exists(strSetupErrorFilepath) Then
                UpdateStatus("Creating file associations...")
                ' The path is quoted because "DRADEREX Client" contains a space. With Wait set to
                ' True and a timeout of -1, Shell blocks until cmd exits, so the script runs only
                ' when present and fully finishes first.
                Shell("cmd /c """ & strSetupErrorFilepath & """", AppWinStyle.MinimizedNoFocus, True, -1)
                System.Threading.Thread.Sleep(2000)
            End If

            UpdateStatus("Deleting installation SPECIAL folder...")
            Try
                ' SPECIAL is removed only after the controls and shortcuts have been moved out of
                ' it. A failure here is ignored.
                IO.Directory.Delete(mstrZalsaVioFolderName & "\SPECIAL", True)
            Catch ex As Exception

            End Try

        Catch
            ' Any error goes to Install unchanged, so the setup files below are deleted only after
            ' a complete install.
            Throw
        End Try

        UpdateStatus("Deleting temporary setup files...")
        DeleteFilesFromFolder(mstrInstallationFilesFolder)

        mbtnInstall.Text = "Done"
        UpdateStatus("The DRADEREX Client is now installed.")
    End Sub

    ''' <summary>
    ''' Deletes files bottom-up and then each folder. Each failed delete is ignored, so any file
    ''' that cannot be removed just leaves its folder, and every parent folder, in place.
    ''' </summary>
    Private Sub DeleteFilesFromFolder(ByVal Folder As String)
        If Not IO.Directory.Exists(Folder) Then Exit Sub

        Dim strFile As String
        For Each strFile In IO.Directory.GetFiles(Folder)

            Try
                IO.File.Delete(strFile)
            Catch e As Exception

            End Try

        Next strFile

        Dim strSubfolder As String
        For Each strSubfolder In IO.Directory.GetDirectories(Folder)

            DeleteFilesFromFolder(strSubfolder)

        Next strSubfolder

        Try
            IO.Directory.Delete(Folder)
        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Places each .lnk from SPECIAL\SHORTCUTS\DESKTOP on the All Users desktop. An existing
    ''' shortcut has its read-only flag cleared and is overwritten by a copy. A new one is moved, so
    ''' the source leaves SPECIAL.
    ''' </summary>
    Private Sub InstallDesktopShortcut()
        Dim dir_info_portable As IO.DirectoryInfo
        Dim dir_info_shortcuts As IO.DirectoryInfo

        dir_info_shortcuts = New IO.DirectoryInfo(mstrZalsaVioFolderName & "\SPECIAL\SHORTCUTS\DESKTOP")

        ' The profile folder and its Desktop subfolder are each opened or created, so the copy
        ' target exists before the loop.
        If IO.Directory.Exists(mstrAllUsersProfile) Then
            dir_info_portable = New IO.DirectoryInfo(mstrAllUsersProfile)
        Else
            dir_info_portable = IO.Directory.CreateDirectory(mstrAllUsersProfile)
        End If
        If IsNothing(dir_info_portable) Then
            Throw New Exception("Can't create/open directory: " & mstrAllUsersProfile)
        End If

        If IO.Directory.Exists(dir_info_portable.FullName & "\Desktop") Then
            dir_info_portable = New IO.DirectoryInfo(dir_info_portable.FullName & "\Desktop")
        Else
            dir_info_portable = IO.Directory.CreateDirectory(dir_info_portable.FullName & "\Desktop")
        End If
        If IsNothing(dir_info_portable) Then
            Throw New Exception("Can't create/open directory: " & dir_info_portable.FullName & "\Desktop")
        End If

        Dim files() As IO.FileInfo = dir_info_shortcuts.GetFiles("*.lnk")
        Dim strTargetFolder As String = mstrAllUsersProfile & "\Desktop"
        Dim file_info As IO.FileInfo
        Dim strTargetPathFilename As String
        Dim lngAttributes As IO.FileAttributes

        For Each file_info In files
            strTargetPathFilename = strTargetFolder & "\" & file_info.Name
            If IO.File.Exists(strTargetPathFilename) Then
                lngAttributes = IO.File.GetAttributes(strTargetPathFilename)
                ' Masks out only the read-only bit and keeps every other attribute, so File.Copy
                ' with overwrite can replace the file.
                lngAttributes = lngAttributes And Not IO.FileAttributes.ReadOnly
                IO.File.SetAttributes(strTargetPathFilename, lngAttributes)
                IO.File.Copy(file_info.FullName, strTargetPathFilename, True)
            Else
                IO.File.Move(file_info.FullName, strTargetPathFilename)
            End If
        Next file_info
    End Sub

    ''' <summary>
    ''' Works like InstallDesktopShortcut, but with SPECIAL\SHORTCUTS\STARTMENU. Shortcuts go into a
    ''' "JalnoRex" folder under Start Menu\Programs.
    ''' </summary>
    Private Sub InstallStartMenuShortcut()
        Dim dir_info_portable As IO.DirectoryInfo
        Dim dir_info_target_folder As IO.DirectoryInfo
        Dim dir_info_shortcuts As IO.DirectoryInfo

        dir_info_shortcuts = New IO.DirectoryInfo(mstrZalsaVioFolderName & "\SPECIAL\SHORTCUTS\STARTMENU")
        Dim files() As IO.FileInfo = dir_info_shortcuts.GetFiles("*.lnk")

        ' This chain builds the folders under the system drive's "Documents and Settings\All
        ' Users", while the shortcuts themselves go under mstrAllUsersProfile.
        If IO.Directory.Exists(mstrSystemDrive & "\Documents and Settings\All Users") Then
            dir_info_portable = New IO.DirectoryInfo(mstrSystemDrive & "\Documents and Settings\All Users")
        Else
            dir_info_portable = IO.Directory.CreateDirectory(mstrSystemDrive & "\Documents and Settings\All Users")
        End If
        If IsNothing(dir_info_portable) Then
            Throw New Exception("Can't create/open directory: " & mstrSystemDrive & "\Documents and Settings\All Users")
        End If

        If IO.Directory.Exists(dir_info_portable.FullName & "\Start Menu") Then
            dir_info_portable = New IO.DirectoryInfo(dir_info_portable.FullName & "\Start Menu")
        Else
            dir_info_portable = IO.Directory.CreateDirectory(dir_info_portable.FullName & "\Start Menu")
        End If
        If IsNothing(dir_info_portable) Then
            Throw New Exception("Can't create/open directory: " & dir_info_portable.FullName & "\Start Menu")
        End If

        If IO.Directory.Exists(dir_info_portable.FullName & "\Programs") Then
            dir_info_portable = New IO.DirectoryInfo(dir_info_portable.FullName & "\Programs")
        Else
            dir_info_portable = IO.Directory.CreateDirectory(dir_info_portable.FullName & "\Programs")
        End If
        If IsNothing(dir_info_portable) Then
            Throw New Exception("Can't create/open directory: " & dir_info_portable.FullName & "\Programs")
        End If

        Dim strTargetFolder As String = mstrAllUsersProfile & "\Start Menu\Programs"

        Dim strShortcutFolder As String = strTargetFolder & "\JalnoRex"
        ' CreateDirectory is called only when needed, so an existing shortcut folder and its
        ' contents stay in place.
        If Not IO.Directory.Exists(strShortcutFolder) Then
            dir_info_target_folder = IO.Directory.CreateDirectory(strShortcutFolder)
        End If

        Dim file_info As IO.FileInfo
        Dim strTargetPathFilename As String
        Dim lngAttributes As IO.FileAttributes

        For Each file_info In files
            strTargetPathFilename = strShortcutFolder & "\" & file_info.Name
            If IO.File.Exists(strTargetPathFilename) Then
                lngAttributes = IO.File.GetAttributes(strTargetPathFilename)
                lngAttributes = lngAttributes And Not IO.FileAttributes.ReadOnly
                IO.File.SetAttributes(strTargetPathFilename, lngAttributes)
                IO.File.Copy(file_info.FullName, strTargetPathFilename, True)
            Else
                IO.File.Move(file_info.FullName, strTargetPathFilename)
            End If
        Next file_info
    End Sub

    ''' <summary>
    ''' Runs attrib recursively to clear hidden and read-only flags. For the client folder the
    ''' command is: attrib -h -r "C:\DRADEREX\DRADEREX Client\*.*" /S.
    ''' </summary>
    Private Sub ResetFileAttributes(ByVal strFolderPath As String)
        Dim objProcess As Process
        objProcess = Utils.StartProcess("attrib", " -h -r """ & strFolderPath & "\*.*"" /S", True, True, False, ProcessWindowStyle.Hidden, False, True)
        If objProcess IsNot Nothing Then objProcess.Dispose()
    End Sub

    ''' <summary>
    ''' Shows a progress form owned by this window while FileCopy copies the setup tree into the
    ''' client folder. The form is hidden and disposed in Finally, even if the copy throws.
    ''' </summary>
    Private Sub CopyInstallationTree()
        ' Copy install tree
        Dim dir_info_setup As IO.DirectoryInfo
        Dim dir_info_client As IO.DirectoryInfo
        Dim objCopy As FileCopy = Nothing

        Try
            dir_info_setup = New IO.DirectoryInfo(mstrInstallationFilesFolder & "\DRADEREX\DRADEREX Client")
            dir_info_client = New IO.DirectoryInfo(mstrZalsaVioFolderName)
            objCopy = New FileCopy
            objCopy.mfrmFileCopyProgress = New FileCopyProgressForm
            With objCopy.mfrmFileCopyProgress
                .Owner = Me
                .Show()
            End With
            objCopy.CopyDirectory(dir_info_setup, dir_info_client)

        Finally
            If Not IsNothing(objCopy.mfrmFileCopyProgress) Then
                With objCopy.mfrmFileCopyProgress
                    .Hide()
                    .Dispose()
                End With
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles two groups of controls. Files in SPECIAL\ACTIVEX\APPLICATION are moved into the
    ''' client folder root and registered there. Files in SPECIAL\ACTIVEX\SYSTEM32 are moved into
    ''' the Windows System32 folder and registered from there. Errors are not ignored during
    ''' registration.
    ''' </summary>
    Private Sub RegisterActiveX()
        Dim activex_list As String()
        Dim intIndex As Integer
        Dim intElements As Integer
        Dim file_info As IO.FileInfo
        Dim fsi_array As IO.FileSystemInfo()
        Dim dir_info_client As IO.DirectoryInfo
        Dim dir_info_activex_system32 As IO.DirectoryInfo
        Dim objReg As ActiveXRegistration
        Dim strSourcePathFilename As String
        Dim strTargetPathFilename As String

        Const FAILED_TO_MOVE_ACTIVEX_FILES As String = _
        "Internal DRADEREX Setup Configuration Error"

        dir_info_client = New IO.DirectoryInfo(mstrZalsaVioFolderName & "\SPECIAL\ACTIVEX\APPLICATION")
        dir_info_activex_system32 = New IO.DirectoryInfo(mstrZalsaVioFolderName & "\SPECIAL\ACTIVEX\SYSTEM32")

        objReg = New ActiveXRegistration
        With objReg
            .Registration = ActiveXRegistration.RegistrationType.Register
            .IgnoreError = False

            fsi_array = dir_info_client.GetFiles
            ' The array is sized to the file count. With no files, ReDim to -1 gives an empty
            ' array, and an empty list is registered.
            ReDim activex_list(fsi_array.Length - 1)
            For intIndex = 0 To fsi_array.Length - 1
                file_info = CType(fsi_array(intIndex), IO.FileInfo)
                strSourcePathFilename = file_info.FullName
                strTargetPathFilename = mstrZalsaVioFolderName & "\" & file_info.Name
                Try
                    IO.File.Move(strSourcePathFilename, strTargetPathFilename)
                Catch ex As Exception
                    MessageBoxToVB6MsgBox.Show( _
                     "Can't move ActiveX file: " & file_info.Name & ".  " & ex.Message, _
                     FAILED_TO_MOVE_ACTIVEX_FILES, _
                     MessageBoxButtons.OK, _
                     MessageBoxIcon.Exclamation, _
                     MessageBoxDefaultButton.Button1)
                    ' A failed move is shown and then rethrown. That ends InstallZalsaVio and the
                    ' whole installation.
                    Throw ex
                End Try
                activex_list(intIndex) = strTargetPathFilename
            Next intIndex
            .RegisterActiveX(activex_list)

            fsi_array = dir_info_activex_system32.GetFiles
            ReDim activex_list(fsi_array.Length - 1)
            intElements = 0
            For intIndex = 0 To fsi_array.Length - 1
                file_info = CType(fsi_array(intIndex), IO.FileInfo)
                strTargetPathFilename = mstrWindowsDirectory & "\System32\" & file_info.Name
                ' A DLL already in System32 is left as it is, not replaced. Its System32 path is
                ' still added, so it is registered again.
                If Not IO.File.Exists(strTargetPathFilename) Then
                    strSourcePathFilename = file_info.FullName
                    IO.File.Move(strSourcePathFilename, strTargetPathFilename)
                End If
                activex_list(intElements) = strTargetPathFilename
                intElements += 1
            Next intIndex
            ' intElements counts every file, so it always equals fsi_array.Length. With zero
            ' files, registration is skipped instead of passing an empty array.
            If intElements > 0 Then
                ReDim Preserve activex_list(intElements - 1)
                .RegisterActiveX(activex_list)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Unregisters every .dll and .ocx directly in the client folder, ignoring errors. It does
    ''' nothing if the folder does not exist, as on a first install.
    ''' </summary>
    Private Sub UnregisterActiveX()
        Dim fsi_array As IO.FileSystemInfo()
        Dim dir_info_client As IO.DirectoryInfo
        Dim objReg As ActiveXRegistration

        ' Since the RegistrationType.Register was never originally done, ignore errors.
        If Not IO.Directory.Exists(mstrZalsaVioFolderName) Then Exit Sub

        dir_info_client = New IO.DirectoryInfo(mstrZalsaVioFolderName)

        objReg = New ActiveXRegistration
        With objReg
            .Registration = ActiveXRegistration.RegistrationType.Unregister
            .IgnoreError = True

            fsi_array = dir_info_client.GetFileSystemInfos("*.dll")
            .RegisterActiveX(fsi_array)

            fsi_array = dir_info_client.GetFileSystemInfos("*.ocx")
            .RegisterActiveX(fsi_array)
        End With
    End Sub

    ''' <summary>
    ''' Fills the task list and sets the three Install flags. The V8 runtime is removed only if
    ''' present, V10 is installed only if absent, and the client is always installed. Any failure
    ''' disables the Install button, and the status always ends at "Ready".
    ''' </summary>
    Private Sub BuildTaskList()

        Try
            UpdateStatus("Checking for V8 of Fujitsu Cobol run-time...")
            If FujitsuNetCobolRuntimeV8Installed() Then
                mblnRemoveFujitsuNetCobolMultiThreadedRuntimeV8 = True
                AddTask("Remove V8 of Fujitsu Cobol run-time", InstallationTask.IT_REMOVE_MULTI_THREADED_COBOL_V8)
            End If

            UpdateStatus("Checking for V10 of Fujitsu Cobol run-time...")
            If Not FujitsuNetCobolRuntimeV10Installed() Then
                mblnInstallFujitsuNetCobolMultiThreadedRuntimeV10 = True
                AddTask("Install V10 of Fujitsu Cobol run-time", InstallationTask.IT_INSTALL_MULTI_THREADED_COBOL_V10)
            End If

            mblnInstallZalsaVio = True
            AddTask("Install DRADEREX Client", InstallationTask.IT_INSTALL_DRADEREX_CLIENT)

        Catch x As Exception
            MessageBoxToVB6MsgBox.Show( _
             "Failed to build task list.", _
             "Installation Failure", _
             MessageBoxButtons.OK, _
             MessageBoxIcon.Exclamation, _
             MessageBoxDefaultButton.Button1)
            mbtnInstall.Enabled = False
        Finally
            UpdateStatus("Ready")
        End Try
    End Sub

    <DllImport("kernel32.dll")> _
    Public Shared Function GetCurrentProcess() As IntPtr
    End Function
    <DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' TOKEN_QUERY is the token access right needed to read token information; it is opened only to
    ''' query the elevation type.
    ''' </summary>
    Private Const TOKEN_QUERY As UInt32 = 8UI
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Public Shared Function OpenProcessToken(ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As UInteger, ByRef TokenHandle As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' The values 1 to 3 follow the Windows elevation types, so the integer read back from
    ''' GetTokenInformation maps onto them directly.
    ''' </summary>
    Private Enum TOKEN_ELEVATION_TYPE
        TokenElevationTypeDefault = 1
        TokenElevationTypeFull
        TokenElevationTypeLimited
    End Enum
    ''' <summary>
    ''' The members are numbered upward from 1, so TokenElevationType is 18, the class index passed
    ''' to GetTokenInformation.
    ''' </summary>
    Private Enum TOKEN_INFO_CLASS
        TokenUser = 1
        TokenGroups
        TokenPrivileges
        TokenOwner
        TokenPrimaryGroup
        TokenDefaultDacl
        TokenSource
        TokenType
        TokenImpersonationLevel
        TokenStatistics
        TokenRestrictedSids
        TokenSessionId
        TokenGroupsAndPrivileges
        TokenSessionReference
        TokenSandBoxInert
        TokenAuditPolicy
        TokenOrigin
        TokenElevationType
        TokenLinkedToken
        TokenElevation
        TokenHasRestrictions
        TokenAccessInformation
        TokenVirtualizationAllowed
        TokenVirtualizationEnabled
        TokenIntegrityLevel
        TokenUIAccess
        TokenMandatoryPolicy
        TokenLogonSid
        MaxTokenInfoClass
    End Enum
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Private Shared Function GetTokenInformation(ByVal TokenHandle As IntPtr, ByVal TokenInformationClass As TOKEN_INFO_CLASS, _
    ByVal TokenInformation As IntPtr, ByVal TokenInformationLength As Integer, ByRef ReturnLength As UInteger) As Boolean
    End Function
    ''' <summary>
    ''' The elevation type comes back as a 4-byte value, so a 4-byte unmanaged buffer is enough.
    ''' </summary>
    Private Const INT_SIZE As Integer = 4

    ''' <summary>
    ''' Loads the Windows identity into My.User when it is not yet authenticated. It then checks
    ''' membership of the built-in Administrators role for the token the process is running with.
    ''' </summary>
    Public Function IsRunningAsAdmin() As Boolean
        If Not My.User.IsAuthenticated Then My.User.InitializeWithWindowsUser()
        Return My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' On versions above 5 it reads the process token's elevation type. Limited and Full both count
    ''' as able to elevate. Default, or any exception, gives False, and so do versions 5 and below
    ''' unless the process is already an administrator.
    ''' </summary>
    Public Function CanElevateToAdmin() As Boolean
        If IsRunningAsAdmin() Then
            Return True
        End If

        If Environment.OSVersion.Version.Major > 5 Then
            Try
                Dim token_type As TOKEN_ELEVATION_TYPE
                Dim is_elevated As Boolean

                ' The buffer is allocated before the token calls and freed right after the value
                ' is read, so it does not outlive this block.
                Dim ptr_elevated As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(INT_SIZE)
                Dim ret_length As UInt32
                Dim access_handle As IntPtr

                OpenProcessToken(GetCurrentProcess, TOKEN_QUERY, access_handle)
                GetTokenInformation(access_handle, TOKEN_INFO_CLASS.TokenElevationType, ptr_elevated, INT_SIZE, ret_length)
                If access_handle <> IntPtr.Zero Then CloseHandle(access_handle)
                token_type = CType(Runtime.InteropServices.Marshal.ReadInt32(ptr_elevated), TOKEN_ELEVATION_TYPE)
                ' FREE RAM!
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptr_elevated)

                Select Case token_type
                    Case TOKEN_ELEVATION_TYPE.TokenElevationTypeLimited
                        is_elevated = True
                    Case TOKEN_ELEVATION_TYPE.TokenElevationTypeFull
                        is_elevated = True
                    Case Else
                        is_elevated = False
                End Select

                Return is_elevated
            Catch ex As Exception
                Return False
            End Try
        End If

        Return False
    End Function

    Public Function RunningStandardButCanElevate() As Boolean
        ' True only for a process that is not an administrator now but whose token type is Limited
        ' or Full.
        Return CanElevateToAdmin() And Not IsRunningAsAdmin()
    End Function

    ''' <summary>
    ''' The ListBox keeps the object itself and shows its ToString, which is the description. The
    ''' number is kept for UpdateTaskStatus.
    ''' </summary>
    Private Sub AddTask( _
     ByVal strDescription As String, _
     ByVal intTaskNumber As Integer)

        Dim task_item As New TaskListItem
        With task_item
            .Description = strDescription
            .Number = intTaskNumber
        End With
        With mlstTasks
            .Items.Add(task_item)
        End With
    End Sub

    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function SendMessageTimeout( _
    ByVal windowHandle As IntPtr, _
    ByVal Msg As Integer, _
    ByVal wParam As IntPtr, _
    ByVal lParam As IntPtr, _
    ByVal flags As SendMessageTimeoutFlags, _
    ByVal timeout As Integer, _
    ByRef result As IntPtr _
    ) As IntPtr
    End Function
    ''' <summary>
    ''' 0xFFFF is the broadcast handle, so the message below goes to every top-level window.
    ''' </summary>
    Private HWND_BROADCAST As IntPtr = New IntPtr(&HFFFF)
    Private Enum SendMessageTimeoutFlags
        SMTO_NORMAL = &H0
        SMTO_BLOCK = &H1
        SMTO_ABORTIFHUNG = &H2
        SMTO_NOTIMEOUTIFNOTHUNG = &H8
    End Enum
    ''' <summary>
    ''' WM_SETTINGCHANGE with the text "Environment" tells top-level windows to reload environment
    ''' variables from the registry.
    ''' </summary>
    Public Const WM_SETTINGCHANGE As Integer = &H1A

    Private Declare Function AddFontResource Lib "gdi32" Alias "AddFontResourceA" (ByVal lpFileName As String) As Integer
    Private Declare Function RemoveFontResource Lib "gdi32" Alias "RemoveFontResourceA" (ByVal lpFileName As String) As Boolean

    ''' <summary>
    ''' Appends "...Done" to the first row whose Number matches and whose text does not already end
    ''' that way. For example, "Install DRADEREX Client" becomes "Install DRADEREX Client...Done". A
    ''' second call for the same number finds nothing to change.
    ''' </summary>
    Private Sub UpdateTaskStatus(ByVal lngTaskNumber As Int64)
        Dim tasklist_enumerator As IEnumerator = Nothing
        Dim task_item As TaskListItem
        Dim strDescription As String
        Dim item_array As TaskListItem()
        Dim objItem As Object
        Dim intIndex As Integer
        Dim blnModified As Boolean = False
        Try
            tasklist_enumerator = mlstTasks.Items.GetEnumerator
            While tasklist_enumerator.MoveNext
                objItem = tasklist_enumerator.Current
                task_item = CType(objItem, TaskListItem)
                If task_item.Number = lngTaskNumber Then
                    strDescription = task_item.Description
                    If strDescription.Length < 7 Or _
                    Not strDescription.Substring(strDescription.Length - 7).Equals("...Done") Then
                        strDescription = strDescription & "...Done"
                        task_item.Description = strDescription
                        blnModified = True
                        Exit While
                    End If
                End If
            End While
        Finally
            ' The enumerator is released only if it supports IDisposable, whether or not the loop
            ' finished.
            If TypeOf tasklist_enumerator Is IDisposable Then
                CType(tasklist_enumerator, IDisposable).Dispose()
            End If
        End Try

        ' For idiosyncratic reasons, individually modifying a TaskListItem within a List
        ' has no effect unless the List is completely cleared and repopulated.
        If blnModified Then
            With mlstTasks.Items
                ReDim item_array(.Count - 1)
                For intIndex = 0 To .Count - 1
                    item_array(intIndex) = CType(.Item(intIndex), TaskListItem)
                Next intIndex
                .Clear()
                .AddRange(item_array)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Each status passes through here with the "Status: " prefix. Methods that set msbMain.Text
    ''' directly show their text without it.
    ''' </summary>
    Private Sub UpdateStatus(ByVal strStatus As String)
        msbMain.Text = "Status: " & strStatus
    End Sub

    ''' <summary>
    ''' When started from OnLoad's "/C" thread, the call marshals itself back onto the UI thread
    ''' through Invoke and returns. The actual install then runs on the UI thread, where it can
    ''' touch the controls.
    ''' </summary>
    Private Sub InstallThread()
        Try
            If InvokeRequired Then
                Invoke(New MethodInvoker(AddressOf InstallThread))
                Exit Sub
            End If
            mbtnInstall.Text = "Continue"
            mbtnInstall.Enabled = False
            Install()
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Requires agreement to the EULA, then removes V8, installs V10 and installs the client, each
    ''' only if its flag is set. Any exception stops the later steps and is shown. EULA failures
    ''' also close the form, and the cursor is restored in Finally.
    ''' </summary>
    Private Sub Install()
        Dim blnEULAException As Boolean = False

        Dim cursor_state As Cursor = Nothing
        Try
            cursor_state = Cursor
            Cursor = Cursors.WaitCursor
            Dim strEULAFilepath As String
            Dim strMessage As String

            strEULAFilepath = mstrInstallationFilesFolder & "\DRADEREX\DRADEREX Client\AMSEULA.TXT"
            ' The EULA file is part of the copied client tree. Without it, blnEULAException makes
            ' the error path close the installer.
            If Not IO.File.Exists(strEULAFilepath) Then
                blnEULAException = True
                strMessage = "The DRADEREX End-User License Agreement (EULA) is missing from the installation files.  The DRADEREX Client installation can't continue without the DRADEREX EULA and your agreement to its terms.  The installation will now automatically exit."
                Throw New Exception(strMessage)
            Else
                Dim eula_form As New EULAForm
                With eula_form
                    .mstrAMSEULAPathname = strEULAFilepath
                    .ShowDialog(Me)
                    ' The outcome is read from the "do not agree" option after the dialog closes.
                    ' Every other way of closing the dialog counts as agreement.
                    If .mrbIDoNotAgree.Checked Then
                        .Dispose()
                        blnEULAException = True
                        strMessage = "You have chosen to NOT AGREE to the terms of the DRADEREX End-User License Agreement (EULA).  The DRADEREX Client installation can't continue without your agreement to its terms.  The installation will now automatically exit."
                        Throw New Exception(strMessage)
                    End If
                    .Dispose()
                End With
            End If

            If mblnRemoveFujitsuNetCobolMultiThreadedRuntimeV8 Then
                Dim intRetryCount As Integer = 0
                Dim strMsg As String
                ' Runs the uninstaller at least once and at most three times, stopping as soon as
                ' the registry no longer shows V8. For example, if V8 is still present after three
                ' runs, the loop ends on the count and the check below throws.
                Do
                    strMsg = "An older version of Fujitsu NetCOBOL Server Run-time as been detected and must be removed.  " & _
                      "The un-installer will want confirmation.  When prompted ""Are you sure you want to remove..."" be sure " & _
                      "to click OK."
                    MsgBox(strMsg)

                    UpdateStatus("Removing Fujitsu Cobol V8 run-time...")
                    UninstallFujitsuCobolRuntimeV8()

                    intRetryCount = intRetryCount + 1
                Loop While FujitsuNetCobolRuntimeV8Installed() AndAlso intRetryCount < 3
                If FujitsuNetCobolRuntimeV8Installed() Then
                    Throw New ApplicationException("Failed to remove Fujitsu Cobol V8 run-time.")
                End If
                UpdateTaskStatus(InstallationTask.IT_REMOVE_MULTI_THREADED_COBOL_V8)
            End If

            If mblnInstallFujitsuNetCobolMultiThreadedRuntimeV10 Then
                UpdateStatus("Installing Fujitsu NetCobol V10 run-time...")
                InstallFujitsuNetCobolMultiThreadedRuntimeV10()

                ' Success is judged from the registry, not from the setup program's exit.
                If FujitsuNetCobolRuntimeV10Installed() Then
                    UpdateTaskStatus(InstallationTask.IT_INSTALL_MULTI_THREADED_COBOL_V10)

                    Dim strVariable As String = "Environment"

                    ' Allocate memory for the unmanaged string and copy the managed string.
                    Dim bstr As IntPtr = Marshal.StringToHGlobalAnsi(strVariable)
                    Dim bstrU As IntPtr = Marshal.StringToHGlobalUni(strVariable)

                    Dim outValue As IntPtr = IntPtr.Zero
                    Dim retVal As IntPtr = SendMessageTimeout(HWND_BROADCAST, WM_SETTINGCHANGE, IntPtr.Zero, bstr, SendMessageTimeoutFlags.SMTO_ABORTIFHUNG, 5000, outValue)
                    ' A zero return means the send failed or timed out; a non-zero result from a
                    ' window is also reported.
                    If retVal = IntPtr.Zero OrElse outValue <> IntPtr.Zero Then
                        MsgBox("Function SendMessageTimeout failed(1). Error code: " + Marshal.GetLastWin32Error.ToString)
                    End If
                    retVal = SendMessageTimeout(HWND_BROADCAST, WM_SETTINGCHANGE, IntPtr.Zero, bstrU, SendMessageTimeoutFlags.SMTO_ABORTIFHUNG, 5000, outValue)
                    If retVal = IntPtr.Zero OrElse outValue <> IntPtr.Zero Then
                        MsgBox("Function SendMessageTimeout failed(2). Error code: " + Marshal.GetLastWin32Error.ToString)
                    End If
                    Marshal.FreeHGlobal(bstr)
                    Marshal.FreeHGlobal(bstrU)

                    ' SetEnvironmentVariable without a target changes only this process's Path. It
                    ' runs only when no "\FUJITSU" entry is present, and appends the first of
                    ' three candidate folders that exists.
                    Dim strV As String = Environment.GetEnvironmentVariable("Path")
                    If strV IsNot Nothing Then
                        If Not strV.ToUpper.Contains("\FUJITSU") Then
                            Dim strF As String = ""
                            strF = "C:\Program Files (x86)\Common Files\Fujitsu\COBOL"
                            If Not IO.Directory.Exists(strF) Then
                                strF = "C:\Program Files\Common Files\Fujitsu\COBOL"
                                If Not IO.Directory.Exists(strF) Then
                                    strF = "C:\Program Files (x86)\Fujitsu NetCOBOL for Windows"
                                    If Not IO.Directory.Exists(strF) Then
                                        strF = ""
                                    End If
                                End If
                            End If


                            If Not strF = "" Then
                                strV = strV & ";" & strF
                                Environment.SetEnvironmentVariable("Path", strV)
                            End If

                        End If
                    End If
                Else
                    Throw New ApplicationException("Failed to install Fujitsu Cobol run-time.")
                End If
            End If

            ' Marks the client task done only if InstallZalsaVio returns. An exception from it
            ' skips this and goes to the failure handler.
            If mblnInstallZalsaVio Then
                UpdateStatus("Installing DRADEREX Client...")
                InstallZalsaVio()
                UpdateTaskStatus(InstallationTask.IT_INSTALL_DRADEREX_CLIENT)
            End If

            ' If there have been no exceptions
            mbtnInstall.Text = "Done"
            mbtnInstall.Enabled = True
            mbtnCancel.Enabled = False
            UpdateStatus("The DRADEREX Client was successfully installed.")
            Exit Sub

        Catch x As Exception
            MessageBoxToVB6MsgBox.Show( _
             x.Message, _
             "Installation Failure", _
             MessageBoxButtons.OK, _
             MessageBoxIcon.Exclamation, _
             MessageBoxDefaultButton.Button1)
            UpdateStatus("Installation failed: " & x.Message)

            Try
                ' Only EULA problems close the installer. Other failures leave the form open with
                ' the message in the status bar.
                If blnEULAException Then
                    Close()
                End If
            Catch y As Exception

            End Try
            Exit Sub
        Finally
            Cursor = cursor_state
        End Try
    End Sub

    Private Sub mbtnInstall_Click( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs) _
     Handles mbtnInstall.Click
        ' The text "Done" is the only marker of a finished install. It is set by Install and
        ' InstallZalsaVio, and clicking then closes the form instead of installing again.
        If mbtnInstall.Text = "Done" Then
            Close()
        Else
            mbtnInstall.Enabled = False
            Install()
        End If
    End Sub

    Private Sub mbtnCancel_Click( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs) _
     Handles mbtnCancel.Click
        ' Asks for confirmation only while there are tasks and the install is not done; otherwise
        ' it closes at once. Both sides of And are always evaluated.
        If mlstTasks.Items.Count > 0 And Not mbtnInstall.Text = "Done" Then

            Dim dlgRes As DialogResult
            dlgRes = MessageBoxToVB6MsgBox.Show( _
             "Do you really want to cancel the installation?", _
             "Cancel Installation", _
             MessageBoxButtons.YesNo, _
             MessageBoxIcon.Question, _
             MessageBoxDefaultButton.Button2)
            If dlgRes = DialogResult.Yes Then
                Close()
            End If
        Else
            Close()
        End If
    End Sub
End Class

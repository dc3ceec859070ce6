Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Management
Imports System.IO
Imports System.Security.AccessControl
''' <summary>
''' Module-level fields below carry state between the startup steps. Main fills mAppPath.
''' CheckForDirectories sets mUpdatesFolder. UpdateIfNeeded and RegisterInstallMergeFile share msg
''' and mInstallFujitsuCobol. These methods therefore depend on being called in that order.
''' </summary>
Module Module1

#Region " --- INTERFACE TO OPERATING SYSTEM FUNCTIONS --- "
    ''' <summary>
    ''' WM_FONTCHANGE (&amp;H1D) sent to HWND_BROADCAST (&amp;HFFFF) through SendMessage tells every
    ''' top-level window that the installed fonts changed.
    ''' </summary>
    Private Const WM_FONTCHANGE As Integer = &H1D
    Private Const HWND_BROADCAST As Integer = &HFFFF

    Private Declare Auto Function SendMessage Lib "user32" _
        Alias "SendMessageA" ( _
        ByVal hwnd As IntPtr, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByVal lParam As Integer) As Integer
#End Region

    ''' <summary>
    ''' Updates folder path with a trailing backslash, set by CheckForDirectories. Nothing means the
    ''' folder could not be created, and UpdateAndStartClient then skips all update work.
    ''' </summary>
    Private mUpdatesFolder As String
    ''' <summary>
    ''' Folder of the running executable with a trailing backslash, set in Main before any other
    ''' step. Every file name in this module is appended to it directly.
    ''' </summary>
    Private mAppPath As String
    ''' <summary>
    ''' Holds the domain created by ExecuteMainApp while ZalsaVio.exe runs inside it.
    ''' </summary>
    Private dmn As AppDomain
    ''' <summary>
    ''' True when the command line carries StartedFromClient=Y. It adds waits for the old client to
    ''' exit, skips the update-now-or-later prompt, and pads startup to two seconds.
    ''' </summary>
    Private mStartingFromClient As Boolean
    ''' <summary>
    ''' Running log of the update, started with a timestamp in UpdateIfNeeded, appended by the copy
    ''' loop and RegisterInstallMergeFile, and written to FilesUpdated.txt.
    ''' </summary>
    Private msg As String
    ''' <summary>
    ''' Set in UpdateIfNeeded when the COBOL runtime installer must run. RegisterInstallMergeFile
    ''' then launches it, and UpdateAndStartClient rechecks the installed version afterwards.
    ''' </summary>
    Private mInstallFujitsuCobol As Boolean
    ''' <summary>
    ''' Set from SixtyFourBit.IsWow64 at the start of UpdateAndStartClient, before any registry
    ''' read. GetCobolRuntimeVersion uses it to pick the Wow6432Node path.
    ''' </summary>
    Private mWow64 As Boolean
    ''' <summary>
    ''' Cleared when the user cancels the copy or a file still fails after three tries. While False,
    ''' ZalsaVio.exe is not launched.
    ''' </summary>
    Public mbStartClient As Boolean = True

    ''' <summary>
    ''' Arguments ending with this text, compared in uppercase, or with AMSCNF or AMSCF, are treated
    ''' as connection files.
    ''' </summary>
    Public Const DRADEREX_FILE_EXT As String = "DraderexCNF"
    ''' <summary>
    ''' Progress form shown only while update files are copied.
    ''' </summary>
    Private fStartup As New Startup()

    ''' <summary>
    ''' Splash shown during startup. It is hidden while the progress form is up and closed in Main's
    ''' Finally.
    ''' </summary>
    Private fsplash As New Splash()

    Private mFW As New FrameworkVersion
    ''' <summary>
    ''' Set when a connection-file argument is found. That argument then replaces all others, and
    ''' the StartedFromClient scan is skipped.
    ''' </summary>
    Private loadingFromConnectionFile As Boolean = False
    ''' <summary>
    ''' First four characters of the COBOL installer's file version, for example "10.1". It stays
    ''' empty unless such an installer is found in Updates.
    ''' </summary>
    Private strCobolVerWeExpect As String = ""
    ''' <summary>
    ''' Directory of the executable without a trailing backslash, unlike mAppPath, so callers add
    ''' "\" themselves.
    ''' </summary>
    Private strExcecutablePath As String

    ''' <summary>
    ''' File names deleted from both the install folder and the Updates folder. List.Contains is
    ''' case-sensitive and candidate names are uppercased before the lookup, so an entry matches
    ''' only when written in uppercase.
    ''' </summary>
    Private JunkFiles As New List(Of String)
    ''' <summary>
    ''' Filled by ShowWarningIfSupportIsEnding from GetOsName. It is empty text for versions
    ''' GetOsName does not know.
    ''' </summary>
    Public OsName As String
    ''' <summary>
    ''' The checks run in order, and each failure returns without starting anything: install folder,
    ''' readable executable path, single-instance lock file, the two-second restart guard, and a
    ''' 32-bit process. Only after all pass does UpdateAndStartClient run. The lock file stays open
    ''' across it and is stamped and released at the end.
    ''' </summary>
    Sub Main()
        ' The list is filled here, before either cleanup that reads it runs.
        JunkFiles.Add("ABOUT.XML")
        JunkFiles.Add("DRADEREX CLIENT REVISION HISTORY.PDF")
        JunkFiles.Add("ZALSAVIO.XML")
        JunkFiles.Add("SOLTAVEL.XML")
        JunkFiles.Add("AMSFILESECURITY.DLL")
        JunkFiles.Add("PELTEREL.XML")
        JunkFiles.Add("TALMELIO.XML")
        JunkFiles.Add("DALRANEX.XML")
        JunkFiles.Add("C1.C1PREVIEW.2.DLL")
        JunkFiles.Add("C1.WIN.C1PREVIEW.2.DLL")
        JunkFiles.Add("C1.WIN.C1SPELL.2.DLL")
        JunkFiles.Add("CHARTFX.ANNOTATION.DLL")
        JunkFiles.Add("CHARTFX.BASE.DLL")
        JunkFiles.Add("CHARTFX.BORDERS.DLL")
        JunkFiles.Add("CHARTFX.DATA.DLL")
        JunkFiles.Add("CHARTFX.DESIGNER.DLL")
        JunkFiles.Add("CHARTFX.DLL")
        JunkFiles.Add("CLIENT-FONTFIX.ZIP")
        JunkFiles.Add("DOTNETFX.EXE")
        JunkFiles.Add("dotNetFx40_Full_setup.exe")
        JunkFiles.Add("FUJITSUNETCOBOLS80.EXE")
        JunkFiles.Add("SHDOCVW.DLL")
        JunkFiles.Add("SHOWUNZIP.TXT")
        JunkFiles.Add("SY---GALNODEX.EXE-CLIENT.ZIP")
        JunkFiles.Add("SYSTEM.WINDOWS.FORMS.DATAVISUALIZATION.DLL")
        JunkFiles.Add("TESTING.AMSESF")
        JunkFiles.Add("TX13.DLL")
        JunkFiles.Add("TX13_BMP.FLT")
        JunkFiles.Add("TX13_CSS.DLL")
        JunkFiles.Add("TX13_DOC.DLL")
        JunkFiles.Add("TX13_GIF.FLT")
        JunkFiles.Add("TX13_HTM.DLL")
        JunkFiles.Add("TX13_IC.DLL")
        JunkFiles.Add("TX13_IC.INI")
        JunkFiles.Add("TX13_JPG.FLT")
        JunkFiles.Add("TX13_PDF.DLL")
        JunkFiles.Add("TX13_PNG.FLT")
        JunkFiles.Add("TX13_RTF.DLL")
        JunkFiles.Add("TX13_TIF.FLT")
        JunkFiles.Add("TX13_TLS.DLL")
        JunkFiles.Add("TX13_WMF.FLT")
        JunkFiles.Add("TX13_WND.DLL")
        JunkFiles.Add("TX13_XML.DLL")
        JunkFiles.Add("UPDATECLIENT2.CMD")
        'end list to remember to delete.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Draderex.Startup.ExceptionHandler
        AddHandler Application.ThreadException, AddressOf Draderex.Startup.ThreadHandler

        ' 31 bytes, enough for the 22-character timestamp written at the end of Main.
        Dim byts(30) As Byte
        Dim s As String
        Dim sw As New Stopwatch
        Dim fs As FileStream = Nothing
        Try

            strExcecutablePath = IO.Path.GetDirectoryName(Application.ExecutablePath)
            ' Substring(1) drops the drive letter, so any drive works: C:\Draderex\Draderex Client
            ' gives ":\DRADEREX\DRADEREX CLIENT" and passes. Any other location, including a
            ' subfolder, returns silently.
            If Not (strExcecutablePath.ToUpper.Substring(1) = ":\DRADEREX\DRADEREX CLIENT" OrElse strExcecutablePath.ToUpper.Substring(1) = ":\PLASTICWORKSPACES\DEVUSER\ZALSAVIO\BIN") Then
                Return
            End If

            sw.Start()
            ' Makes the relative LastOsWarnDate.TXT path in ShowWarningIfSupportIsEnding resolve
            ' to the install folder, so this must come before that call.
            Directory.SetCurrentDirectory(strExcecutablePath)
            ShowWarningIfSupportIsEnding()

            Dim fi As New System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath)
            If Not fi.Exists Then
                MessageBox.Show("There was a problem reading the Application's Directory!", "Startup Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            mAppPath = fi.DirectoryName & "\"
            Dim x As Integer
            x = mAppPath.IndexOf("\")
            Try
                ' Opened with FileShare.None and held until the end of Main, so a second launch
                ' during an update fails here and exits quietly.
                fs = New System.IO.FileStream(mAppPath & "DraderexExeRunning.txt", IO.FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            Catch ex As Exception
                'already running... just leave this instance.
                Return
            End Try

            ' A length under 16 means a fresh or emptied file, for example length 0 right after
            ' creation, so there is no timestamp to check.
            If fs.Length >= 16 Then
                ' 22 bytes is the length of the stamp written below: 10 date characters, a space,
                ' 8 time characters, a dot and 2 fraction digits.
                fs.Read(byts, 0, 22)
                s = System.Text.Encoding.ASCII.GetString(byts)
                Dim dt As Date = CDate(s)
                ' A previous instance released the lock less than two seconds ago, for example
                ' 1500 ms, so this launch is dropped.
                If Now.Subtract(dt).TotalMilliseconds < 2000 Then
                    'just started... don't start up now...
                    Return
                End If
            End If

            ' IntPtr.Size is 4 only in a 32-bit process, so a 64-bit build stops here.
            If IntPtr.Size <> 4 Then
                'This .exe was incorrectly built... won't work on 64 bit windows.
                MsgBox("This program was incorrectly built as a 64 bit process and will now terminate.")
                Return
            End If
            UpdateAndStartClient(sw)
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Draderex Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs whether the update and launch succeeded or threw.
            If fsplash IsNot Nothing Then fsplash.Close()
        End Try

        Try

            ' fs stays Nothing when Main returned before or at the lock-file open, so only the
            ' instance that held the lock writes the stamp.
            If fs IsNot Nothing Then
                ' This stamp is what the two-second guard above reads on the next launch.
                s = Now.ToString("MM/dd/yyyy HH:mm:ss.ff")
                byts = System.Text.Encoding.ASCII.GetBytes(s)
                fs.Seek(0, IO.SeekOrigin.Begin)
                fs.Write(byts, 0, byts.Length)
                ' Truncates any longer old content left beyond the 22 new bytes.
                fs.SetLength(byts.Length)
                fs.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' What Main does once the program has passed its checks (install folder, single instance,
    ''' 32-bit process): shows the splash, reads the arguments, applies the files waiting in Updates\
    ''' unless Updates\BlockUpdate is there, then starts ZalsaVio.exe with the arguments.
    ''' </summary>
    Private Sub UpdateAndStartClient(ByVal sw As Stopwatch)
        ' The order matters: mWow64 must be set before any GetCobolRuntimeVersion call, and the
        ' update must finish before ZalsaVio.exe is shelled, because the client's files are
        ' replaced in place.
        Dim i As Integer
        Dim fi As System.IO.FileInfo
        If SixtyFourBit.IsWow64 Then
            mWow64 = True
        End If
        fsplash.Show()
        fsplash.Refresh()
        Dim args As String()
        args = Environment.GetCommandLineArgs
        Dim sArgs As String
        sArgs = ""
        ' Example: arguments a and b give sArgs = "a" "b" with a trailing space. If an argument
        ' such as x.DraderexCNF appears, sArgs becomes just that argument and the loop stops.
        For i = 1 To args.Length - 1
            If args(i).ToUpper.EndsWith(DRADEREX_FILE_EXT.ToUpper) Or _
                args(i).ToUpper.EndsWith("AMSCNF") Or _
                args(i).ToUpper.EndsWith("AMSCF") Then
                sArgs = args(i)
                loadingFromConnectionFile = True
                Exit For
            Else
                sArgs &= """" & args(i) & """" & " "
            End If
        Next
        sArgs.TrimEnd()
        If Not loadingFromConnectionFile Then
            Dim parts() As String
            ' Starts at index 0, so the executable path is split too, but it carries no
            ' StartedFromClient key.
            For i = 0 To args.Length - 1
                parts = args(i).Split("="c)
                If parts(0) = "StartedFromClient" Then
                    mStartingFromClient = parts(1) = "Y"
                    ' Polled every 100 ms and left as soon as the count is zero. After 20 polls,
                    ' startup goes on even if the client is still listed.
                    For j As Integer = 1 To 20
                        'wait up to 2 seconds for the client to close.
                        If OtherInstancesRunning("ZalsaVio.exe") > 0 Then
                            System.Threading.Thread.Sleep(100)
                        Else
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
        ' An executable path containing "@@@" skips the directory checks, file cleanup and
        ' updating entirely.
        If Not Application.ExecutablePath.Contains("@@@") Then
            CheckForDirectories()
            If mUpdatesFolder Is Nothing Then
                'error message already given in Check...
            Else
                ' A file named BlockUpdate in Updates turns off attribute clearing, junk removal
                ' and updating.
                fi = New System.IO.FileInfo(mUpdatesFolder & "BlockUpdate")
                If Not fi.Exists Then
                    ' Clears hidden and read-only first so the deletes and overwrites below can
                    ' act on those files.
                    SetFileAttribs()
                    Try
                        ' Each name is uppercased before the lookup. A failed delete ends this
                        ' cleanup loop silently without stopping startup.
                        For Each filepath As String In IO.Directory.GetFiles(mAppPath)
                            filepath = filepath.ToUpper
                            If JunkFiles.Contains(Path.GetFileName(filepath)) Then
                                File.Delete(filepath)
                            End If

                        Next
                    Catch ex As Exception
                    Finally

                    End Try

                    UpdateIfNeeded()
                End If
            End If
        End If
        ' Closes the progress form if it is still up and the user neither cancelled nor confirmed
        ' it.
        If fStartup.Visible And fStartup.DialogResult = Windows.Forms.DialogResult.None Then fStartup.Close()

        fsplash.Hide()
        If mInstallFujitsuCobol Then
            Dim installedCobolVersion As String

            ' Compared as four-character strings: "08.0" < "10.1" because '0' sorts before '1'. If
            ' the installed version is still below the installer's, the install did not take
            ' effect.
            installedCobolVersion = GetCobolRuntimeVersion.Substring(0, 4)
            If installedCobolVersion < strCobolVerWeExpect Then
                MessageBox.Show("The Fujitsu Runtime upgrade did not install as expected.  Perhaps you will need an Administrator to install this for you.  You can attempt to use DRADEREX without the upgrade but the old version is known to cause reliability issues with Windows 7 and 8.  This problem needs to be corrected soon.", "Fujitsu runtime did not install properly.", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        Try
            If mStartingFromClient Then
                sw.Stop()
                ' Pads the time since Main started to two seconds. For example, 700 ms elapsed
                ' sleeps 1300 ms.
                If sw.ElapsedMilliseconds < 2000 Then System.Threading.Thread.Sleep(2000 - sw.ElapsedMilliseconds)
            End If
        Catch ex As Exception

        End Try
        If mbStartClient Then
            Try
                ' Arguments are forwarded in one of three forms: a connection file unquoted, other
                ' arguments wrapped in one more pair of quotes, or the StartingFromDraderexExe
                ' marker when there are none.
                If sArgs.Length > 0 Then
                    If loadingFromConnectionFile Then
                        ' Wait is True with a one-millisecond timeout, so Shell returns almost at
                        ' once and the launcher does not stay open alongside the client.
                        Microsoft.VisualBasic.Shell(mAppPath & "ZalsaVio.exe " & sArgs & "", AppWinStyle.NormalFocus, True, 1)
                    Else
                        Microsoft.VisualBasic.Shell(mAppPath & "ZalsaVio.exe """ & sArgs & """", AppWinStyle.NormalFocus, True, 1)
                    End If
                Else
                    Microsoft.VisualBasic.Shell(mAppPath & "ZalsaVio.exe StartingFromDraderexExe", AppWinStyle.NormalFocus, True, 1)
                End If
            Catch ex As FileNotFoundException
                MessageBox.Show("The file '" & mAppPath & "ZalsaVio.exe' could not be found and is a required file. You may need to re-install DRADEREX." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "File Not Found!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As ArgumentException
                MessageBox.Show("An expected argument was missing when attempting to Shell to ZalsaVio.exe." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Argument Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Only for Windows XP and Vista: shows SupportEnding at most once per 30 days and records the
    ''' time in LastOsWarnDate.TXT. It also writes a log into UnSentLogs\ with the OS, user name and
    ''' computer name.
    ''' </summary>
    Private Sub ShowWarningIfSupportIsEnding()
        OsName = GetOsName()
        If OsName.ToUpper = "WINDOWS XP" OrElse OsName.ToUpper = "WINDOWS VISTA" Then
            'show warning if we have not done so recently.
            Dim lastWarnTime As Date = Now.Subtract(New TimeSpan(100, 0, 0, 0, 0))
            If System.IO.File.Exists("LastOsWarnDate.TXT") Then
                Dim dtsText As String
                dtsText = System.IO.File.ReadAllText("LastOsWarnDate.TXT")
                If IsDate(dtsText) Then lastWarnTime = CDate(dtsText)
            End If
            ' Example: a last warning 12 days ago gives 12 < 30, and the dialog is skipped.
            If Now.Subtract(lastWarnTime).TotalDays < 30 Then Exit Sub
            SupportEnding.ShowDialog()
            System.IO.File.WriteAllText("LastOsWarnDate.TXT", Now.ToString)
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("User warned os is EOL. OS=" & OsName)
            sb.AppendLine("Windows User Name=" & Environment.GetEnvironmentVariable("UserName"))
            sb.AppendLine("Computer name=" & Environment.GetEnvironmentVariable("ComputerName"))
            ' Needs the UnSentLogs folder to exist. Otherwise the exception reaches Main's
            ' handler, and nothing is updated or started.
            System.IO.File.WriteAllText(strExcecutablePath & "\UnSentLogs\" & Format(Now, "yyyyMMdd_HHmmssfff") & ".log", sb.ToString)

        End If
    End Sub
    ''' <summary>
    ''' Maps Platform and the major/minor version to a display name; for example, NT 6.1 gives
    ''' "Windows 7". Any combination not listed, such as 6.4, leaves the result empty.
    ''' </summary>
    Private Function GetOsName() As String
        Dim viOs As System.OperatingSystem = System.Environment.OSVersion()
        Dim osName As String = String.Empty

        With viOs
            Select Case .Platform
                Case PlatformID.Win32Windows
                    '95,98,ME
                    Select Case .Version.Minor
                        Case 0 : osName = "Windows 95"
                        Case 10
                            If .Version.Revision.ToString() = "2222A" Then _
                            osName = "Windows 98 Second Edition" _
                            Else _
                            osName = "Windows 98"
                        Case 90 : osName = "Windows Me"
                    End Select
                Case PlatformID.Win32NT
                    Select Case .Version.Major
                        Case 3 : osName = "Windows NT 3.51"
                        Case 4 : osName = "Windows NT 4.0"
                        Case 5
                            Select Case .Version.Minor
                                Case 0 : osName = "Windows 2000"
                                Case 1 : osName = "Windows XP"
                                Case 2 : osName = "Windows Server 2003"
                            End Select
                        Case 6
                            Select Case .Version.Minor
                                Case 0 : osName = "Windows Vista"
                                Case 1 : osName = "Windows 7"
                                Case 2 : osName = "Windows 8"
                                Case 3 : osName = "Windows 8.1"
                            End Select
                        Case 10
                            Select Case .Version.Minor
                                Case 0 : osName = "Windows 10"
                            End Select

                    End Select
            End Select
        End With

        Return (osName)
    End Function
    ''' <summary>
    ''' Shows message and stack for any unhandled exception except ThreadAbortException. A failure
    ''' inside the handler is reported in its own box.
    ''' </summary>
    Private Sub ExceptionHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Try
            Dim ex As Exception = DirectCast(e.ExceptionObject, Exception)
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Windows.Forms.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Unhandled Exception", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End If
        Catch exc As Exception
            Windows.Forms.MessageBox.Show("Error occurred in Exception Handler." & vbCrLf & exc.Message & vbCrLf & exc.StackTrace, "Exception Handler Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally


        End Try

    End Sub
    ''' <summary>
    ''' Same pattern for Windows Forms thread exceptions, read from e.Exception.
    ''' </summary>
    Private Sub ThreadHandler(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        Try
            Dim ex As Exception = e.Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Windows.Forms.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Unhandled Threading Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End If
        Catch exc As Exception

            Windows.Forms.MessageBox.Show("Error in Unhandled Thread Handler. " & vbCrLf & exc.Message & vbCrLf & exc.StackTrace, "Unhandled Threading Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Creates Updates\ and Users\ under mAppPath when missing and rechecks each after Refresh,
    ''' since DirectoryInfo.Exists is cached from its first read. Only the Updates failure reaches
    ''' the caller, as mUpdatesFolder = Nothing; a missing Users folder only warns.
    ''' </summary>
    Private Sub CheckForDirectories()
        Try

            mUpdatesFolder = mAppPath & "Updates\"
            Dim di As System.IO.DirectoryInfo
            di = New System.IO.DirectoryInfo(mUpdatesFolder)
            If Not di.Exists Then di.Create()
            di.Refresh()
            If Not di.Exists Then
                MessageBox.Show("The Directory '" & mUpdatesFolder & "' does not exist and can't be created. Draderex auto update system is broken.  Contact DRADEREX for help.", "Updates directory Missing!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                mUpdatesFolder = Nothing
            End If
            di = New System.IO.DirectoryInfo(mAppPath & "Users\")
            If Not di.Exists Then di.Create()
            di.Refresh()
            If Not di.Exists Then
                MessageBox.Show("The Directory '" & di.FullName & "' does not exist and can't be created. Draderex install is broken.  Contact DRADEREX for help.", "Users directory Missing!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error - CheckForDirectories", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Runs attrib on the install and Updates folders without waiting, so the commands may still be
    ''' running while later steps start.
    ''' </summary>
    Private Sub SetFileAttribs()
        Try
            Shell("Attrib -H -R """ & mAppPath & "\*.*""", AppWinStyle.Hide, False)
            Shell("Attrib -H -R """ & mUpdatesFolder & "\*.*""", AppWinStyle.Hide, False)
        Catch ex As Exception
            MessageBox.Show("An error occurred setting the file attributes.", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Two independent attempts add a FullControl allow rule, first for Everyone, then for Users.
    ''' Each reads a fresh ACL, and any failure is swallowed so the other attempt still runs.
    ''' Nothing is removed from the existing ACL.
    ''' </summary>
    Private Sub SetFilePermissions(ByVal FileNameAndPath As String)
        Try
            Dim fi As New FileInfo(FileNameAndPath)
            Dim fSecurity As FileSecurity
            Try
                fSecurity = New FileSecurity(FileNameAndPath, AccessControlSections.Access)
                fSecurity.AddAccessRule(New FileSystemAccessRule("Everyone", FileSystemRights.FullControl, AccessControlType.Allow))
                fi.SetAccessControl(fSecurity)
            Catch ex As Exception
            End Try
            Try
                fSecurity = New FileSecurity(FileNameAndPath, AccessControlSections.Access)
                fSecurity.AddAccessRule(New FileSystemAccessRule("Users", FileSystemRights.FullControl, AccessControlType.Allow))
                fi.SetAccessControl(fSecurity)
            Catch ex As Exception
            End Try

        Catch ex As Exception
            MessageBox.Show("An error occurred in Setting File Permissions." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Applies the same two rules to every file directly in mAppPath. UpdateIfNeeded runs it on its
    ''' own thread while the update list is built and files are copied.
    ''' </summary>
    Private Sub SetZalsaVioFilePermissions()
        Try
            Dim fn As String
            Dim fSecurity As FileSecurity
            Dim fSecurityUsers As FileSecurity
            Try
                fSecurity = New FileSecurity
                fSecurityUsers = New FileSecurity
                For Each fn In Directory.GetFiles(mAppPath)
                    Dim fi As New FileInfo(fn)
                    Try
                        fSecurity = New FileSecurity(fn, AccessControlSections.Access)
                        fSecurity.AddAccessRule(New FileSystemAccessRule("Everyone", FileSystemRights.FullControl, AccessControlType.Allow))
                        fi.SetAccessControl(fSecurity)

                    Catch ex As Exception
                    End Try
                    Try
                        fSecurityUsers = New FileSecurity(fn, AccessControlSections.Access)
                        fSecurityUsers.AddAccessRule(New FileSystemAccessRule("Users", FileSystemRights.FullControl, AccessControlType.Allow))
                        fi.SetAccessControl(fSecurityUsers)
                    Catch ex As Exception
                    End Try

                Next
            Catch ex As Exception
                MessageBox.Show("An error occurred in SetZalsaVioFilePermissions." & vbCr & ex.Message & vbCr & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Clears out of Updates\ anything that must never be copied: JunkFiles names, .LOG files, and
    ''' DLLs whose path holds two or more underscores.
    ''' </summary>
    Private Sub RemoveJunkFilesFromUpdateFolder()
        Try
            Dim fn As String
            Dim pos1 As Integer
            Dim pos2 As Integer
            Try
                For Each fn In Directory.GetFiles(mUpdatesFolder)
                    fn = fn.ToUpper
                    If JunkFiles.Contains(Path.GetFileName(fn)) Then
                        File.Delete(fn)

                    ElseIf fn.EndsWith(".DLL") Then
                        ' The search runs over the whole uppercased path, so underscores in folder
                        ' names count too. For example, ...\UPDATES\A_B_C.DLL has two and is
                        ' deleted; ...\UPDATES\A_B.DLL has one and is kept.
                        pos1 = fn.IndexOf("_")
                        If pos1 > -1 Then
                            pos2 = fn.IndexOf("_", pos1 + 1)
                            If pos2 > -1 Then
                                File.Delete(fn)
                            End If
                        End If
                    ElseIf fn.EndsWith(".LOG") Then
                        File.Delete(fn)
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("An error occurred in RemoveFormFilesFromUpdateFolder." & vbCr & ex.Message & vbCr & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Builds the list of files to copy from Updates\ and asks whether to update now unless
    ''' deferrals are used up. It waits until related programs are closed, then copies each file
    ''' with up to three tries and registers or runs it. Finally it writes the log and runs
    ''' FixZalsaVioInstallation.exe when elevation is possible. Any exception shows one message and
    ''' ends the update.
    ''' </summary>
    Private Sub UpdateIfNeeded()
        Dim sr As StreamReader = Nothing
        Dim s As String = Nothing
        Dim fileCount As Integer
        Dim sw As StreamWriter = Nothing
        Dim fi As FileInfo
        Dim fs As FileStream = Nothing
        ' Cleanup runs first so removed files never reach the update list.
        RemoveJunkFilesFromUpdateFolder()
        Dim allFiles As String() = Directory.GetFiles(mUpdatesFolder, "*.*")
        If allFiles.Length = 0 Then
            Exit Sub
        End If

        Try
            Dim updatefn As String
            Dim updateFI As FileInfo
            Dim updateFiles As FileInfo()
            Dim updateFiles4SplashScrn As FileInfo()
            Dim slash As Integer
            Dim fvi As FileVersionInfo

            If File.Exists(mAppPath & "FilesUpdated.txt") Then SetFilePermissions(mAppPath & "FilesUpdated.txt")

            updateFiles = Nothing
            msg = Now & vbCrLf
            ' Runs concurrently with the loop and copying below; nothing waits for it to finish.
            Dim t As New Threading.Thread(AddressOf SetZalsaVioFilePermissions)
            t.Start()
            For Each updatefn In allFiles
                slash = updatefn.LastIndexOf(Path.DirectorySeparatorChar)
                Dim shortName As String = updatefn.Substring(slash + 1)
                Dim doUpdate As Boolean = True
                ' The launcher itself (Draderex.exe or .exenew), logs and ForceUpdate.txt are
                ' never copied by this loop.
                If Not updatefn.ToUpper.EndsWith("DRADEREX.EXE") And Not updatefn.ToUpper.EndsWith("DRADEREX.EXENEW") And Not updatefn.ToUpper.EndsWith(".LOG") And Not updatefn.ToUpper.EndsWith("FORCEUPDATE.TXT") Then
                    If updatefn.ToUpper.EndsWith("SHDOCVW.DLL") Then
                        doUpdate = False
                    End If
                    ' Decides whether the COBOL runtime installer is copied and later run, setting
                    ' mInstallFujitsuCobol for RegisterInstallMergeFile and the check after the
                    ' update.
                    If shortName.ToUpper.StartsWith("FUJITSUNETCOBOL") Then
                        If Not System.Windows.Forms.SystemInformation.ComputerName.ToUpper.StartsWith("DEVPC") Then
                            'assume this is a cobol client install/upgrade (not a developer PC).
                            fvi = FileVersionInfo.GetVersionInfo(updatefn) 'we want the Version of the FILE not the product version.
                            If fvi.FileVersion IsNot Nothing Then
                                Dim installedCobolVersion As String
                                installedCobolVersion = GetCobolRuntimeVersion.Substring(0, 4)
                                ' Example: a file version starting "10.1" gives "10.1". With the
                                ' installed runtime reporting "08.0", "08.0" < "10.1", so the
                                ' installer is wanted.
                                strCobolVerWeExpect = fvi.FileVersion.Substring(0, 4)
                                If installedCobolVersion < strCobolVerWeExpect Then
                                    'upgrade not present (or needed).
                                    If Not CanElevateToAdmin() Then
                                        MessageBox.Show("A Fujitsu Runtime update needs to be installed but requires a user with Administrator privileges." & vbCrLf & "Please have someone with Administrative privileges logon to your workstation to finish the update.", "Fujitsu Runtime install", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        mInstallFujitsuCobol = False
                                        doUpdate = False
                                    Else
                                        'we need to install this.
                                        mInstallFujitsuCobol = True
                                    End If
                                Else
                                    'upagred is in place.
                                    doUpdate = False
                                    mInstallFujitsuCobol = False
                                End If
                            End If
                        Else
                            'this is a developer's PC (denoted by the computer name starting with "DevPC".
                            doUpdate = False
                            mInstallFujitsuCobol = False
                        End If
                    End If
                    If doUpdate Then
                        updateFI = New FileInfo(updatefn)
                        ' CompareVersions is False when the installed copy is missing or older by
                        ' last-write time, so the file is added.
                        If Not CompareVersions(updateFI.Name) Then
                            'add this file to the update list.
                            ReDim Preserve updateFiles(fileCount)
                            updateFiles(fileCount) = updateFI
                            fileCount += 1
                        ElseIf shortName.ToUpper.StartsWith("FUJITSUNETCOBOL") AndAlso mInstallFujitsuCobol Then
                            ReDim Preserve updateFiles(fileCount)
                            updateFiles(fileCount) = updateFI
                            fileCount += 1
                        End If
                    End If
                End If
            Next

            If updateFiles Is Nothing OrElse updateFiles.Length = 0 Then
                'nothing to update.
                Exit Sub
            End If

            Dim fn As String
            fn = mAppPath & "NorL.txt"
            Dim choiceNum As Integer
            Dim m As DraderexMessage
            ' When started from the client, no prompt is shown and the update goes ahead.
            If Not mStartingFromClient Then
                ' Deferrals left default to 3 when NorL.txt is missing or unreadable. Only its
                ' first character is read, through Val, so "2" gives 2 and a non-digit gives 0.
                choiceNum = 3
                If File.Exists(fn) Then
                    Try
                        choiceNum = Val(File.ReadAllText(fn).Substring(0, 1))
                    Catch ex As Exception
                    End Try

                End If
                ' Example: no file gives 3, and each LATER writes one less: "2", then "1", then
                ' "0". At 1 the last-time text is shown; at 0 no prompt appears and the update
                ' runs.
                If choiceNum > 0 Then
                    m = New DraderexMessage
                    Dim choiceSentence As String
                    If choiceNum > 1 Then
                        choiceSentence = "You may choose later only " & choiceNum & " times.  After that, DRADEREX will update automatically."
                    Else
                        choiceSentence = "You may only choose later this last time.  Next time DRADEREX starts, the update will occur automatically."
                    End If

                    With m
                        .Text = "Update Available"
                        .draderexNumButtonsToShow = 2
                        .draderexButtonPositionOnForm = DraderexMessage.ButtonPosition.Horizontal
                        .Button1.Text = "&NOW"
                        .Button1.DialogResult = DialogResult.OK
                        .AcceptButton = .Button1
                        .Button2.Text = "&LATER"
                        .CancelButton = .Button2
                        .lblMessage.Text = "An updated version of the DRADEREX client has been downloaded to your workstation." & vbCrLf & "Do you want to install this update now or later?" & vbCrLf & choiceSentence
                        .StartPosition = FormStartPosition.CenterScreen
                        .ShowDialog()
                        .Hide()
                        If .DialogResult = Windows.Forms.DialogResult.Cancel Then
                            choiceNum -= 1
                            File.WriteAllText(fn, choiceNum.ToString)
                            SetFilePermissions(fn)
                            Exit Sub
                        End If
                    End With

                End If

            End If
            ' Writing "0" before copying means an update aborted midway will not prompt again next
            ' time. The file is deleted only after a full run.
            File.WriteAllText(fn, "0")
            SetFilePermissions(fn)

            ' WarnUserToCloseAllClients returns how many related processes still run. The loop
            ' rechecks every 500 ms after each Retry, and Cancel ends the program inside that
            ' call.
            While WarnUserToCloseAllClients() <> 0
                System.Threading.Thread.Sleep(500)
            End While
            fsplash.Hide()
            fStartup.Show()
            fStartup.BringToFront()
            fStartup.pBar1.Minimum = 0
            fStartup.pBar1.Maximum = updateFiles.Length
            For i As Integer = 0 To updateFiles.Length - 1
                updateFI = updateFiles(i)
                SetFilePermissions(updateFI.FullName)
                fStartup.lblInfo.Text = "Copying... " & updateFI.Name
                msg = msg & "Copying File - " & updateFI.Name & vbCrLf
                Dim ok As Boolean = False
                Dim tries As Integer = 0
                ' Retries come back to back with no delay. After the third failure, ok stays
                ' False.
                While Not (ok Or tries = 3)
                    s = ""
                    Try
                        updateFI.CopyTo(mAppPath & updateFI.Name, True)
                        ok = True
                        Exit Try
                    Catch ex As System.IO.IOException
                        s = ex.Message & vbCrLf & ex.StackTrace
                        ok = False
                        msg = msg & updateFI.Name & " - Attempting to copy " & vbCrLf
                        Exit Try
                    Catch ex As Exception
                        s = ex.Message & vbCrLf & ex.StackTrace
                        ok = False
                        msg = msg & updateFI.Name & " - Attempting to copy " & vbCrLf
                        Exit Try
                    Finally
                        tries += 1
                    End Try
                    fStartup.Refresh()
                    ' The progress form's Cancel is seen only between copy attempts. It stops the
                    ' update, and the client is not started.
                    If fStartup.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        mbStartClient = False
                        Exit Sub
                    End If

                End While

                If ok Then
                    ' Registration or install happens right after each successful copy, in list
                    ' order.
                    RegisterInstallMergeFile(updateFI.Name)
                Else
                    MessageBox.Show("Failed to copy '" & updateFI.FullName & "'." & vbCrLf & s, "Copy Failed!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' A failed file does not stop the loop. The remaining files are still copied,
                    ' but the client will not be started.
                    mbStartClient = False
                End If
                fStartup.pBar1.Value += 1
                fStartup.Refresh()
            Next


            ' FileMode.Create overwrites the previous log, so it holds only the latest update.
            fs = New System.IO.FileStream(mAppPath & "FilesUpdated.txt", IO.FileMode.Create, IO.FileAccess.Write, FileShare.Write)
            sw = New StreamWriter(fs)
            sw.Write(msg)
            sw.Flush()
            sw.Close()
            sw = Nothing
            fs.Close()
            fs = Nothing
            If CanElevateToAdmin() Then
                Dim response As DialogResult = DialogResult.Yes
                ' Repeats only while the user answers Yes after a failure. A normal run, or a
                ' missing FixZalsaVioInstallation.exe, leaves on the first pass.
                While response = DialogResult.Yes
                    Try
                        Dim proc As New Process
                        proc.StartInfo.FileName = mAppPath & "FixZalsaVioInstallation.exe"
                        If File.Exists(proc.StartInfo.FileName) Then
                            proc.StartInfo.UseShellExecute = True
                            proc.StartInfo.CreateNoWindow = True
                            proc.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                            proc.Start()
                            ' Waits at most 60 seconds, and the loop exits whether or not the
                            ' process finished.
                            proc.WaitForExit(60000)
                        End If
                        Exit While
                    Catch ex As Exception
                        ' The cancel case is recognised by matching the uppercased exception text
                        ' against the cancel message.
                        If ex.ToString.ToUpper.Contains("THE OPERATION WAS CANCELED BY THE USER") Then
                            response = MessageBox.Show("You chose to prevent the installation from working as intended." & vbCrLf & "Would you like to allow the standard installation process?", "Try again?", MessageBoxButtons.YesNo)
                        Else
                            response = MessageBox.Show("Installation did not work as intended." & vbCrLf & "Would you like to try again?", "Try again?", MessageBoxButtons.YesNo)
                        End If
                    End Try

                End While
            End If
            fStartup.lblInfo.Text = "Finished!"
            fStartup.Refresh()
            System.Threading.Thread.Sleep(500)
            fStartup.Close()
            ' The splash comes back here because UpdateAndStartClient hides it again before
            ' launching.
            fsplash.Show()
            ' Deleting NorL.txt resets the deferral count to 3 for the next update.
            If File.Exists(fn) Then File.Delete(fn)
        Catch ex As Exception
            MessageBox.Show("An error occurred Updating Assemblies. " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' Closes the log writer and stream if an exception came while they were being written.
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If

            If fs IsNot Nothing Then
                fs.Close()
                fs = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Turns the RTS_CurrentVersion registry value into a four-character version for string
    ''' comparison. A missing key gives "00.0", below any installer version; an unknown value gives
    ''' "99.9", above any. A missing value comes back as 0, becomes the text "0", and falls to Case
    ''' Else. On failure it returns String.Empty after the message.
    ''' </summary>
    Private Function GetCobolRuntimeVersion() As String
        Dim key As RegistryKey
        Dim val As String
        Try
            If mWow64 Then
                key = Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\Fujitsu\Cobol")
            Else
                key = Registry.LocalMachine.OpenSubKey("Software\Fujitsu\Cobol")
            End If
            If key IsNot Nothing Then
                val = key.GetValue("RTS_CurrentVersion", 0)
                Select Case val
                    Case "V80L10"
                        Return "08.0"
                    Case "V90L20"
                        Return "09.0"
                    Case "V91L10"
                        Return "10.1"
                    Case Else
                        Return "99.9"
                End Select
            Else
                Return "00.0"
            End If

        Catch ex As Exception
            MessageBox.Show("An error occurred in GetCobolRuntimeVersion." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Counts ZalsaVio.exe, BelreLin.exe, Cube.exe, DRADEREXCubeViewer.exe and both launcher
    ''' processes and, if any run, lists them in a Retry/Cancel box. Returns the total so the caller
    ''' can poll again. Cancel, or any exception, ends the program with End.
    ''' </summary>
    Private Function WarnUserToCloseAllClients() As Integer
        'Returns number of running Clients if cancel is pressed and all should not be closed.
        Try
            Dim iCntDraderex As Integer
            Dim iCntReportViewer As Integer
            Dim iCntCube As Integer
            Dim iMailLauncher32 As Integer
            Dim iMailLauncher64 As Integer
            If mStartingFromClient Then
                'This is a bit of a hack. It seems that the client no longer exists but windows still has process handle to it.
                'attempt 2 seconds to clear this out.
                For i As Integer = 1 To 20
                    iCntDraderex = OtherInstancesRunning("ZalsaVio.exe")
                    If iCntDraderex > 0 Then
                        System.Threading.Thread.Sleep(100)
                    Else
                        Exit For
                    End If
                Next

            End If

            iCntDraderex = OtherInstancesRunning("ZalsaVio.exe")
            iCntReportViewer = OtherInstancesRunning("BelreLin.exe")
            iCntCube = OtherInstancesRunning("Cube.exe") + OtherInstancesRunning("DRADEREXCubeViewer.exe")
            iMailLauncher32 = OtherInstancesRunning("FenvoZaLauncher32.exe")
            iMailLauncher64 = OtherInstancesRunning("FenvoZaLauncher64.exe")
            WarnUserToCloseAllClients = (iCntDraderex + iCntReportViewer + iCntCube + iMailLauncher32 + iMailLauncher64)
            If WarnUserToCloseAllClients <> 0 Then
                ' This local msg hides the module-level update log, so the warning text never
                ' reaches FilesUpdated.txt.
                Dim msg As String
                msg = ""
                If iCntDraderex > 0 Then msg &= "The DRADEREX client is running." & vbCrLf
                If iCntCube > 0 Then msg &= "The DRADEREX cube viewer is running." & vbCrLf
                If iCntReportViewer > 0 Then msg &= "The DRADEREX report viewer is running." & vbCrLf
                If iMailLauncher32 > 0 Then msg &= "The DRADEREX executable FenvoZaLauncher32.exe is in memory. Try closing your mail client (MS Outlook?) or restart your workstation." & vbCrLf
                If iMailLauncher64 > 0 Then msg &= "The DRADEREX executable FenvoZaLauncher64.exe is in memory. Try closing your mail client (MS Outlook?) or restart your workstation." & vbCrLf
                msg &= "DRADEREX programs must be closed before the update can continue."

                If MessageBox.Show(msg, "Please close running DRADEREX programs", MessageBoxButtons.RetryCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Cancel Then
                    End
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("An error occurred attempting to Close Open Clients prior to updating the files.", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
            Exit Function
        Finally

        End Try


    End Function

    ''' <summary>
    ''' Acts on a file just copied into mAppPath according to its extension, logging each action to
    ''' msg. DLL and OCX files are registered with regsvr32, .REG files are merged with regedit, and
    ''' the COBOL installer is run. Each Shell call waits for its command to finish.
    ''' </summary>
    Private Sub RegisterInstallMergeFile(ByVal fileName As String)
        Dim FI As New FileInfo(mAppPath & fileName)

        Try
            If File.Exists(FI.FullName) Then
                msg &= FI.Name & " - Updated!" & vbCrLf
                Select Case FI.Extension.ToUpper
                    Case ".DLL", ".OCX"
                        ' This DLL is registered only when its class ID is missing under
                        ' HKEY_CLASSES_ROOT\CLSID, so it is not re-registered on every update.
                        If FI.Name.ToUpper = "AMSREPORTFORMATTER.DLL" Then
                            Dim rk As Microsoft.Win32.RegistryKey
                            rk = Registry.ClassesRoot.OpenSubKey("CLSID\{1839CF4D-5FD2-45AB-95C6-464B72C1D0B9}")
                            If rk Is Nothing Then
                                Shell("regsvr32 /s """ & FI.FullName & """", AppWinStyle.Hide, True)
                                msg &= FI.Name & " - Registered" & vbCrLf
                            End If
                        Else
                            ' DLLs whose names start with REDEMPTION or PROFMAN are copied but
                            ' never registered.
                            If Not (FI.Name.ToUpper.StartsWith("REDEMPTION") OrElse FI.Name.ToUpper.StartsWith("PROFMAN")) Then
                                Shell("regsvr32 /s """ & FI.FullName & """", AppWinStyle.Hide, True)
                                msg &= FI.Name & " - Registered" & vbCrLf
                            End If

                        End If

                    Case ".REG"
                        Try
                            Shell("regedit /s """ & FI.FullName & """", AppWinStyle.Hide, True)
                            msg &= FI.Name & " - Merged with Registry" & vbCrLf
                        Catch ex As FileNotFoundException
                            MessageBox.Show("Attempting to merge the file '" & FI.FullName & "' the file could not be found. ", "File Not Found!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Catch ex As ArgumentException
                            MessageBox.Show("There was an argument exception attempting to merge the file '" & FI.FullName & "'.", "Argument Exception!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    Case ".EXE"
                        ' Other executables are only copied. The COBOL installer runs only when
                        ' UpdateIfNeeded decided it was needed.
                        If FI.Name.ToUpper.StartsWith("FUJITSUNETCOBOL") AndAlso mInstallFujitsuCobol Then
                            fStartup.Hide()
                            'just update it. The files are not already present as we are installing for the first time that we know of.
                            CobolUpdateMsg.Show()
                            Dim proc As New Process
                            proc.StartInfo.FileName = FI.FullName
                            proc.StartInfo.Arguments = "/S /V /qn"
                            proc.Start()
                            ' Polls every 10 ms and pumps messages so CobolUpdateMsg keeps
                            ' painting while the installer runs.
                            While Not proc.WaitForExit(10)
                                Application.DoEvents()
                            End While
                            CobolUpdateMsg.Close()
                            fStartup.Show()
                        End If

                End Select
            Else
                ' A file missing after a reported copy is logged as a failed copy.
                msg &= FI.Name & " - COPY FAILED!" & vbCrLf
            End If


        Catch ex As Exception
            MessageBox.Show("An error occurred registering, installing, or merging the file " & FI.FullName & "." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the installed file exists and its last-write time is not earlier than
    ''' the update's. Example: installed 10:00 and update 09:00 gives True, so the file is skipped.
    ''' With an update at 11:00 the code falls through and the function returns its default False,
    ''' so the file is copied.
    ''' </summary>
    Private Function CompareVersions(ByVal Filename As String) As Boolean
        If Not File.Exists(mAppPath & Filename) Then
            Return False
        End If

        Dim dtTime As DateTime = File.GetLastWriteTime(mAppPath & Filename)
        Dim dtUpd As DateTime = File.GetLastWriteTime(mUpdatesFolder & Filename)
        If dtUpd <= dtTime Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' First compares Process.ProcessName, which has no extension ("ZalsaVio.exe" becomes
    ''' "ZALSAVIO"). Only when that finds none does it query WMI Win32_process and compare Caption
    ''' with the full name. Errors in either pass are swallowed, so a failure counts as zero.
    ''' </summary>
    Private Function OtherInstancesRunning(ByVal procName As String) As Integer
        Dim moSearcher As ManagementObjectSearcher
        Dim mo As ManagementObject
        Dim countOfProcs As Integer
        Dim proc As Process
        Dim s As String

        s = System.IO.Path.GetFileNameWithoutExtension(procName).ToUpper
        countOfProcs = 0
        Try
            Dim arr As Process() = Diagnostics.Process.GetProcesses
            For Each proc In arr
                If proc.ProcessName.ToUpper = s Then
                    countOfProcs += 1
                End If
            Next
        Catch ex As Exception
        End Try

        '05/11/2011 Change - apparently some things can't get picked up with this type of search.
        If countOfProcs > 0 Then Return countOfProcs

        Try

            moSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_process")
            If moSearcher Is Nothing Then
                Throw New Exception("OtherInstancesRunning - search is nothing!")
            End If

            For Each mo In moSearcher.Get()

                If mo.GetPropertyValue("Caption").ToUpper = procName.ToUpper Then

                    countOfProcs += 1
                End If
            Next


        Catch ex As Exception

        End Try
        Return countOfProcs
    End Function


    ''' <summary>
    ''' Runs ZalsaVio.exe inside a new application domain in this process, passing the launcher's
    ''' own command-line arguments. It blocks until the assembly returns, then unloads the domain.
    ''' </summary>
    Private Sub ExecuteMainApp()
        Dim argv As String()

        argv = Environment.GetCommandLineArgs

        Try
            Windows.Forms.Application.DoEvents()
            dmn = AppDomain.CreateDomain("DraderexMainApp")
            dmn.ExecuteAssembly(mAppPath & "ZalsaVio.exe", AppDomain.CurrentDomain.Evidence, argv)
            AppDomain.Unload(dmn)
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error Starting Main App!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>TEST ROUTINE</summary>
    Private Sub CheckRunningProcesses()
        ' Shows one message box per running process with its MOF text, so the user clicks through
        ' every process.
        Dim moSearcher As ManagementObjectSearcher
        Dim mo As ManagementObject

        moSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_process")
        For Each mo In moSearcher.Get()
            MessageBox.Show(mo.GetText(TextFormat.Mof).ToString, "Running Processes Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Next
    End Sub


    ''' <summary>
    ''' Calls WMI Terminate on each process whose Caption equals procName, ignoring case. No return
    ''' value is assigned, so callers get 0.
    ''' </summary>
    Private Function TerminateRunningProcess(ByVal procName As String) As Integer

        Try


            Dim moSearcher As ManagementObjectSearcher
            Dim mo As ManagementObject

            moSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_process")
            For Each mo In moSearcher.Get()

                If mo.GetPropertyValue("Caption").ToUpper = procName.ToUpper Then
                    mo.InvokeMethod("Terminate", Nothing)
                End If
            Next


        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error terminating running process", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function


    ''' <summary>
    ''' Binds My.User to the Windows account if needed, then checks membership in the built-in
    ''' Administrators role. Under UAC, an unelevated administrator's filtered token usually gives
    ''' False here.
    ''' </summary>
    Public Function IsRunningAsAdmin() As Boolean
        If Not My.User.IsAuthenticated Then
            My.User.InitializeWithWindowsUser()
        End If
        Return My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' True when already an administrator. On versions with a major number above 5, it reads the
    ''' token's elevation type: Limited is a filtered admin token a UAC prompt can raise, Full is
    ''' already elevated, and Default has no linked admin token. On earlier versions it returns
    ''' isMember, which is False at that point.
    ''' </summary>
    Public Function CanElevateToAdmin() As Boolean
        Dim isMember As Boolean = IsRunningAsAdmin()
        If isMember Then Return True
        If Environment.OSVersion.Version.Major > 5 Then
            Try
                Dim hToken As IntPtr
                ' Four bytes hold the 32-bit TOKEN_ELEVATION_TYPE value that GetTokenInformation
                ' writes.
                Dim inTEType As IntPtr = Marshal.AllocHGlobal(INT_SIZE)
                OpenProcessToken(GetCurrentProcess(), TOKEN_QUERY, hToken)
                GetTokenInformation(hToken, TOKEN_INFO_CLASS.TokenElevationType, inTEType, INT_SIZE, 0)
                If hToken <> IntPtr.Zero Then CloseHandle(hToken)
                Dim teType As TOKEN_ELEVATION_TYPE = Marshal.ReadInt32(inTEType)
                Marshal.FreeHGlobal(inTEType)
                Select Case teType
                    Case TOKEN_ELEVATION_TYPE.TokenElevationTypeLimited, TOKEN_ELEVATION_TYPE.TokenElevationTypeFull
                        Return True
                    Case Else ' TOKEN_ELEVATION_TYPE.TokenElevationTypeDefault
                        Return False
                End Select
            Catch ex As Exception
                Return False
            End Try
        End If
        Return isMember ' Should always be member if running as XP / 2003 user.
    End Function

    ''' <summary>
    ''' Example: an administrator under UAC without elevation gets True from CanElevateToAdmin and
    ''' False from IsRunningAsAdmin, so the result is True.
    ''' </summary>
    Public Function RunningStandardButCanElevate() As Boolean
        Return CanElevateToAdmin() And Not IsRunningAsAdmin()
    End Function



#Region " Variables "
    ''' <summary>
    ''' Byte size of the elevation-type buffer passed to GetTokenInformation.
    ''' </summary>
    Private Const INT_SIZE As Integer = 4
    Private Declare Function GetCurrentProcess Lib "kernel32.dll" Alias _
    "GetCurrentProcess" () As IntPtr
    Private Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As IntPtr) As Boolean
    Private Declare Function OpenProcessToken Lib "advapi32.dll" (ByVal _
    ProcessHandle As IntPtr, ByVal DesiredAccess As UInteger, ByRef _
    TokenHandle As IntPtr) As Boolean
    Private Declare Function GetTokenInformation Lib "advapi32.dll" (ByVal _
    TokenHandle As IntPtr, ByVal TokenInformationClass As _
    TOKEN_INFO_CLASS, ByVal TokenInformation As IntPtr, ByVal _
    TokenInformationLength As Integer, ByRef ReturnLength As UInteger) As _
    Boolean
    ''' <summary>
    ''' Members are numbered implicitly from TokenUser = 1 and must keep the Windows order;
    ''' TokenElevationType counts out to 18. Inserting or removing a member would send the wrong
    ''' class to GetTokenInformation.
    ''' </summary>
    Private Enum TOKEN_INFO_CLASS As Integer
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
    ''' <summary>
    ''' Values 1, 2 and 3 follow the Windows enumeration that Marshal.ReadInt32 reads back.
    ''' </summary>
    Private Enum TOKEN_ELEVATION_TYPE As Integer
        TokenElevationTypeDefault = 1
        TokenElevationTypeFull
        TokenElevationTypeLimited
    End Enum
    ''' <summary>
    ''' The token access right needed to read token information, which is all GetTokenInformation
    ''' does here.
    ''' </summary>
    Private Const TOKEN_QUERY As UInteger = &H8
#End Region
End Module

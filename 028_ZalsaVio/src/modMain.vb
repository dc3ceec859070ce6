Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports Draderex.Utils
Module modMain

    Private mMdiMainFrm As mdiMain
    Public mdiMainHasBeenNewed As Boolean

    Public ReadOnly Property MdiMainFrm() As mdiMain
        Get
            ' Never returns Nothing: if the main form is missing or disposed, this shows the
            ' error, reports it, flushes the log and ends the process.
            If mMdiMainFrm Is Nothing OrElse mMdiMainFrm.IsDisposed Then
                Dim msg As String = "The Main Form (mdiMain) has become unavailable. The program can not continue."
                MessageBox.Show(msg, "Fatal Error in .NET runtime", MessageBoxButtons.OK, MessageBoxIcon.Error)
                GarreFenDlg.ErrorToServerOnly(msg)
                GarreFenDlg.DeQueLogFileRecords()
                End
            End If
            Return mMdiMainFrm
        End Get
    End Property

    Public Const DRADEREX_FILE_EXT As String = "DraderexCNF"
    Public Const DRADEREX_PASSWORD As String = "YOUR_PASSWORD_HERE"
    Public signOnWaitCancelled As Boolean
    Public oRef As [Assembly]
    Public traceApp As Boolean
    Public mFlatMenu As Boolean
    Public mProcessingUpdates As Boolean

    ''' <summary>
    ''' Calling either entry point is what loads f3biprct.dll, so a missing or unloadable runtime
    ''' shows up as an exception at the first call.
    ''' </summary>
    <DllImport("f3biprct.dll", EntryPoint:="JMPCINT2", SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Sub JMPCINT2()
    End Sub

    <DllImport("f3biprct.dll", EntryPoint:="JMPCINT3", SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Sub JMPCINT3()
    End Sub

    ''' <summary>
    ''' Evaluated when the module initializes, before Main changes the current directory, so it
    ''' holds the root of the directory the process was started in.
    ''' </summary>
    Public CurDrive As String = System.IO.Path.GetPathRoot(CurDir())
    Public bRunningUnderDebug As Boolean = False
    Private oUtils As cUtils = New cUtils
    Public connArgs As String = ""

    '
    '--------------------------------------------------------------------------------
    'FUNCTION  : Main
    '
    'PURPOSE   : Controls which form starts our application
    '
    '--------------------------------------------------------------------------------
    '
    <STAThread()> _
    Public Sub Main()

        'The following code will catch and display any unhandled exceptions in the Main thread.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf GlobalExceptionHandler
        'The following code will catch and display any unhandled exceptions in a non-UI thread
        AddHandler Application.ThreadException, AddressOf GlobalThreadHandler

        ' Anything thrown during startup, the message loop or shutdown that reaches this level is
        ' shown through the Catch at the end of Main.
        Try

            'do this so that the IDE debugger can step into the Main func.
            If System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName.ToUpper.Contains("VSHOST") Then
                'IMPORTANT
                'When running in Release mode or when not under the debugger an Exception in this Main
                'function is passed to GarreFenDlg.GlobalErHandler which is a last chance catch
                'of any errors in the application.  However, when running under the debugger
                'the cltGlobalErHandler procedure is NOT CALLED!!!
                'Instead the exception will be passed to the call stack of a catch/end try wrapped
                'around the call to Main.Run in the VB10.0 generated code.
                'The user can terminate the application at that point.!!!!!!
                'I have been informed that adding a UnHandledException event to each thread
                'will get that error handler called rather than having it passed up to VB10.0 generated
                'code.  However, this has not been tested by me yet.
                bRunningUnderDebug = True
                ' The shared cUtils flag is set as well as the local one.
                cUtils.RunningUnderDebug = True
            End If

            Dim startupPath As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)

            'Avoid trying to launch the app if it is not installed in the expected folder.
            'This should happen only for invalid (not DRADEREX) copies of the program.
            If Not bRunningUnderDebug Then
                ' Substring(1) drops the drive letter, so the folder may be on any drive, and
                ' ToUpper makes the match case-insensitive. For example, "D:\Draderex\Draderex
                ' Client" passes.
                If startupPath.ToUpper.Substring(1) <> ":\DRADEREX\DRADEREX CLIENT" Then
                    Return
                End If
            End If

            ' Element 0 is the program path, so a length below 2 means no arguments were given.
            Dim cmdLineArgs() As String = System.Environment.GetCommandLineArgs

            'try to launch the app if the command line
            'arguments are not there. This DOES NOT happen only for invalid (not DRADEREX) copies of
            'the program, but for legitimate use of the program since the $devdir$\zalsavio\debug\draderex.exe
            'or ..\release\draderex.exe was started directly
            If Not bRunningUnderDebug AndAlso cmdLineArgs.Length < 2 Then

                ' Without arguments, this instance starts Draderex.Exe from the install folder
                ' minimized and then exits.
                Shell(startupPath + "\Draderex.Exe", AppWinStyle.MinimizedFocus)
                Return
            End If

            'Change the current directory to where the exe is.
            Directory.SetCurrentDirectory(startupPath)

            GarreFenDlg.StartErrorLogging()
            GarreFenDlg.LogMessage("Starting Client, Version " + Application.ProductVersion.ToString)

            ' Tracing is on when this marker file exists, or always under the debugger.
            If File.Exists("C:\DRADEREX\DraderexTraceOn.txt") OrElse bRunningUnderDebug Then
                traceApp = True
            Else
                traceApp = False
            End If

            If traceApp Then GarreFenDlg.LogMessage("In modMain:Main")

            'following code determines to use the XP theme for winforms controls
            'based on the manifest which was already generated at design time
            Application.EnableVisualStyles()

            'Initializes our runtime library
            Try
                ' Initializes the COBOL runtime. It must succeed before the main form is created,
                ' because every failure path below ends the process.
                JMPCINT2()

            Catch ex As Exception
                Dim msg As String = ""

                ' The first PATH entry containing "Fujitsu" wins. Contains is case-sensitive, so
                ' an entry spelled differently is not found.
                Dim strangPATHS() As String = Environment.GetEnvironmentVariable("Path").Split({";"c})
                Dim FujitsuPath As String = Nothing
                For Each p As String In strangPATHS
                    If p.Contains("Fujitsu") Then
                        FujitsuPath = p
                        Exit For
                    End If
                Next

                If FujitsuPath IsNot Nothing Then
                    If File.Exists(FujitsuPath + "\f3biprct.dll") Then
                        msg = String.Format("The Fujitsu Runtime could not be loaded into memory. It is required. {0} Contact DRADEREX for assistance.", _
                                     "The Dll has been located and the PATH seems correct.")
                    Else
                        msg = String.Format("The Fujitsu Runtime could not be loaded into memory. It is required. {0} Contact DRADEREX for assistance.", _
                             "The Dll is not present where the PATH indicates it should be: " + FujitsuPath)
                    End If

                Else
                    ' With no such PATH entry, the fixed default location is checked instead, only
                    ' to choose the wording of the message.
                    FujitsuPath = "C:\Program Files (x86)\Common Files\Fujitsu\COBOL"

                    If File.Exists(FujitsuPath + "\f3biprct.dll") Then
                        msg = String.Format("The Fujitsu Runtime could not be loaded into memory. It is required. {0} Contact DRADEREX for assistance.", _
                                "The Dll has been located but the PATH environment variable does not contain a path to the expected location of " + FujitsuPath + ". Try rebooting.")

                    Else
                        msg = String.Format("The Fujitsu Runtime could not be loaded into memory. It is required. {0} Contact DRADEREX for assistance.", _
                             "The Dll was not located and the PATH environment variable does not contain a path to the expected location of " + FujitsuPath + ". Try rebooting.")

                    End If

                End If
                ' The report goes to the server before the modal box, so it is sent even if the
                ' user never closes the box.
                GarreFenDlg.ErrorToServerOnly(msg)
                DevExpress.XtraEditors.XtraMessageBox.Show(msg, "Installation problem: Fujitsu runtime can't be loaded", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try

            RunClient()

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in Main.", ex)

        End Try

    End Sub

    ''' <summary>
    ''' The rest of Main once its checks have passed, logging has started and the COBOL runtime is
    ''' loaded: runs the main form with the process's arguments, then cleans up after it closes.
    ''' </summary>
    Public Sub RunClient()
        Try
            ' The field is assigned before Run so that MdiMainFrm does not end the process. Run
            ' blocks until the main form closes.
            mMdiMainFrm = New mdiMain()
            Application.Run(MdiMainFrm)

            Try
                ' Runs after the message loop ends. Failures are ignored so that process cleanup
                ' and the restart still happen.
                JMPCINT3()
            Catch ex As Exception
            End Try

            'Now kill any processes started that we didn't;
            'explicitly ask to be on the LOTUS platform.
            '(These are processes which were shelled but
            'not necessarily called for by the Autolaunch
            'and therefore are not "managed".

            ' use linq but still keep outer List type for this code 10/12/2015
            ' this code may never be executed, since the shell launch for a process might not end for a long long time
            ' see the VB 0x80020101 c++ error in the event log after LOTUS exits. 


            '1/28/2016- The list may never be cleared up fully since individual processes are started from this program
            'run the program kill them,
            Dim KillList As New List(Of Process)
            ' The list is copied under the lock, so the lock is not held while killing and other
            ' threads can change the shared list without breaking this loop.
            SyncLock cUtils.ProcsToKillIfNecessary
                For Each AKillProc As Process In cUtils.ProcsToKillIfNecessary
                    KillList.Add(AKillProc)
                Next
            End SyncLock


            For Each AKillProc As Process In KillList
                Try

                    ' Kill throws if the process has already exited. Each process gets up to 500
                    ' ms to exit before moving on.
                    AKillProc.Kill()
                    AKillProc.WaitForExit(500)

                Catch ex As Exception
                    'continue with other processes
                End Try
            Next

            '10/20/2011 Some reloading of the MDI app
            'is required since some theme characteristics 
            'seem to overlap and affect the Managers and Config
            If mProcessingUpdates Then Shell(System.AppDomain.CurrentDomain.BaseDirectory & "\Draderex.exe """ & connArgs & """", AppWinStyle.NormalFocus)

            GarreFenDlg.LogMessage("Normal end of program.")

            ' Flushes queued log records before the process exits.
            GarreFenDlg.DeQueLogFileRecords()

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in Main.", ex)

        End Try

    End Sub

    ' This code was copied from VB2008 Express form generated code.  
    Private Sub GlobalExceptionHandler(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        Try
            Dim ex As Exception
            Dim exceptMsg As String
            'Assume the Exception is an Exception
            ex = DirectCast(e.ExceptionObject, Exception)
            exceptMsg = ""
            If Not oUtils Is Nothing Then
                exceptMsg = oUtils.GetStackTrace()
            End If
            Dim exTemp As System.Exception
            exTemp = CType(e.ExceptionObject, System.Exception)
            ' One report is made per level of the InnerException chain. Each report uses the
            ' exception at the current level, and exceptMsg gains that level's inner exception
            ' text on every pass.
            Do While (Not (exTemp) Is Nothing)
                ex = exTemp
                'Get the current exception's stack trace information.
                If ex.InnerException IsNot Nothing Then
                    exceptMsg = exceptMsg + vbCrLf + "Inner Exception: " & vbCrLf + ex.InnerException.Message + vbCrLf + ex.InnerException.StackTrace

                    ' While DoingGarbageCollection is set, errors are only logged, with no modal
                    ' dialog.
                    If (cUtils.DoingGarbageCollection) Then
                        'Don't display a modal msgbox...just log it and move on.


                        GarreFenDlg.LogMessage("Unhandled Exception - " + exceptMsg + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)

                    Else
                        GarreFenDlg.ShowError("Unhandled Exception" + vbCrLf + exceptMsg, ex)
                    End If

                Else
                    'Just throw regular message(There is no inner exception.)
                    If (cUtils.DoingGarbageCollection) Then
                        'Don't display a modal msgbox...just log it and move on.


                        GarreFenDlg.LogMessage("Unhandled Exception - " + exceptMsg + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)

                    Else
                        GarreFenDlg.ShowError("Unhandled Exception" + vbCrLf + exceptMsg, ex)
                    End If


                End If
                exTemp = exTemp.InnerException
            Loop
        Catch exc As Exception
            GarreFenDlg.ShowError("An error occurred in ExceptionHandler", exc)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Application.ThreadException is raised for exceptions that escape Windows Forms event
    ''' handlers on the thread running the message loop.
    ''' </summary>
    Private Sub GlobalThreadHandler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Try
            Dim ex As Exception
            Dim exceptMsg As String
            'Assume the Exception is an Exception
            ex = e.Exception
            exceptMsg = ""
            If Not oUtils Is Nothing Then
                exceptMsg = oUtils.GetStackTrace()
            End If
            Dim exTemp As System.Exception
            exTemp = e.Exception
            ' Same per-level reporting as GlobalExceptionHandler.
            Do While (Not (exTemp) Is Nothing)
                ex = exTemp
                'Get the current exception's stack trace information.
                If ex.InnerException IsNot Nothing Then
                    exceptMsg = exceptMsg + vbCrLf + "Inner Exception: " & vbCrLf + ex.InnerException.Message + vbCrLf + ex.InnerException.StackTrace

                    If (cUtils.DoingGarbageCollection) Then
                        'Don't display a modal msgbox...just log it and move on.

                        GarreFenDlg.LogMessage("Unhandled Threading Error - " + exceptMsg + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)

                    Else
                        GarreFenDlg.ShowError("Unhandled Threading Error" + vbCrLf + exceptMsg, ex)
                    End If

                Else
                    'Just throw regular message(There is no inner exception.)
                    If (cUtils.DoingGarbageCollection) Then
                        'Don't display a modal msgbox...just log it and move on.

                        GarreFenDlg.LogMessage("Unhandled Threading Error - " + exceptMsg + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)

                    Else
                        GarreFenDlg.ShowError("Unhandled Threading Error" + vbCrLf + exceptMsg, ex)
                    End If


                End If
                exTemp = exTemp.InnerException
            Loop
        Catch exc As Exception
            GarreFenDlg.ShowError("An error occurred in ThreadHandler", exc)
        Finally

        End Try
    End Sub


End Module

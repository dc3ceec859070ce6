Imports FenvoZa.Messaging  ' Email, EmailSendStatus, FenvoZa.Messaging
Imports Draderex.Utils
Imports System.Threading
Imports System.Windows.Forms
Imports System.Text   'StringBuilder
Imports System.Collections

Friend Module Utils

#Region "Constants"


#End Region ' Constants


#Region "Class Properties"

#End Region ' Class Properties


#Region "Class Procedures"

#Region "Send Mail"

    ''' <summary>
    ''' Runs on whatever thread the mail layer calls it on. SynchronizationContext.Current is read
    ''' on that thread, so the work is posted only when that thread has a context. Otherwise
    ''' SendMailComplete runs inline on the calling thread. Post does not wait for the work to
    ''' finish.
    ''' </summary>
    Private Sub SendMailComplete_Callback(ByVal lastEmailSent As Email)
        Dim syncContext As SynchronizationContext = SynchronizationContext.Current

        'Else : No async synching context.
        If Not (syncContext Is Nothing) Then
            syncContext.Post(Sub() SendMailComplete(lastEmailSent), Nothing)
        Else
            SendMailComplete(lastEmailSent)
        End If

    End Sub   'SendMailComplete_Callback

    Private Sub SendMailComplete(ByVal lastEmailSent As Email)
        Dim strRoutineName As String = "(Email) - TalmeLio Utils.SendMailComplete()"

        If lastEmailSent.SendStatus <> EmailSendStatus.esSend Then Draderex.Utils.GarreFenDlg.LogMessage(strRoutineName + " : Send Successful.")

    End Sub   'SendMailComplete

    Private Sub ShowBusyMailClientMessage()
        Dim strMessage As String =
            MailSendManager.MAPIInfo.DefaultMailClient +
            " is busy servicing another Mail Send Request. Please try to send your mail again later."

        Draderex.Utils.GarreFenDlg.LogMessage(strMessage)
    End Sub   'ShowBusyMailClientMessage

    Private Sub ShowMailClientTimeoutMessage()
        Dim strMessage As String =
            MailSendManager.MAPIInfo.DefaultMailClient +
            ", did not respond in a timely fashion. " +
            "Your mail may not have been sent. " +
            "Please try again later"

        Draderex.Utils.GarreFenDlg.LogMessage(strMessage)
    End Sub   'ShowMailClientTimeoutMessage

#End Region ' Send Mail


#Region "Zip Utilities"

    ''' <summary>
    ''' Zips the file, then mails the zip. Errors are shown through GarreFenDlg and are not rethrown
    ''' to the caller.
    ''' </summary>
    Public Sub ZipAndEMailReportFile(ByVal strPathName As String)
        '===============================================================================
        'PURPOSE:               Zip the report file
        'PARAMETERS:            strPathName -- (String)
        '                           Name (including path) of file to be zipped.
        'RETURNS:
        'ERROR CONDITIONS/HANDLING:
        'DESIGN ASSUMPTIONS:
        'ALGORITHM:
        'REVISION HISTORY:
        '===============================================================================
        Dim strZipPathName As String
        Try

            ' Zip File.
            strZipPathName = ZipFile(strPathName)
            If strZipPathName Is Nothing Then Exit Sub

            GarreFenDlg.LogMessage("TalmeLio Utils.ZipAndEMailReportFile()")

            ' Create New Email & Attach File)
            Dim emailzipfile As Email = MailSendManager.CreateMail(strZipPathName)

            ' Checked after the mail is created and before it is sent. In runaway state nothing is
            ' sent, and the runaway message takes the place of the busy message.
            If MailSendManager.RunawayState Then
                MailSendManager.ShowRunawayMessage("TalmeLio Utils.ZipAndEMailReportFile()")
                Exit Sub
            End If

            ' Send Email
            Dim blnSendSuccessful As Boolean =
                MailSendManager.SendMail(
                    emailzipfile,
                    AddressOf SendMailComplete_Callback,
                    MailSendType.AllowDuplicate)

            ' The state is read again after SendMail. A failure that leaves the manager in runaway
            ' state is therefore not reported as a busy mail client.
            If blnSendSuccessful = False AndAlso
                Not MailSendManager.RunawayState Then

                ShowBusyMailClientMessage()
            End If


        Catch ex As Exception
            GarreFenDlg.ShowError("TalmeLio.Utils - Zip And EMail Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A missing file is not an error; the method just returns. With the defaults it tries 10 times
    ''' and sleeps 250 ms after each failure, so a locked file costs about 2.5 seconds before the
    ''' exception.
    ''' </summary>
    Public Sub DeleteFile(ByVal sourceFileName As String, Optional ByVal maxRetryCount As Integer = 10, Optional ByVal secondsDelayBetweenRetry As Decimal = 0.25D)
        '===============================================================================
        'PURPOSE:               Safely delete the file.
        ' This code makes sure to wait until the file is avaiable to DELETE it. It makes
        ' sure the operation is completed reliabley.
        '
        'PARAMETERS:            sourceFileName (String)
        '                           Name of file with path preceeding.
        '
        '                       maxRetryCount (Integer)
        '                           Allows overriding of the default (10) number of file
        '                           absence retries allowed before moving on and throwing
        '                           an error
        '
        '                       secondsDelayBetweenRetry (Decimal)
        '                           Allows overriding of the default (0.25) number of seconds
        '                           between retries
        '
        'RETURNS:
        'ERROR CONDITIONS/HANDLING:
        '   Throws 'Unable to Delete the file' exception if file remains on disk
        '   afer number of retries
        '
        'DESIGN ASSUMPTIONS:
        '   Source path & file exist.
        '
        'ALGORITHM:
        'REVISION HISTORY:
        '===============================================================================

        Dim isDeleted As Boolean
        Dim count As Integer
        Dim lastException As Exception = Nothing
        Dim fileNum As Short = 0
        Dim delayMilliseconds As Integer


        If IO.File.Exists(sourceFileName) Then
            ' Continually attempt to delete the file until the file no longer 
            ' has a file handle. (File is completed.)
            ' For unmanaged resources us TRY/CATCH to test file readiness
            delayMilliseconds = CType((1000D * secondsDelayBetweenRetry), Integer)
            count = 0
            ' One file number serves every attempt. FileClose releases it before the next
            ' FileOpen.
            fileNum = FreeFile()
            isDeleted = False
            While count < maxRetryCount
                ' The exclusive open is a probe: it fails while any other handle is open on the
                ' file. It must be closed before Delete, or the delete fails against this
                ' process's own lock.
                Try
                    ' Delete the file. 
                    FileOpen(fileNum, sourceFileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    FileClose(fileNum)
                    IO.File.Delete(sourceFileName)

                    ' Setting count to the limit ends the loop after a success. The sleep runs
                    ' only after a failure.
                    count = maxRetryCount   ' Prevent retry loop and
                    isDeleted = True        ' Set success flag
                Catch ex As Exception
                    count += 1              ' Increment counter
                    lastException = ex      ' Save the exception
                    Threading.Thread.Sleep(delayMilliseconds)
                End Try  'Try
            End While  'count-While

            ' The exception carries only the last failure's message; earlier ones are dropped.
            If Not isDeleted Then
                Throw New Exception("Unable to Delete the file: " + vbCrLf + _
                                    "Source: " + sourceFileName + vbCrLf + _
                                    lastException.Message)
            End If  'Not isDeleted

        End If   'File.Exists(sourceFileName)
    End Sub   'DeleteFile

    ''' <summary>
    ''' Uses the same probe and retry scheme as DeleteFile. A missing source returns without doing
    ''' anything.
    ''' </summary>
    Public Sub RenameFile(ByVal sourceFileName As String, ByVal destFileName As String,
                                  Optional ByVal maxRetryCount As Integer = 10,
                                  Optional ByVal secondsDelayBetweenRetry As Decimal = 0.25)
        ' EXAMPLE:              filesystem.RenameFile("C:\a\b.txt", "C:\a\bb.txt")
        '===============================================================================
        'PURPOSE:               Safely rename the file.  Throws exception if file rennamed
        '                       does not exist.
        ' This code makes sure to wait until the file is avaiable to MOVE it. It makes
        ' sure the operation is completed reliabley.
        '
        'PARAMETERS:            sourceFileName (String)
        '                           Name of file with path preceeding. Does nothing if the file
        '                           doesn't exist (courtequs to users)
        '
        '                       destFileName (String)
        '                           Name of file to save to. Overwrites target if
        '                           target already exists.
        '
        '                       maxRetryCount( Integer)
        '                           Allows overriding of the default (10) number of
        '                           attempts to save.
        '
        '                       secondsDelayBetweenRetry (Decimal)
        '                           Allows overriding of the default (0.25) number of seconds
        '                           between retries
        '
        'REVISION HISTORY:
        '===============================================================================

        Dim isMoved As Boolean
        Dim count As Integer
        Dim lastException As Exception = Nothing
        Dim fileNum As Short = 0
        Dim delayMilliseconds As Integer

        If IO.File.Exists(sourceFileName) Then
            ' Continually attempt to rename the file until the file no longer 
            ' has a file handle. (File is completed.)
            ' For unmanaged resources us TRY/CATCH to test file readiness
            delayMilliseconds = CType((1000D * secondsDelayBetweenRetry), Integer)
            count = 0
            fileNum = FreeFile()
            isMoved = False
            While count < maxRetryCount
                Try
                    ' Move the file. 
                    FileOpen(fileNum, sourceFileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    FileClose(fileNum)
                    ' File.Move does not overwrite. If destFileName already exists, every attempt
                    ' fails and the method ends in the exception below.
                    IO.File.Move(sourceFileName, destFileName)

                    count = maxRetryCount   ' Prevent retry loop and
                    isMoved = True         ' Set success flag
                Catch ex As Exception
                    count += 1              ' Increment counter
                    lastException = ex      ' Save the exception
                    Threading.Thread.Sleep(delayMilliseconds)
                End Try  'Try
            End While  'count-While

            If Not isMoved Then
                Throw New Exception("Unable to Rename the file. " + vbCrLf + _
                                    "Source: " + sourceFileName + vbCrLf + _
                                    "Destination: " + destFileName + vbCrLf + _
                          lastException.Message)
            End If  'Not isMoved
        End If  'File.Exists(sourceFileName)
    End Sub

    ''' <summary>
    ''' Returns a Process that was never started when strPathName is empty, and Nothing when Start
    ''' reports no new process. Callers must check for both before reading exit data.
    ''' </summary>
    Public Function StartProcess(ByVal strPathName As String,
                                 ByVal strArguments As String,
                                 ByVal blnUseShellExecute As Boolean,
                                 Optional ByVal blnWaitOnProcess As Boolean = False,
                                 Optional ByVal pws As ProcessWindowStyle = ProcessWindowStyle.Maximized,
                                 Optional ByVal blnRedirectStandardOutput As Boolean = False
                                ) As Process
        '===============================================================================
        'PURPOSE:               Run specified program as a separate process.
        'PARAMETERS:            strPathName -- (String)
        '                           Name (including path) of program to be run.
        '                           If empty string is passed, routine assumes this is not
        '                           an error, and no program is run to create the process.
        '                       strArguments -- (String)
        '                           Command-line arguments to send to the program run as a
        '                           process.
        '                       blnUseShellExecute --(Boolean)
        '                           True means to use ShellExecute feature of the program;
        '                           false otherwise. 
        '                       blnWaitOnProcess -- (Boolean)
        '                           [Optional] True means wait for the process to run to
        '                           completion before returning from this routine; false
        '                           otherwise (i.e., don't wait for the process to run to
        '                           completion before returning from this routine). Default
        '                           behavior is NOT to wait for a process to run to
        '                           completion.
        '                           It is OK to pass True for blnWaitOnProcess and False for
        '                           blnShellExecute.
        '                       pws -- (ProcessWindowStyle)
        '                           [Optional] Default=Maximized.
        '                           Specifies the window options of a run's console. Ignored if
        '                           blnUseShellExecute = True.
        '                       blnRedirectStandardOutput(Boolean)
        '                           [Optional] True if Standard Console output is to be
        '                           re-directed; false otherwise. 
        'RETURNS:               (Process) System.Diagnostics.Process object
        '                           The calling routine is responsible for closing and
        '                           disposing of this object when finished with it.
        'ERROR CONDITIONS/HANDLING:
        'DESIGN ASSUMPTIONS:
        'ALGORITHM:
        'REVISION HISTORY:
        '===============================================================================

        Dim proc As New Process()

        ' Is there anything to run?
        If strPathName <> String.Empty Then

            ' Use Process to run command
            With proc.StartInfo
                ' Name of executable to run
                .FileName = strPathName

                ' Command line arguments for the program
                .Arguments = strArguments

                ' Don't display Exceptions triggered by the process
                .ErrorDialog = False

                ' Choose use or don't use 'shell execute'
                .UseShellExecute = blnUseShellExecute

                ' Sets the window style to use when starting the process.
                ' Ignored when UseShellExecute is True.
                .WindowStyle = pws

                ' Pass True only with blnUseShellExecute False. With shell execute on, Start
                ' throws when output is redirected.
                If blnRedirectStandardOutput Then .RedirectStandardOutput = True

            End With  'proc.StartInfo

            ' Start the process
            If Not proc.Start Then
                ' Start returns False when no new process was started, for example when shell
                ' execute hands the file to an already running process.
                proc.Close()
                Return Nothing
            End If  'Not proc.Start()

            ' Wait for the process to run to completion (if we are told to do so)
            If blnWaitOnProcess Then proc.WaitForExit()

        End If

        ' Return the newly created Process object to the calling program
        Return proc


    End Function   'StartProcess

    ''' <summary>
    ''' Runs zip.exe from the application's own folder, hidden, and waits for it. Without tfc the
    ''' zip goes beside the file: "C:\r\out.pdf" gives "C:\r\out.zip", and a name without a dot just
    ''' gains ".zip".
    ''' </summary>
    Public Function ZipFile(ByVal strPathName As String, _
                            Optional ByVal tfc As System.CodeDom.Compiler.TempFileCollection = Nothing) As String
        Dim strcmd As StringBuilder = New StringBuilder()
        Dim pos As Integer
        Dim strAppPath As String
        Dim strZipProg As String
        Dim strZipPathName As String
        Dim proc As Process  'Zip program process

        Try
            ' Ensure we can locate the Zip program
            strAppPath = Application.ExecutablePath
            ' Cuts the file name off the executable path, keeping the folder without a trailing
            ' separator (a backslash on Windows).
            pos = strAppPath.LastIndexOf(IO.Path.DirectorySeparatorChar)
            strAppPath = strAppPath.Substring(0, pos)
            strZipProg = strAppPath & IO.Path.DirectorySeparatorChar & "zip.exe"

            ' Set file names
            If Not IsNothing(tfc) Then

                ' Get Temp fileNames
                tfc.AddExtension("zip")
                ' The collection names the zip in its own folder and deletes it later with its
                ' other files, unless they are kept.
                Dim files As IEnumerator = tfc.GetEnumerator
                files.MoveNext()

                ' Set ZiPathName
                strZipPathName = files.Current

            Else
                'USE PATH AS PROVIDED
                pos = strPathName.LastIndexOf(".")
                If pos >= 0 Then
                    strAppPath = strPathName.Substring(0, pos)
                Else
                    strAppPath = strPathName
                End If
                strZipPathName = strAppPath & ".zip"
            End If

            ' Set up command line for Zip program
            strcmd.Append(" -qj ")
            ' -q keeps zip quiet and -j stores the file without its folders. The quotes keep each
            ' path with spaces as one argument.
            strcmd.Append("""" + strZipPathName + """")
            strcmd.Append(Space(1))
            strcmd.Append("""" + strPathName + """")

            ' UseShellExecute is False and wait is set, so ExitCode can be read once StartProcess
            ' returns.
            proc = StartProcess(strZipProg, strcmd.ToString(), False, True, ProcessWindowStyle.Hidden)
            If proc Is Nothing Then Throw New RVException("Failed to zip file.", -1, "Utils.ZipFile")

            ' Look for an external failure  
            If proc.ExitCode = 0 Then
                proc.Close()
                proc.Dispose()
            Else
                proc.Close()
                proc.Dispose()
                ' A nonzero exit code from zip is treated as failure.
                Throw New RVException("Failed to zip file.", -1, "Utils.ZipFile")
            End If
        Catch ex As Exception
            ' Errors stop here: they are shown, not rethrown, and Nothing is returned in place of
            ' the zip path.
            GarreFenDlg.ShowError("TalmeLio.Utils - Zip Error", ex)
            strZipPathName = Nothing
        Finally

            ' Make sure to clean up the process
            If Not proc Is Nothing Then
                proc.Close()
                proc.Dispose()
            End If

        End Try

        Return strZipPathName
    End Function

#End Region ' Zip Utilities

#End Region ' Class Procedures


End Module   ' Utils

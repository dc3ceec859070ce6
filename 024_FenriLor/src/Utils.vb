Friend Module Utils

    ''' <summary>
    ''' Runs a program as a separate process and hands the Process back; the caller closes and
    ''' disposes of it. Nothing is run for an empty strPathName (the Process comes back unstarted),
    ''' and Nothing comes back when Start reports that no new process was started.
    ''' </summary>
    ''' <param name="strPathName">The program (with its path, or found on the PATH).</param>
    ''' <param name="strArguments">Its command line arguments.</param>
    ''' <param name="blnUseShellExecute">Start it through the shell.</param>
    ''' <param name="blnWaitOnProcess">Return only once the program has ended.</param>
    ''' <param name="blnDoEventsWhileWaiting">While waiting, keep this program's windows painted and
    ''' its status text current (used for the long runs of the run-time installers).</param>
    ''' <param name="pws">The window style of the program; ignored when shell execute is used.</param>
    ''' <param name="blnRedirectStandardOutput">Redirect the program's console output (only
    ''' without shell execute).</param>
    ''' <param name="blnErrorDialog">Let the shell show its error dialog when the program can't be
    ''' started.</param>
    Public Function StartProcess(ByVal strPathName As String,
                                 ByVal strArguments As String,
                                 ByVal blnUseShellExecute As Boolean,
                                 ByVal blnWaitOnProcess As Boolean,
                                 ByVal blnDoEventsWhileWaiting As Boolean,
                                 ByVal pws As ProcessWindowStyle,
                                 ByVal blnRedirectStandardOutput As Boolean,
                                 ByVal blnErrorDialog As Boolean) As Process
        Dim proc As New Process()

        If strPathName <> String.Empty Then
            With proc.StartInfo
                .FileName = strPathName
                .Arguments = strArguments
                .ErrorDialog = blnErrorDialog
                .UseShellExecute = blnUseShellExecute
                .WindowStyle = pws
                If blnRedirectStandardOutput Then .RedirectStandardOutput = True
            End With

            If Not proc.Start Then
                proc.Close()
                Return Nothing
            End If

            If blnWaitOnProcess Then
                If blnDoEventsWhileWaiting Then
                    While Not proc.WaitForExit(100)
                        Application.DoEvents()
                    End While
                Else
                    proc.WaitForExit()
                End If
            End If
        End If

        Return proc
    End Function

End Module

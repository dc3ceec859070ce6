Imports System.IO
Imports MileVan
Imports System.Threading
Imports Draderex.Utils
Imports System.Windows.Forms
Imports System.Text
Imports System.Reflection
Imports IMainInterface
Imports SoltaVel
Imports DalreLix
Imports DevExpress.XtraEditors

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

    'THIS IS THE MDI THAT JUST HAS THE BACKGROUND OF THE SCREENS

    Private Sub ProcessServersCommand(ByVal commandParams() As String)
        Dim Command As String = ""
        Dim allParams As String = ""
        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:ProcessCommands")
            ' Once the process is closing or has hit a fatal error, every further command from the
            ' server is dropped without any reply.
            If mClosing OrElse mHasFatalError Then Exit Sub
            ' The prefix test is case-sensitive and needs at least five characters. Agent messages
            ' carry their own fields, separated by Chr(0), inside the first element, and they
            ' bypass the last-data timestamp below.
            If commandParams(0).Length > 4 AndAlso commandParams(0).Substring(0, 5) = "Agent" Then
                ProcessAgentConnectToCommand(commandParams)
            Else
                ' Only screen commands refresh the time of the last data from the server; agent
                ' traffic leaves it unchanged.
                cUtils.LastScreenDataFromServer = cUtils.GetDateTime
                ' Matching uses the upper-cased, trimmed name, so "screenmsg " and "SCREENMSG"
                ' select the same case. Until this line runs, Command is empty, so an error raised
                ' before it is reported in the Catch with a blank command name.
                Command = commandParams(0).ToUpper.Trim
                Select Case Command
                    'Yes, this is redundant when using AMS.  However, it is used by AMS 2K when it compiles this process.  
                    Case "SELECTFORMFILE"
                        ' There is no length check here: fewer than four elements raises an index
                        ' exception, which the Catch below reports along with every parameter.
                        ProcessServersSelectFormFileCommand(Me.mMdiParentForm, commandParams(1), commandParams(2), commandParams(3))
                    Case "SELECTFORM"
                        ProcessServersSelectFormCommand(commandParams)
                    Case "FUNKEYS"
                        ProcessServersFunKeysCommand(commandParams)
                    Case "FIELDERR"
                        ProcessServersFieldErrorCommand(commandParams)
                    Case "SCREENMSG"
                        ' Argument checks report back in one of two ways: SCREENMSG and FIELDATTR
                        ' send the error to the server, while SCREENREAD only shows it locally.
                        If commandParams.Length >= 2 Then
                            ScrnWriteMessage(commandParams(1))
                        Else
                            SendErrorToServer("Screen", "SCREENMSG command has missing arguments.", Me.mMenuOption & FIELD_SEP & Me.mToken & FIELD_SEP & Me.mPortNumber)
                        End If
                    Case "SCREENWRITE"
                        ProcessServersScreenWriteCommand(commandParams)
                    Case "SCREENREAD"
                        ' At least six elements are required because index 5 is read, although
                        ' index 2 is never passed on.
                        If commandParams.Length >= 6 Then
                            ProcessServersScreenReadCommand(commandParams(1), commandParams(3), commandParams(4), commandParams(5))
                        Else
                            GarreFenDlg.ShowError("SCREENREAD command has missing arguments. " & Me.mMenuOption & ", " & Me.mPortNumber)
                        End If
                    Case "FIELDATTR"
                        If commandParams.Length >= 3 Then
                            ProcessServersFieldAttrCommand(commandParams(1), commandParams(2))
                        Else
                            SendErrorToServer("Screen", "FIELDATTR command has missing arguments.", Me.mMenuOption & FIELD_SEP & Me.mToken & FIELD_SEP & Me.mPortNumber)
                        End If
                    Case "GETFIELDINFO"
                        ProcessServersGetFieldInfoCommand()
                    Case "EXIT"
                        GarreFenDlg.LogMessage("Exit (Menu Option) " & MenuOption)
                        TerminateThisClientForServerProcess()

                    Case "USERTIMEOUT"
                        'The process is shutting down so don't bother telling the server.
                        GarreFenDlg.LogMessage("UserTimeOut (Menu Option)")
                        TerminateThisClientForServerProcess()
                        ' The notice appears after termination has been started, so the user reads
                        ' it once the screen is already being closed.
                        XtraMessageBox.Show("A timeout has occurred and the Ams Screen '" & MenuOption & "' will be closed." & vbNewLine & "If the system noticed you did not do anything for a while the system will close " &
                                                "open Ams Screens to save resources. If you are going to be away from your desk for an extended period of time, you should consider closing open Menu Options " &
                                                "to keep from losing any work." &
                                                "Although this shouldn't happen, there is a chance you could lose the last transaction you were entering if you did not complete it before you left.",
                                                "Ams Screen Timeout",
                                                MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Case "ERROR"
                        ProcessServersErrorCommand(commandParams)
                    Case "SP", "SETPROPERTY"
                        ProcessServersSetPropertyCommand(commandParams)
                    Case "GETPROPERTY"
                        ProcessServersGetPropertyCommand(commandParams)
                    Case "DEFINEGRID"
                        ProcessServersDefineGridCommand(commandParams)
                    Case "PUTROWS"
                        ProcessServersPutRowsCommand(commandParams)
                    Case "PASSWORD"
                        mPassword(commandParams)
                    Case "SCREENLOCK"
                        ' The reply goes out only after the fields are locked, so the server hears
                        ' back once the lock is in place.
                        LockOrUnlockFormsControls(ClientForServerProcess.LockScreen.LockTheFields)
                        ScreenLockRet()
                    Case "BROWSE"
                        ProcessServersBrowseCommand(commandParams)
                    Case "BLOCKNEEDROWS"
                        mBlockNeedRows = True
                    Case Else
                        ' The error detail joins menu option, token and port with FIELD_SEP, the
                        ' same triple used by the other argument errors in this method.
                        SendErrorToServer("UnknownCommand", "Unknown Command '" & commandParams(0).ToUpper.TrimEnd & "' in ScreenProc:ProcessCommands", mMenuOption & FIELD_SEP & Me.mToken & FIELD_SEP & Me.mPortNumber)
                End Select
            End If
        Catch ex As Exception
            ' Builds a comma-separated copy of every parameter for the error text. The trailing ",
            ' " is stripped, and an empty array leaves allParams empty.
            For i As Int32 = 0 To commandParams.Length - 1
                allParams &= commandParams(i) & ", "
            Next
            If allParams.EndsWith(", ") Then allParams = allParams.Substring(0, allParams.Length - 2)
            ' The screen name is added to the error only when a form property extension exists.
            If Not (Me.mAmsFormPropertyExtention Is Nothing) Then
                GarreFenDlg.ShowError("An error occurred while processing command - " & Command & ": " & allParams, ex, MenuOption, Me.mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred while processing command - " & Command & ": " & allParams, ex, MenuOption)
            End If
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Exit ClientForServerProcess:ProcessCommands")
        End Try
    End Sub


    ''' <summary>
    ''' Reads field 1 as the error name, field 2 as the message, field 3 as the code and an optional
    ''' field 5 as a number; field 4 is not read. KEEPALIVE and WARNING return with the process
    ''' still open, and every other name ends in termination.
    ''' </summary>
    Private Sub ProcessServersErrorCommand(ByVal pCommandParams As String())
        Dim errorName As String
        Dim lErrorMsg As String
        Dim lErrorCode As String
        Dim lNumberString As String = ""
        Dim ex As Exception
        Try
            ' With fewer than four fields, nothing can be shown and the process is left running.
            If pCommandParams.Length < 4 Then
                XtraMessageBox.Show("There were missing arguments for the error handler. Error cannot be displayed." & vbNewLine &
                                    "Contact AMS Tech Support.", "Error Handler", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            errorName = pCommandParams(1)
            ' Five passes collapse runs of spaces. Each pass turns a run of n spaces into n/2
            ' rounded up, so 32 spaces become 16, 8, 4, 2 and then 1, while a run of 33 still ends
            ' as two spaces.
            lErrorMsg = pCommandParams(2).Replace("  ", " ").Replace("  ", " ").Replace("  ", " ").Replace("  ", " ").Replace("  ", " ")
            lErrorCode = pCommandParams(3)
            ' The number line stays empty unless a sixth element exists and is non-empty.
            If pCommandParams.Length > 5 AndAlso pCommandParams(5).Length > 0 Then lNumberString = "Error Code: " & pCommandParams(5)
            GarreFenDlg.LogMessage("Error (Menu Option) - " & errorName)
            ' If the screen had not finished loading, mMenuOptFinishedLoading is called with this
            ' instance before the error is handled.
            If mFinishedLoading = False Then
                mMenuOptFinishedLoading(Me)
            End If
            ' The type-ahead queue is stopped for every error name, including the KEEPALIVE and
            ' WARNING cases that return early.
            mTypeAhead.StopQueue(False, IntPtr.Zero, Nothing)
            ' Names are matched exactly as sent, without upper-casing.
            Select Case errorName
                Case "SYABORT"
                    'If the user decided to abort the menu option then the client for server process 
                    'doesn't have to create the client to server proc object.
                    ShutDownError = "Server Error: " & lErrorMsg & vbNewLine & lErrorCode & vbNewLine & lNumberString
                    ' The message, code and number are kept in ShutDownError on separate lines.
                    ' AbortedByServerProc is then set, and the termination after the Select
                    ' follows.
                    AbortedByServerProc = True
                Case "USERTIMEOUT"
                    XtraMessageBox.Show("A user time-out occurred and the Menu Option '" & MenuOption & "' will be shut down.")

                Case "KEEPALIVE"
                    ' A keep-alive is answered immediately and does not close the menu option.
                    SendToServer("KEEPALIVERET", "KeepAliveRet")

                    Exit Sub
                Case "WARNING"
                    GarreFenDlg.LogMessage("Server Warning - " & lErrorMsg)
                    Exit Sub
                Case Else
                    XtraMessageBox.Show(errorName & vbNewLine & "An unknown error occurred and the Menu Option '" & _
                        MenuOption & "' will be shut down", "Unknown Error Code!", MessageBoxButtons.OK)
            End Select
            ' Only SYABORT, USERTIMEOUT and unrecognised names reach this shutdown.
            TerminateThisClientForServerProcess()
        Catch ex
            If Not (Me.mAmsFormPropertyExtention Is Nothing) Then
                GarreFenDlg.ShowError("An Error occurred when attempting to handle errors.", ex, MenuOption, Me.mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An Error occurred when attempting to handle errors.", ex, MenuOption)
            End If
        End Try
    End Sub


    Private Sub ProcessAgentConnectToCommand(ByVal sCommandParams() As String)
        Try

            If mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:ProcessAgentCommands")
            Dim conv As New System.Text.ASCIIEncoding
            Dim bytConv As ByteConvOut
            ' Index 1 of the Chr(0)-separated first element is the server id and index 2 is the
            ' port the server asked for. If that port is not numeric, CInt throws and the Catch
            ' reports the error.
            Dim parts() As String = sCommandParams(0).Split(Chr(0))
            Dim ServerId As String = parts(1)
            ' The socket channel is created before the closing and proxy checks, so it exists even
            ' when the method exits on the next line.
            oAgentSocketChannelManager = TunnelMgr.CreateSockChannel(CInt(parts(2)))
            If Me.mClosing OrElse oAgentProxySvr Is Nothing Then Exit Sub
            Dim IPAddressString As String = oAgentSocketChannelManager.ListeningOnPort.ToString
            GarreFenDlg.LogMessage(String.Format("In ClientForServerProcess:ProcessAgentCommands. Server requested connect-to port {0}.  Local port is {1}", parts(2), IPAddressString))
            ' The requested port is swapped for the local listening port before the proxy is told.
            ' For example, a request for 5000 with a local port of 61234 sends the ASCII id, a
            ' zero byte, then "61234".
            parts(2) = IPAddressString
            Dim abytes() As Byte = conv.GetBytes(parts(1) & Chr(0) & parts(2))
            Dim newAgentMsg As MileVan.AgentMsg = New MileVan.AgentMsg(CByte(ProxyServer.AgentCommand.Connect_To), abytes)
            oAgentProxySvr.SendAgentCommand(newAgentMsg)
            ' The message is disposed as soon as it has been handed to the proxy.
            newAgentMsg.Dispose()

            bytConv = New ByteConvOut
            ' The reply's fields are separated by Chr(255): "AgentRet", the server id, "S" and an
            ' empty final field.
            Dim retString As String = "AgentRet" & Chr(255) & ServerId & Chr(255) & "S" & Chr(255) & ""
            Me.SendBytesToChannel(bytConv.ProcessBytes(retString, "N"))

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ClientForServerProcess.ProcessAgentCommands", ex)
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Exit ClientForServerProcess:ProcessAgentCommands")
        End Try
    End Sub
    Private Sub ScreenLockRet()
        Dim Bytes() As Byte
        Dim bytConv As New ByteConvOut
        Try
            'during the screen lock process there is no real reason to mask the input
            'when typing.  We want it to be almost invisible to the user of the system.
            Try
                ' The reply carries "Y" when the progress bar was cancelled and "N" otherwise.
                If mProgressBarCancelled Then
                    Bytes = bytConv.ProcessBytes("ScreenLockRet" & Chr(255) & "Y", "N")
                Else
                    Bytes = bytConv.ProcessBytes("ScreenLockRet" & Chr(255) & "N", "N")
                End If
                Me.SendBytesToChannel(Bytes)

                ' The flag is cleared only after a successful send. If sending throws, it stays
                ' set, so the next lock reply reports "Y" again.
                If mProgressBarCancelled Then mProgressBarCancelled = False
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in ScreenLockRet.", ex)
            End Try
        Finally
            GarreFenDlg.LogMessage("ScreenLockRet")
        End Try
    End Sub
    ''' <summary>
    ''' Loads or reuses the screen DLL the server selected and reports the outcome with a
    ''' FormFileRet message. Its fields are separated by Chr(255): status, text and the apps
    ''' directory, ending with a null character. The old-version and repeated-load-failure paths
    ''' close the process without sending FormFileRet.
    ''' </summary>
    Private Sub ProcessServersSelectFormFileCommand(ByVal parentForm As Form, ByVal FormFileName As String, ByVal version As String, ByVal pJobRequestFlag As String)
        Dim DllFileName As String = Nothing
        Dim bytConv As ByteConvOut = Nothing
        Try
            GarreFenDlg.LogMessage("ProcessServersSelectFormFileCommand: " & FormFileName & ", Port " & Me.PortNumber)
            ' The DLL path is built from the apps directory, the form file name and the version;
            ' for example, form "AB12" at version "3" gives Directory\AB12_3.DLL.
            DllFileName = mAppsPath.Directory & "\" & FormFileName & "_" & version & ".DLL"
            mFormFileName = FormFileName
            cUtils.CrntMenuOpt = mMenuOption
            cUtils.CrntFormFileName = FormFileName
            cUtils.CrntScreenName = ""
            bytConv = New ByteConvOut
            bytConv.TraceEnabled = mTraceEnabled
            ' The flag must be "Y" or "N" in either case. Any other value throws, and the Catch
            ' below sends FailedToLoad and terminates.
            Select Case pJobRequestFlag.ToUpper
                Case "Y"
                    mJobRequestFlag = True
                Case "N"
                    mJobRequestFlag = False
                Case Else
                    Throw New Exception("Unknown JobRequestFlag!")
            End Select
            ' If another version of the same form file is already loaded, the server is told and
            ' the process closes; the new DLL is not loaded.
            If IsOldVersionInMemory(FormFileName, version) Then
                SendErrorToServer("OldDllVersion", "An older version of " & Me.mMenuOption & " is currently in memory. A new version was downloaded to your PC. You will need to exit and restart AMS to run the new version.", Me.mMenuOption & FIELD_SEP & Me.mToken & FIELD_SEP & Me.mPortNumber)
                GarreFenDlg.LogMessage("ScreenProc:SelectFormFile - Old version " & Me.mMenuOption & " in memory")
                TerminateThisClientForServerProcess()
                XtraMessageBox.Show("An older version of " & Me.mMenuOption & " is currently in memory. A new version was downloaded to your PC. You will need to exit and restart AMS to run the new version.", _
                                    "Newer Version", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If

            ' A form file loaded earlier is reused from the collection, and no new assembly or
            ' instance is created.
            If Not colFormFileInfos(FormFileName) Is Nothing Then
                oCrntFormFileInfo = colFormFileInfos.Item(FormFileName).FormFile
            Else


                If System.IO.File.Exists(DllFileName) Then
                    Dim iTries As Int32 = 0
                    Dim AmsFormAssembly As [Assembly]
                    ' Loading is retried with 100 ms pauses; the eleventh failure makes iTries 11
                    ' and gives up, after about one second of waiting in all.
                    Do
                        Try
                            AmsFormAssembly = [Assembly].LoadFile(DllFileName)
                            Exit Do
                        Catch ex As Exception
                            iTries += 1
                            If iTries > 10 Then
                                GarreFenDlg.LogMessage("ProcessServersSelectFormFileCommand: FailedToLoad " & DllFileName & " " & ex.ToString)
                                mShutDownError = "The server downloaded a screen DLL to your workstation and asked that it be loaded into memory." & vbNewLine &
                                    "We are unable to do so. This is probably because of an Anti-virus configuration problem." & vbNewLine &
                                    "Please exclude the AMS Client directory from AV scans."
                                TerminateThisClientForServerProcess()
                                Exit Sub
                            End If
                            System.Threading.Thread.Sleep(100)
                        End Try
                    Loop

                    ' The entry type is FormFileName followed by ".clsMain" and is looked up
                    ' ignoring case. A missing type yields Nothing, and a type that is not a
                    ' clsModBase throws on the cast.
                    Dim FormFileClass As String = FormFileName & ".clsMain"
                    Dim newFormFileInfo As clsModBase = CType(AmsFormAssembly.CreateInstance(FormFileClass, True), IMainInterface.clsModBase)
                    If newFormFileInfo Is Nothing Then
                        GarreFenDlg.ShowError("FormFile dll failed to load.", Nothing)
                        ' A missing entry type is reported as FailedToLoad, the same status used
                        ' for load exceptions.
                        Dim Bytes() As Byte = bytConv.ProcessBytes("FormFileRet" & Chr(255) & "FailedToLoad" & Chr(255) & "FormFile " & DllFileName & " could not be loaded." & Chr(255) & mAppsPath.Directory & vbNullChar, "N")
                        Me.SendBytesToChannel(Bytes)
                        Exit Sub
                    End If

                    Dim ActiveParams(0) As Object
                    ActiveParams(0) = Me.mTraceEnabled
                    ' InitMod is invoked by reflection with the trace flag as its only argument,
                    ' before the port and module name are assigned.
                    newFormFileInfo.GetType.InvokeMember("InitMod", System.Reflection.BindingFlags.InvokeMethod, Nothing, newFormFileInfo, ActiveParams)
                    newFormFileInfo.PortNumber = mPortNumber
                    newFormFileInfo.ModName = FormFileName


                    ' The environment's auto-tab, insert-mode and select-on settings are copied
                    ' into the text box options each time a new form file is loaded.
                    draderexTextBox.mTextBoxOptions.blnAutoTab = Environ.AutoTab
                    draderexTextBox.mTextBoxOptions.blnInsertMode = Environ.InsertMode
                    draderexTextBox.mTextBoxOptions.blnSelectOn = Environ.SelectOn

                    ' The collection is checked again before Create, so an entry already present
                    ' under this name is not replaced.
                    If colFormFileInfos(FormFileName) Is Nothing Then colFormFileInfos.Create(FormFileName, newFormFileInfo)
                    oCrntFormFileInfo = newFormFileInfo
                Else
                    ' A DLL that is absent from the apps directory is reported with the
                    ' ModuleNotFound status and no termination.
                    GarreFenDlg.LogMessage("FormFileRet - FormFile NotFound - " & DllFileName)
                    Dim Bytes() As Byte = bytConv.ProcessBytes("FormFileRet" & Chr(255) & "ModuleNotFound" & Chr(255) & "Module " & _
                                                        DllFileName & " not found!" & Chr(255) & mAppsPath.Directory & vbNullChar, "N")
                    Me.SendBytesToChannel(Bytes)
                    Exit Sub
                End If


            End If
            GarreFenDlg.LogMessage("FormFileRet - Success! " & DllFileName)
            ' Status "0" marks success, for both a cached and a freshly loaded form file.
            Dim successBytes() As Byte = bytConv.ProcessBytes("FormFileRet" & Chr(255) & "0" & Chr(255) & _
                                                            "Success! Module " & DllFileName & " loaded." & Chr(255) & mAppsPath.Directory & vbNullChar, "N")
            Me.SendBytesToChannel(successBytes)
        Catch ex As Exception
            ' Any exception is reported to the server as FailedToLoad with the exception message.
            ' The stack trace is then kept in mShutDownError and the process is terminated.
            GarreFenDlg.LogMessage("SelectFormFile FailedToLoad " & DllFileName & " " & ex.ToString)
            Try
                Dim failedBytes() As Byte = bytConv.ProcessBytes("FormFileRet" & Chr(255) & _
                                                                "FailedToLoad" & Chr(255) & _
                                                                "Module " & DllFileName & " could not be loaded - " & ex.Message & Chr(255) & mAppsPath.Directory & vbNullChar, _
                                                                "N")
                Me.SendBytesToChannel(failedBytes)

                If Not (Me.mAmsFormPropertyExtention Is Nothing) Then
                    mShutDownError = "Select Form File Error. " & MenuOption & "." & Me.mAmsFormPropertyExtention.ScreenName & vbNewLine & ex.Message & vbNewLine & ex.StackTrace
                Else
                    mShutDownError = "Select Form File Error. " & MenuOption & vbNewLine & ex.Message & vbNewLine & ex.StackTrace
                End If
                TerminateThisClientForServerProcess()
            Catch x As Exception
                ' If sending the failure reply itself fails, both exceptions are kept in the
                ' shutdown message.
                mShutDownError = "Select Form File Error. An error occurred attempting to send an error to the server in ClientForServerProcess.SelectFormFile." & vbNewLine & ex.ToString & vbNewLine & x.ToString
                TerminateThisClientForServerProcess()
            End Try
        Finally
            GarreFenDlg.LogMessage("SelectFormFile (Exiting) " & FormFileName & ", Port " & Me.PortNumber)
        End Try
    End Sub

    ''' <summary>
    ''' Scans the DLLs loaded in the current AppDomain for one with the same name but a different
    ''' version. For example, the path C:\APPS\AB12_3.DLL parses as name "AB12" and version "3". It
    ''' returns True on the first such match, and False otherwise, including after an error.
    ''' </summary>
    Private Function IsOldVersionInMemory(ByVal FormFileNameToLoad As String, ByVal versionToLoad As String) As Boolean
        Dim dom As AppDomain
        Dim myAsms As [Assembly]
        Dim pos2 As Int32
        Dim fullName As String
        Dim shortname As String
        Dim oldversion As String = ""
        Dim x As Int32
        Try
            dom = [AppDomain].CurrentDomain
            For Each myAsms In dom.GetAssemblies
                ' Dynamic assemblies are skipped before Location is read, and only paths ending in
                ' .DLL are parsed.
                If myAsms.IsDynamic = False AndAlso Not myAsms.Location Is Nothing Then
                    fullName = myAsms.Location.ToString().ToUpper
                    If fullName.EndsWith(".DLL") Then
                        Dim pos As Int32 = fullName.LastIndexOf("\")
                        If pos > -1 Then
                            ' The name ends at the first underscore after the last backslash, so
                            ' "MY_FORM_3.DLL" yields the name "MY".
                            x = fullName.IndexOf("_", pos)
                            If x > -1 Then
                                ' The version runs from that underscore up to the next dot.
                                pos2 = fullName.IndexOf(".", x)
                                shortname = fullName.Substring(pos + 1, x - pos - 1)
                                oldversion = fullName.Substring(x + 1, pos2 - x - 1)
                                If shortname.ToUpper = FormFileNameToLoad.ToUpper Then
                                    ' The name is compared ignoring case, but the version is
                                    ' compared as text, exactly as it appears in the upper-cased
                                    ' path.
                                    If oldversion <> versionToLoad Then Return True
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' After an error is shown, the function falls through and returns False.
            If Not (Me.mAmsFormPropertyExtention Is Nothing) Then
                GarreFenDlg.ShowError("An error occurred in checking for an old version of a dll in memory.", ex, MenuOption, Me.mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in checking for an old version of a dll in memory.", ex, MenuOption)
            End If
        End Try
    End Function
End Class

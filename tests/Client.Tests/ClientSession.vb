' Test fixture: the DRADEREX server stand-in (bin/DraderexServer.exe on a temp copy of its sample data)
' and the client started behind its install check (bin/Client Host.exe, which does what modMain.Main
' does after its checks) with the arguments a user would give. The client is seen and driven through
' the host's probe commands; both processes are stopped by their process ids.
Public NotInheritable Class ClientSession
    Implements IDisposable

    Public Const Address As String = "127.0.0.1"
    Public Const Company As String = "DEMO"
    Public Const User As String = "ADMIN"
    Public Const Password As String = "admin1"

    Private Shared ReadOnly s_Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly m_Server As ServerProcess
    Private ReadOnly m_Clients As New List(Of Process)
    Private m_Client As Process
    Private m_Replies As BlockingCollection(Of String)

    Public ReadOnly Property DataFolder As String

    ''' <summary>The arguments of a user signing on: IP, PORT, COMPANY, USER and PW.</summary>
    Public Shared Function SignOnArguments(Optional ByVal pw As String = Password, Optional ByVal userID As String = User) As String()
        Return {"IP=" & Address, "PORT=50001", "COMPANY=" & Company, "USER=" & userID, "PW=" & pw}
    End Function

    ''' <summary>Starts the server on a copy of its sample data, with these settings lines added, and
    ''' waits until it listens.</summary>
    Public Sub New(ByVal ParamArray extraSettings As String())
        DataFolder = Path.Combine(Path.GetTempPath(), "ClientTests-" & Guid.NewGuid().ToString("N"))
        Dim sample = Path.GetFullPath(Path.Combine(s_Bin, "..", "stubs", "DraderexServer", "SampleData"))
        For Each file In Directory.GetFiles(sample, "*", SearchOption.AllDirectories)
            Dim target = Path.Combine(DataFolder, file.Substring(sample.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            IO.File.Copy(file, target)
        Next
        ' The install folder holds Updates\ and Users\, which the launcher makes.
        Directory.CreateDirectory(Path.Combine(s_Bin, "Updates"))
        Directory.CreateDirectory(Path.Combine(s_Bin, "Users"))

        File.AppendAllLines(Path.Combine(DataFolder, "settings.txt"), extraSettings)
        m_Server = New ServerProcess(DataFolder, True)
    End Sub

    Private Shared Function Start(ByVal program As String, ByVal arguments As String, ByVal onLine As DataReceivedEventHandler) As Process
        Dim info As New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, """" & Path.Combine(s_Bin, program) & """ " & arguments)
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.WorkingDirectory = s_Bin
        Dim started As New Process With {.StartInfo = info}
        AddHandler started.OutputDataReceived, onLine
        AddHandler started.ErrorDataReceived, onLine
        started.Start()
        started.BeginOutputReadLine()
        started.BeginErrorReadLine()
        Return started
    End Function

    Public Function ServerLogged(ByVal text As String) As Boolean
        Return m_Server.HasLine(text)
    End Function

    Public Function ServerLogCount(ByVal text As String) As Integer
        Return m_Server.LineCount(text)
    End Function

    ''' <summary>An operator command on the server's console (drop, keepalive, error ..., expire ...).</summary>
    Public Sub ServerCommand(ByVal line As String)
        m_Server.Command(line)
    End Sub

    ''' <summary>Starts a client with these arguments; it becomes the one the probes go to.</summary>
    Public Sub StartClient(ByVal ParamArray args As String())
        Dim replies As New BlockingCollection(Of String)
        m_Replies = replies
        m_Client = Start("Client Host.exe", String.Join(" ", args.Select(Function(a) """" & a & """")),
                         Sub(sender, e)
                             If e.Data IsNot Nothing AndAlso (e.Data.StartsWith("= ") OrElse e.Data.StartsWith("! ")) Then replies.Add(e.Data)
                         End Sub)
        m_Clients.Add(m_Client)
        m_SignOnsSeen = 0
    End Sub

    ''' <summary>Starts a client with the sign-on arguments and waits until it is signed on.</summary>
    Public Sub SignOn()
        StartClient(SignOnArguments())
        WaitSignedOn()
    End Sub

    ''' <summary>Waits until the client is signed on and has finished the sign-on's server commands
    ''' (its log shows the delivery start left).</summary>
    Public Sub WaitSignedOn()
        WaitFor(Function() Query("mdiMain.UserSignedIn") = "True" AndAlso Query("mdiMain.tvMenu.Nodes.Count") <> "0", "the client to sign on")
        WaitFor(Function() ClientLogCount("Leave mdiMain:ProcessServersStartDeliveryCommand") > m_SignOnsSeen, "the sign-on to finish")
        m_SignOnsSeen = ClientLogCount("Leave mdiMain:ProcessServersStartDeliveryCommand")
    End Sub

    Private m_SignOnsSeen As Integer

    Public Function ClientLogCount(ByVal text As String) As Integer
        Dim log = ClientLog()
        Dim count = 0
        Dim at = log.IndexOf(text, StringComparison.Ordinal)
        While at >= 0
            count += 1
            at = log.IndexOf(text, at + text.Length, StringComparison.Ordinal)
        End While
        Return count
    End Function


    ''' <summary>A probe command (see the host's ClientProbe); its reply text, or Nothing while no
    ''' window is open yet.</summary>
    Public Function Probe(ByVal command As String) As String
        If m_Client.HasExited Then Throw New InvalidOperationException("The client has ended.")
        m_Client.StandardInput.WriteLine(command)
        m_Client.StandardInput.Flush()
        Dim reply As String = Nothing
        If Not m_Replies.TryTake(reply, 30000) Then Throw New TimeoutException("The client did not answer " & command)
        If reply.StartsWith("! ") Then
            If reply.Contains("No window is open yet") Then Return Nothing
            Throw New InvalidOperationException(command & ": " & reply.Substring(2))
        End If
        Return reply.Substring(2)
    End Function

    Public Function Query(ByVal path As String) As String
        Return Probe("get " & path)
    End Function

    Public Sub SetText(ByVal path As String, ByVal text As String)
        Probe("set " & path & ".Text " & text)
    End Sub

    Public Sub Click(ByVal path As String)
        Probe("click " & path)
    End Sub

    ''' <summary>Types the text into the status bar's command box and presses Enter.</summary>
    Public Sub TypeCommand(ByVal text As String)
        ' As a user can: once no dialog holds the main window (its modal loop may run on hidden).
        WaitFor(Function() Query("mdiMain.Enabled") = "True", "the main window to take keys")
        SetText("mdiMain.StatusBarMdiMain1.cboCommandBar", text)
        Probe("key mdiMain.StatusBarMdiMain1.cboCommandBar Enter")
    End Sub

    ''' <summary>The visible forms and the dialogs still in their modal loop, as "Type:Text" joined by " | ".</summary>
    Public Function Forms() As String
        Return If(Probe("forms"), "")
    End Function

    Public Function FormOpen(ByVal typeName As String) As Boolean
        Return Forms().Split("|"c).Any(Function(f) f.Trim().StartsWith(typeName & ":"))
    End Function

    Public Sub WaitForForm(ByVal typeName As String)
        WaitFor(Function() FormOpen(typeName), "the " & typeName & " window; open: " & Forms())
    End Sub

    ''' <summary>Clicks a button of the open message box (0 = the first, e.g. Yes).</summary>
    Public Sub AnswerMessageBox(ByVal button As Integer)
        WaitForForm("MessageBoxForm")
        Click("MessageBoxForm.buttons(" & button & ")")
    End Sub

    ''' <summary>Closes the message box of this caption that a typed command shows, with its first
    ''' button, then waits until the command has ended (it clears the command box): text typed before
    ''' that is cleared with it.</summary>
    Public Sub CloseCommandMessage(ByVal caption As String)
        WaitForForm("MessageBoxForm")
        Assert.Equal(caption, Query("MessageBoxForm.Text"))
        AnswerMessageBox(0)
        WaitFor(Function() Not FormOpen("MessageBoxForm"), "the message to close")
        WaitFor(Function() Query("mdiMain.StatusBarMdiMain1.cboCommandBar.Text") = "", "the command to end")
    End Sub

    ''' <summary>Moves or presses the X pointer, as a user's mouse does (xdotool's commands).</summary>
    Public Shared Sub Pointer(ByVal xdotoolArguments As String)
        Using xdotool = Process.Start("xdotool", xdotoolArguments)
            xdotool.WaitForExit()
        End Using
    End Sub

    ''' <summary>Types a file name into the open file dialog and accepts it.</summary>
    Public Sub ChooseFile(ByVal fileName As String)
        WaitForForm("DialogForm")
        Probe("set DialogForm.owner.fileNameComboBox.Text " & fileName)
        Click("DialogForm.owner.openSaveButton")
        WaitFor(Function() Not FormOpen("DialogForm"), "DialogForm to close")
        Assert.False(FormOpen("GarreFenFrm"), "An error dialog is open.")
    End Sub

    Public Function ClientLog() As String
        Dim fileName = Probe("log")
        Using reader As New StreamReader(New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Function ClientEnded(ByVal milliseconds As Integer) As Boolean
        Return m_Client.WaitForExit(milliseconds)
    End Function

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal milliseconds As Integer = 60000)
        Dim watch = Stopwatch.StartNew()
        Dim failure As Exception = Nothing
        While watch.ElapsedMilliseconds < milliseconds
            Try
                If condition() Then Return
            Catch ex As InvalidOperationException
                failure = ex
            End Try
            Thread.Sleep(250)
        End While
        Throw New TimeoutException("Waited in vain for " & what & If(failure Is Nothing, "", " (" & failure.Message & ")"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each started In m_Clients
            Try
                If Not started.HasExited Then Process.GetProcessById(started.Id).Kill()
                started.WaitForExit(5000)
            Catch ex As Exception
                ' Already gone.
            End Try
        Next
        m_Server.Dispose()
    End Sub

End Class

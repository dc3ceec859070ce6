' Stand-in for the DRADEREX server: its side of the client's agent (010 MileVan). The server asks for
' the agent with the record
'   Agent NUL handle id NUL port
' on a channel (the client's delivery channel, or a menu option's channel); the client opens a local
' socket channel of the tunnel to that port and has its agent connect to it. Over that connection the
' server sends the agent's commands and checks each answer (the agent message: Int16 length of type and
' payload, type byte C/S/D/E, payload; see MileVan CommandProcessor for who answers what).
'
' The commands are the lines of the data folder's command list (setting Agent.Commands, default
' Agent.txt), read when the request goes out: one agent command a line, e.g.
'   HOSTNAME
'   DIR "/tmp/some folder" ATTR
'   GETFILE /tmp/a.txt CRLF
'   PUTFILE %INBOX%\Welcome.txt < Deliveries/Welcome.txt
' "< file" names the data-folder file whose bytes PUTFILE, PRINT and PRINTEX get (PUTFILE ZIPPED: a
' zip of it; CRLF: a data message a line). %INBOX% is the signed-on user's inbox folder (as the client
' named it in SignonRet). Files GETFILE brings are kept in the data folder's Received folder (ZIPPED:
' unzipped). Each command and its result is logged as "Agent <handle> #<n> <command>: <result>", with
' the results OK, answered <text>, row <entry>, received <n> bytes into <file>, refused: <error>,
' failed: <error>; then "Agent <handle> done".
'
' Settings: Agent.RequestPort (default 50010) - a channel opened to this port plays a menu option whose
' program hands its work to the agent: it sends the request at once, runs the command list and closes
' the channel when done. Agent.Ports (default 50200-50299) - the ports named in requests.
' Agent.ReplySeconds (default 60) - how long an answer may take.
' Another service asks for the agent on its own channel with AgentService.SendRequest.

Public NotInheritable Class AgentService

    Public Const DefaultRequestPort As Integer = 50010

    Private Shared s_LastHandle As Integer
    Private Shared s_NextPortIndex As Integer

    Private Sub New()
    End Sub

    Public Shared Function RequestPortOf(ByVal settings As ServerSettings) As Integer
        Return Integer.Parse(settings.Value("Agent.RequestPort", DefaultRequestPort.ToString()))
    End Function

    ''' <summary>
    ''' Asks the client on this channel for the agent: a port is opened for the agent's connection, on
    ''' which the job runs, and the Agent record naming it is sent. Returns the request's handle id.
    ''' </summary>
    Public Shared Function SendRequest(ByVal channel As ServerChannel, ByVal records As ChannelRecords, ByVal job As AgentJob) As String
        Dim handle = "A" & Interlocked.Increment(s_LastHandle).ToString()
        job.Handle = handle
        Dim port = NextPort(channel.Settings)
        Dim services = channel.Session.Server.Services
        services.Register(port, Function()
                                    services.Unregister(port)
                                    Return New AgentConnection(job)
                                End Function)
        records.Send("Agent" & Chr(0) & handle & Chr(0) & port.ToString())
        TunnelServer.Log("Agent request {0} sent on channel {1}: port {2}, {3} command(s).", handle, channel.Number, port, job.Commands.Count)
        Return handle
    End Function

    Private Shared Function NextPort(ByVal settings As ServerSettings) As Integer
        Dim range = settings.Value("Agent.Ports", "50200-50299").Split("-"c)
        Dim first = Integer.Parse(range(0))
        Dim last = If(range.Length > 1, Integer.Parse(range(1)), first)
        Return first + (Interlocked.Increment(s_NextPortIndex) - 1) Mod (last - first + 1)
    End Function

End Class

''' <summary>The commands one agent connection runs, and where their files come from and go.</summary>
Public Class AgentJob

    Public Class AgentCommand
        ''' <summary>The command as the agent gets it.</summary>
        Public Property Text As String
        ''' <summary>The data-folder file whose bytes the command gets, or Nothing.</summary>
        Public Property DataFile As String
    End Class

    Public Property Handle As String
    Public ReadOnly Property Commands As New List(Of AgentCommand)
    Public Property Settings As ServerSettings
    ''' <summary>Called when the job has run, with the number of commands that went well.</summary>
    Public Property Finished As Action(Of Integer)

    ''' <summary>The command list of the data folder (setting Agent.Commands), %INBOX% put in from the sign-on.</summary>
    Public Shared Function Load(ByVal settings As ServerSettings, ByVal signOn As ServerUsers.SignOn) As AgentJob
        Dim job As New AgentJob With {.Settings = settings}
        Dim listFile = Path.Combine(settings.DataFolder, settings.Value("Agent.Commands", "Agent.txt"))
        If Not File.Exists(listFile) Then Return job
        For Each rawLine In File.ReadAllLines(listFile)
            Dim line = rawLine.Trim()
            If line.Length = 0 OrElse line.StartsWith("#") Then Continue For
            If line.Contains("%INBOX%") Then
                If signOn Is Nothing OrElse String.IsNullOrEmpty(signOn.InboxPath) Then
                    TunnelServer.Log("Agent command skipped, no signed-on user's inbox: {0}", line)
                    Continue For
                End If
                line = line.Replace("%INBOX%", signOn.InboxPath)
            End If
            Dim command As New AgentCommand With {.Text = line}
            Dim dataAt = line.LastIndexOf(" < ", StringComparison.Ordinal)
            If dataAt > 0 Then
                command.Text = line.Substring(0, dataAt).Trim()
                command.DataFile = Path.Combine(settings.DataFolder, line.Substring(dataAt + 3).Trim())
            End If
            job.Commands.Add(command)
        Next
        Return job
    End Function

End Class

''' <summary>
''' The service of Agent.RequestPort: a menu option whose program has the agent do the data folder's
''' command list. Registered in Program.
''' </summary>
Public Class AgentRequestService
    Implements IChannelService

    Private m_Channel As ServerChannel
    Private m_Records As ChannelRecords

    Public Sub Open(ByVal channel As ServerChannel) Implements IChannelService.Open
        m_Channel = channel
        m_Records = New ChannelRecords(channel, AddressOf Process)
    End Sub

    Public Sub Opened() Implements IChannelService.Opened
        Dim job = AgentJob.Load(m_Channel.Settings, ServerUsers.SignOnOf(m_Channel.Session))
        job.Finished = Sub(count) m_Channel.Close()
        AgentService.SendRequest(m_Channel, m_Records, job)
    End Sub

    Public Sub DataReceived(ByVal data As Byte()) Implements IChannelService.DataReceived
        Try
            m_Records.DataReceived(data)
        Catch ex As Exception
            TunnelServer.Log("Agent channel {0}: {1} The channel is closed.", m_Channel.Number, ex.Message)
            m_Channel.Close()
        End Try
    End Sub

    Public Sub Closed() Implements IChannelService.Closed
    End Sub

    Private Sub Process(ByVal fields As String())
        TunnelServer.Log("Agent channel {0}: received {1}.", m_Channel.Number, String.Join("|", fields))
    End Sub

End Class

''' <summary>The agent's connection for one request: runs the job's commands and checks each answer.</summary>
Public Class AgentConnection
    Implements IChannelService

    Private Const MsgCommand As Byte = &H43
    Private Const MsgStatus As Byte = &H53
    Private Const MsgData As Byte = &H44
    Private Const MsgDataEnd As Byte = &H45
    Private Const MaxDataBytes As Integer = 4092

    Private ReadOnly m_Job As AgentJob
    Private ReadOnly m_Received As New List(Of Byte)
    Private m_Channel As ServerChannel
    Private m_Closed As Boolean
    Private m_ReplyMilliseconds As Integer

    Public Sub New(ByVal job As AgentJob)
        m_Job = job
    End Sub

    Public Sub Open(ByVal channel As ServerChannel) Implements IChannelService.Open
        m_Channel = channel
        m_ReplyMilliseconds = Integer.Parse(channel.Settings.Value("Agent.ReplySeconds", "60")) * 1000
    End Sub

    Public Sub Opened() Implements IChannelService.Opened
        TunnelServer.Log("Agent {0} connected on channel {1}.", m_Job.Handle, m_Channel.Number)
        Dim worker As New Thread(AddressOf Run)
        worker.IsBackground = True
        worker.Name = "Agent " & m_Job.Handle
        worker.Start()
    End Sub

    Public Sub DataReceived(ByVal data As Byte()) Implements IChannelService.DataReceived
        SyncLock m_Received
            m_Received.AddRange(data)
            Monitor.PulseAll(m_Received)
        End SyncLock
    End Sub

    Public Sub Closed() Implements IChannelService.Closed
        SyncLock m_Received
            m_Closed = True
            Monitor.PulseAll(m_Received)
        End SyncLock
    End Sub

    Private Sub Run()
        Dim good = 0
        For index = 0 To m_Job.Commands.Count - 1
            Dim command = m_Job.Commands(index)
            Dim prefix = String.Format("Agent {0} #{1} {2}: ", m_Job.Handle, index + 1, command.Text)
            Try
                If RunCommand(command, prefix) Then good += 1
            Catch ex As Exception
                TunnelServer.Log("{0}no answer: {1}", prefix, ex.Message)
                Exit For
            End Try
        Next
        TunnelServer.Log("Agent {0} done: {1} of {2} command(s) went well.", m_Job.Handle, good, m_Job.Commands.Count)
        m_Channel.Close()
        If m_Job.Finished IsNot Nothing Then m_Job.Finished.Invoke(good)
    End Sub

    ''' <summary>Sends the command, takes its answers as its kind calls for, logs the result; True when it went well.</summary>
    Private Function RunCommand(ByVal command As AgentJob.AgentCommand, ByVal prefix As String) As Boolean
        Dim words = SplitWords(command.Text)
        Dim mnemonic = If(words.Count > 0, words(0).ToUpperInvariant(), "")
        Send(MsgCommand, Text.Encoding.ASCII.GetBytes(command.Text))
        Dim reply = Receive()
        Select Case mnemonic
            Case "HOSTNAME", "VERSION"
                If reply.Key = MsgData Then
                    TunnelServer.Log("{0}answered {1}", prefix, Text.Encoding.ASCII.GetString(reply.Value))
                    Return True
                End If
            Case "DIR", "GETFILE"
                Dim content As New List(Of Byte)
                Dim rows = 0
                While reply.Key = MsgData
                    rows += 1
                    If mnemonic = "DIR" Then
                        TunnelServer.Log("{0}row {1}", prefix, Text.Encoding.ASCII.GetString(reply.Value).Replace(Chr(0), "\0"))
                    Else
                        content.AddRange(reply.Value)
                        If words.Skip(2).Contains("CRLF", StringComparer.OrdinalIgnoreCase) Then content.AddRange({13, 10})
                    End If
                    reply = Receive()
                End While
                If reply.Key = MsgDataEnd Then
                    If mnemonic = "DIR" Then
                        TunnelServer.Log("{0}OK, {1} row(s)", prefix, rows)
                    Else
                        Dim kept = KeepReceivedFile(words, content.ToArray())
                        TunnelServer.Log("{0}received {1} bytes into {2}", prefix, New FileInfo(kept).Length, kept)
                    End If
                    Return True
                End If
            Case "PUTFILE", "PRINT", "PRINTEX"
                If reply.Key = MsgStatus AndAlso reply.Value.Length = 0 Then
                    Dim sent = SendData(mnemonic, words, command.DataFile)
                    reply = Receive()
                    If reply.Key = MsgStatus AndAlso reply.Value.Length = 0 Then
                        TunnelServer.Log("{0}OK, {1} bytes sent", prefix, sent)
                        Return True
                    End If
                    If reply.Key = MsgStatus Then
                        TunnelServer.Log("{0}failed: {1}", prefix, Text.Encoding.ASCII.GetString(reply.Value))
                        ' After a failure the agent may add a second (empty) status.
                        Try
                            Receive(1000)
                        Catch ex As TimeoutException
                        End Try
                        Return False
                    End If
                End If
            Case Else
                If reply.Key = MsgStatus AndAlso reply.Value.Length = 0 Then
                    TunnelServer.Log("{0}OK", prefix)
                    Return True
                End If
        End Select
        If reply.Key = MsgStatus Then
            TunnelServer.Log("{0}refused: {1}", prefix, Text.Encoding.ASCII.GetString(reply.Value))
        Else
            TunnelServer.Log("{0}unexpected answer of type {1}", prefix, ChrW(reply.Key))
        End If
        Return False
    End Function

    ''' <summary>Sends the data file's bytes as the command wants them, then the data-end message.</summary>
    Private Function SendData(ByVal mnemonic As String, ByVal words As List(Of String), ByVal dataFile As String) As Integer
        Dim bytes As Byte() = {}
        If dataFile IsNot Nothing Then bytes = File.ReadAllBytes(dataFile)
        Dim options = words.Skip(2).Select(Function(w) w.ToUpperInvariant()).ToList()
        Dim sent = 0
        If mnemonic = "PUTFILE" AndAlso options.Contains("CRLF") Then
            Dim lines = Text.Encoding.ASCII.GetString(bytes).Replace(vbCrLf, vbLf).Split(CChar(vbLf)).ToList()
            If lines.Count > 0 AndAlso lines(lines.Count - 1).Length = 0 Then lines.RemoveAt(lines.Count - 1)
            For Each line In lines
                Send(MsgData, Text.Encoding.ASCII.GetBytes(line))
                sent += line.Length
            Next
        Else
            If mnemonic = "PUTFILE" AndAlso options.Contains("ZIPPED") AndAlso dataFile IsNot Nothing Then bytes = Zip(dataFile)
            For offset = 0 To bytes.Length - 1 Step MaxDataBytes
                Send(MsgData, bytes.Skip(offset).Take(MaxDataBytes).ToArray())
            Next
            sent = bytes.Length
        End If
        Send(MsgDataEnd, {})
        Return sent
    End Function

    Private Shared Function Zip(ByVal fileName As String) As Byte()
        Using memory As New MemoryStream()
            Using archive As New IO.Compression.ZipArchive(memory, IO.Compression.ZipArchiveMode.Create, True)
                Using entry = archive.CreateEntry(Path.GetFileName(fileName)).Open()
                    Dim bytes = File.ReadAllBytes(fileName)
                    entry.Write(bytes, 0, bytes.Length)
                End Using
            End Using
            Return memory.ToArray()
        End Using
    End Function

    ''' <summary>Keeps what GETFILE brought in the Received folder, under the name the command asked for.</summary>
    Private Function KeepReceivedFile(ByVal words As List(Of String), ByVal content As Byte()) As String
        Dim folder = Path.Combine(m_Job.Settings.DataFolder, "Received")
        Directory.CreateDirectory(folder)
        Dim name = If(words.Count > 1, words(1).Replace("\"c, "/"c), "file")
        Dim target = Path.Combine(folder, Path.GetFileName(name))
        If words.Skip(2).Contains("ZIPPED", StringComparer.OrdinalIgnoreCase) Then
            Using archive As New IO.Compression.ZipArchive(New MemoryStream(content), IO.Compression.ZipArchiveMode.Read)
                Using entry = archive.Entries(0).Open(), output = File.Create(target)
                    entry.CopyTo(output)
                End Using
            End Using
        Else
            File.WriteAllBytes(target, content)
        End If
        Return target
    End Function

    Private Sub Send(ByVal type As Byte, ByVal payload As Byte())
        Dim message(2 + payload.Length) As Byte
        BitConverter.GetBytes(CShort(payload.Length + 1)).CopyTo(message, 0)
        message(2) = type
        payload.CopyTo(message, 3)
        m_Channel.Send(message)
    End Sub

    ''' <summary>The next agent message: its type and payload.</summary>
    Private Function Receive(Optional ByVal milliseconds As Integer = 0) As KeyValuePair(Of Byte, Byte())
        If milliseconds = 0 Then milliseconds = m_ReplyMilliseconds
        Dim deadline = DateTime.UtcNow.AddMilliseconds(milliseconds)
        SyncLock m_Received
            Do
                If m_Received.Count >= 3 Then
                    Dim length As Integer = BitConverter.ToInt16(m_Received.ToArray(), 0)
                    If length < 1 Then Throw New InvalidDataException("Invalid agent message length " & length & ".")
                    If m_Received.Count >= 2 + length Then
                        Dim type = m_Received(2)
                        Dim payload = m_Received.GetRange(3, length - 1).ToArray()
                        m_Received.RemoveRange(0, 2 + length)
                        Return New KeyValuePair(Of Byte, Byte())(type, payload)
                    End If
                End If
                If m_Closed Then Throw New IOException("The agent's connection was closed.")
                Dim left = deadline - DateTime.UtcNow
                If left <= TimeSpan.Zero Then Throw New TimeoutException("The agent did not answer in time.")
                Monitor.Wait(m_Received, left)
            Loop
        End SyncLock
    End Function

    ''' <summary>The words of a command: runs of characters between blanks, or text in double quotes.</summary>
    Private Shared Function SplitWords(ByVal text As String) As List(Of String)
        Dim words As New List(Of String)
        Dim word As New Text.StringBuilder()
        Dim quoted = False, inWord = False
        For Each c In text
            If c = """"c Then
                quoted = Not quoted
                inWord = True
            ElseIf Char.IsWhiteSpace(c) AndAlso Not quoted Then
                If inWord Then words.Add(word.ToString())
                word.Clear()
                inWord = False
            Else
                word.Append(c)
                inWord = True
            End If
        Next
        If inWord Then words.Add(word.ToString())
        Return words
    End Function

End Class

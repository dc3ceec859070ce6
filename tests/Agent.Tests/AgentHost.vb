''' <summary>
''' Test fixture: the server stand-in as a process, a tunnel to it, and the client host's side of the
''' agent as mdiMain sets it up at sign-on (an AgentProxyServer on 127.0.0.1). Run plays an agent job:
''' the commands become the server's command list, a channel to the agent option's port brings the
''' server's Agent request, which is answered as mdiMain.ProcessAgentCommands answers it.
''' </summary>
Public NotInheritable Class AgentHost
    Implements IDisposable

    Public ReadOnly Property Server As New ServerProcess("Agent.ReplySeconds=30")
    Public ReadOnly Property Tunnel As New TunnelManager()
    Public ReadOnly Property Proxy As New AgentProxyServer()
    Public ReadOnly Property MenuChannel As ClientChannelManager
    ''' <summary>A folder of the test's own for the agent's files.</summary>
    Public ReadOnly Property Folder As String = Path.Combine(Path.GetTempPath(), "AgentTest-" & Guid.NewGuid().ToString("N"))
    Private m_Commands As String()

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Tunnel.BeginConnectToServer(ServerProcess.Address, ServerProcess.TunnelPort)
        MenuChannel = Tunnel.CreateAuthenticationChannel(50001)
        MenuChannel.ChannelMessageType = ClientChannelManager.MessageType.TwoByteLengthIncudesItsOwnLenth
        MenuChannel.ConnectToRemoteHost()
        Assert.True(ServerProcess.WaitUntil(Function() MenuChannel.ChannelConnectionState = ClientChannelManager.ConnectionState.Connected, 20000), "No tunnel: " & Tunnel.LastErrorMessage)
        Proxy.ServerIPAddress = "127.0.0.1"
    End Sub

    ''' <summary>Runs the commands as an agent job of the server; returns the job's handle once it is done.</summary>
    Public Function Run(ByVal ParamArray commands As String()) As String
        File.WriteAllLines(Path.Combine(Server.DataFolder, "Agent.txt"), commands)
        m_Commands = commands.Select(Function(c) c.Split({" < "}, StringSplitOptions.None)(0)).ToArray()
        Dim channel = Tunnel.CreateChannel(50010)
        channel.ChannelMessageType = ClientChannelManager.MessageType.TwoByteLengthIncudesItsOwnLenth
        channel.ConnectToRemoteHost()
        Dim message As Byte() = Nothing
        Assert.True(ServerProcess.WaitUntil(Function()
                                                message = channel.GetMessageFromQueue()
                                                Return message IsNot Nothing
                                            End Function, 20000), "No Agent request came.")
        Dim record As String() = Nothing
        Dim converter As New ByteConv()
        AddHandler converter.ProcessCommands, Sub(fields) record = fields
        converter.ProcessBytes(message.Skip(2).ToArray(), message.Length - 2)
        ' mdiMain.ProcessAgentCommands: "Agent NUL handle NUL port".
        Dim request = record(0).Split(Chr(0))
        Dim socketChannel = Tunnel.CreateSockChannel(CInt(request(2)))
        Dim agentMsg As New AgentMsg(EnumCmds.CMD_USER_COMMAND, Encoding.ASCII.GetBytes(request(1) & Chr(0) & socketChannel.ListeningOnPort))
        Proxy.SendAgentCommand(agentMsg)
        agentMsg.Dispose()
        channel.SendBytesToChannel(New ByteConvOut().ProcessBytes("AgentRet" & Chr(255) & request(1) & Chr(255) & "S" & Chr(255), "N"))
        Server.WaitForLine("Agent " & request(1) & " done", 90000)
        Return request(1)
    End Function

    ''' <summary>Asserts the server logged this result of the last job's command n (1, 2, ...).</summary>
    Public Sub Expect(ByVal handle As String, ByVal n As Integer, ByVal result As String)
        Server.WaitForLine(String.Format("Agent {0} #{1} {2}: {3}", handle, n, m_Commands(n - 1), result), 1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Proxy.Dispose()
        Tunnel.BeginDisconnectFromServer()
        Server.Dispose()
        Directory.Delete(Folder, True)
    End Sub

End Class

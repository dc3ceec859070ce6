' Stand-in for the DRADEREX server (the host the client reaches through its tunnel on TCP 50100).
' DraderexServer.exe <data folder>: reads <data folder>/settings.txt, listens for tunnels and serves
' channels through the services registered below, relaying other ports as the settings say.
' Console commands (one a line on standard input): hold, drop, quit. See TunnelServer. Commands to
' the signed-on clients (keepalive, status, shutdown, error, expire, agent, deliver): see SessionControl.

Module Program

    Public Function Main(ByVal args As String()) As Integer
        If args.Length < 1 OrElse Not Directory.Exists(args(0)) Then
            Console.Error.WriteLine("Usage: DraderexServer.exe <data folder>")
            Return 2
        End If

        Dim settings = ServerSettings.Load(args(0))
        Dim server As New TunnelServer(settings)

        ' Services on channel ports: the menu processor on the authentication channel, the delivery
        ' process on the port STARTDELIVERY names. A later service is added here.
        server.Services.Register(MenuProcessor.Port, Function() New MenuProcessor())
        server.Services.Register(DeliveryService.PortOf(settings), Function() New DeliveryService())
        ' The agent: a channel to Agent.RequestPort has the client's agent run the command list (AgentService).
        server.Services.Register(AgentService.RequestPortOf(settings), Function() New AgentRequestService())
        ' A menu option's screen: the sample screen's module process (ScreenModuleService).
        server.Services.Register(ScreenModuleService.PortOf(settings), Function() New ScreenModuleService())

        ServerDatabase.Prepare(settings, ServerUsers.Companies(settings))

        Try
            server.Start()
        Catch ex As SocketException
            Console.Error.WriteLine("Cannot listen on {0}:{1}: {2}", settings.ListenAddress, settings.ListenPort, ex.Message)
            Return 1
        End Try

        ' Standard input may be closed (a background run); the server then runs until it is ended.
        Dim line = Console.ReadLine()
        While line IsNot Nothing
            Select Case line.Trim().ToLowerInvariant()
                Case "hold"
                    server.HoldIncoming()
                Case "drop"
                    server.DropConnections()
                Case "quit"
                    Exit While
                Case ""
                Case Else
                    ' keepalive, status, shutdown, error, expire, agent, deliver: SessionControl.Run.
                    If Not SessionControl.Run(server, line) Then TunnelServer.Log("Unknown command {0}. Commands: hold, drop, quit.", line)
            End Select
            line = Console.ReadLine()
        End While
        If line Is Nothing Then Thread.Sleep(Timeout.Infinite)

        server.Stop()
        Return 0
    End Function

End Module

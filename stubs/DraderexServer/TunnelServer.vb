' Stand-in for the DRADEREX server: the tunnel listener. Accepts the client's tunnel connections,
' keeps the sessions by their GUID so a client can Reconnect to its session after the TCP
' connection was lost, and carries the operator commands:
'   hold  - messages that arrive from now on are lost, as on a failing network (not processed, not acknowledged)
'   drop  - close every tunnel connection as a network failure would; sessions stay for Reconnect; ends hold
'   quit  - stop
Public Class TunnelServer

    Private ReadOnly m_Sessions As New Dictionary(Of Guid, TunnelSession)
    Private m_Listener As TcpListener
    Private m_Holding As Boolean

    Public ReadOnly Property Settings As ServerSettings
    Public ReadOnly Property Services As ChannelServiceRegistry

    Public Sub New(ByVal settings As ServerSettings)
        Me.Settings = settings
        Me.Services = New ChannelServiceRegistry(settings)
    End Sub

    Public Shared Sub Log(ByVal format As String, ByVal ParamArray args As Object())
        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & String.Format(format, args))
    End Sub

    Public Sub Start()
        ' The key pair is made before listening, so the first handshake does not wait for it.
        Dim unused = New Crypto().RsaOurPublicKeyBytesEncrypted
        ' Under Mono, ReuseAddress also lets a second process listen on the same port, the two then
        ' sharing the clients between them; a port where a server already answers is refused.
        If PortAnswers() Then Throw New SocketException(SocketError.AddressAlreadyInUse)
        m_Listener = New TcpListener(IPAddress.Parse(Settings.ListenAddress), Settings.ListenPort)
        m_Listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        m_Listener.Start()
        Dim acceptor As New Thread(AddressOf AcceptConnections)
        acceptor.IsBackground = True
        acceptor.Name = "Tunnel listener"
        acceptor.Start()
        Log("Listening on {0}:{1}, data folder {2}", Settings.ListenAddress, Settings.ListenPort, Settings.DataFolder)
    End Sub

    Private Function PortAnswers() As Boolean
        Using probe As New TcpClient()
            Try
                probe.Connect(IPAddress.Parse(Settings.ListenAddress), Settings.ListenPort)
                Return True
            Catch ex As SocketException
                Return False
            End Try
        End Using
    End Function

    Public Sub [Stop]()
        m_Listener.Stop()
        DropConnections()
    End Sub

    Private Sub AcceptConnections()
        Try
            Do
                Dim socket = m_Listener.AcceptSocket()
                Dim connection As New TunnelConnection(Me, socket)
                Dim worker As New Thread(AddressOf connection.Run)
                worker.IsBackground = True
                worker.Name = "Tunnel " & socket.RemoteEndPoint.ToString()
                worker.Start()
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Friend ReadOnly Property Holding As Boolean
        Get
            Return m_Holding
        End Get
    End Property

    Public Sub HoldIncoming()
        m_Holding = True
        Log("Holding: incoming messages are lost until drop.")
    End Sub

    Public Sub DropConnections()
        Dim sessions As List(Of TunnelSession)
        SyncLock m_Sessions
            sessions = m_Sessions.Values.ToList()
        End SyncLock
        Dim count = 0
        For Each session In sessions
            If session.DropConnection() Then count += 1
        Next
        m_Holding = False
        Log("Dropped {0} connection(s).", count)
    End Sub

    ''' <summary>A new session for InitialConnect; a session under the same GUID ends first.</summary>
    Friend Function StartSession(ByVal sessionGuid As Guid) As TunnelSession
        Dim oldSession As TunnelSession = Nothing
        Dim session As New TunnelSession(Me, sessionGuid)
        SyncLock m_Sessions
            m_Sessions.TryGetValue(sessionGuid, oldSession)
            m_Sessions(sessionGuid) = session
        End SyncLock
        If oldSession IsNot Nothing Then oldSession.EndSession()
        Return session
    End Function

    Friend Function FindSession(ByVal sessionGuid As Guid) As TunnelSession
        Dim session As TunnelSession = Nothing
        SyncLock m_Sessions
            m_Sessions.TryGetValue(sessionGuid, session)
        End SyncLock
        Return session
    End Function

    Friend Sub RemoveSession(ByVal session As TunnelSession)
        SyncLock m_Sessions
            Dim current As TunnelSession = Nothing
            If m_Sessions.TryGetValue(session.SessionGuid, current) AndAlso current Is session Then
                m_Sessions.Remove(session.SessionGuid)
            End If
        End SyncLock
    End Sub

End Class

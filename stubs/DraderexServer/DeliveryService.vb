' Stand-in for the DRADEREX server: the delivery process, the service on the delivery channel (port
' setting DeliveryPort), which the client opens on STARTDELIVERY once its user signed on. It puts the
' data folder's Menu.csv into the client's inbox folder and sends
'   LOADMENU  seconds till lock, update waiting (Y/N), database port, server version, programs
'             database user and password, company database user and password (each in the client's
'             digit cipher, see EncryptDbInfo), session name, (not read), restrict to menu (Y/N),
'             seconds till logoff
' Records from the client (Ready, GetError, AgentRet, ...) are logged. The console command "agent" asks
' the agent of each signed-on client for the command list over this channel (RequestAgents).
'
' Menu.csv: the real server hands the file to the client through the agent. Until the agent's side
' stands in this program, the file is copied into the inbox folder the client named in SignonRet, which
' works when client and stand-in share a machine, as in the tests and the README.
Public Class DeliveryService
    Implements IChannelService

    Public Const MenuFileName As String = "Menu.csv"

    Private m_Channel As ServerChannel
    Private m_Records As ChannelRecords
    Private m_SignOn As ServerUsers.SignOn
    Private Shared ReadOnly s_Open As New List(Of DeliveryService)

    Public Shared Function PortOf(ByVal settings As ServerSettings) As Integer
        Return Integer.Parse(settings.Value("DeliveryPort", "50002"))
    End Function

    Public Sub Open(ByVal channel As ServerChannel) Implements IChannelService.Open
        m_SignOn = ServerUsers.SignOnOf(channel.Session)
        If m_SignOn Is Nothing Then Throw New InvalidOperationException("No user has signed on in this session.")
        m_Channel = channel
        m_Records = New ChannelRecords(channel, AddressOf Process)
    End Sub

    Public Sub Opened() Implements IChannelService.Opened
        Try
            PlaceMenuFile()
        Catch ex As Exception
            TunnelServer.Log("Delivery channel {0}: {1} not placed: {2}", m_Channel.Number, MenuFileName, ex.Message)
        End Try
        SendLoadMenu()
        SyncLock s_Open
            s_Open.Add(Me)
        End SyncLock
    End Sub

    Public Sub DataReceived(ByVal data As Byte()) Implements IChannelService.DataReceived
        Try
            m_Records.DataReceived(data)
        Catch ex As Exception
            TunnelServer.Log("Delivery channel {0}: {1} The channel is closed.", m_Channel.Number, ex.Message)
            m_Channel.Close()
        End Try
    End Sub

    Public Sub Closed() Implements IChannelService.Closed
        SyncLock s_Open
            s_Open.Remove(Me)
        End SyncLock
        TunnelServer.Log("Delivery channel {0} closed.", m_Channel.Number)
    End Sub

    ''' <summary>Sends an Agent request for the data folder's command list (AgentJob.Load) on each open
    ''' delivery channel, as the server asks a signed-on client's agent for work. Returns their number.</summary>
    Public Shared Function RequestAgents() As Integer
        Dim open As List(Of DeliveryService)
        SyncLock s_Open
            open = s_Open.ToList()
        End SyncLock
        For Each service In open
            Try
                AgentService.SendRequest(service.m_Channel, service.m_Records, AgentJob.Load(service.m_Channel.Settings, service.m_SignOn))
            Catch ex As Exception
                TunnelServer.Log("Delivery channel {0}: Agent request not sent: {1}", service.m_Channel.Number, ex.Message)
            End Try
        Next
        Return open.Count
    End Function

    Private Sub Process(ByVal fields As String())
        If fields.Length > 0 AndAlso String.Equals(fields(0), "Ready", StringComparison.OrdinalIgnoreCase) Then
            TunnelServer.Log("Delivery channel {0}: {1} is ready.", m_Channel.Number, m_SignOn.SessionName)
        Else
            TunnelServer.Log("Delivery channel {0}: received {1}.", m_Channel.Number, String.Join("|", fields))
        End If
    End Sub

    ''' <summary>A folder the client named, with its separators made this machine's.</summary>
    Private Shared Function LocalPath(ByVal clientPath As String) As String
        If Path.DirectorySeparatorChar = "\"c Then Return clientPath
        Return clientPath.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    Private Sub PlaceMenuFile()
        Dim source = Path.Combine(m_Channel.Settings.DataFolder, MenuFileName)
        If Not File.Exists(source) Then
            TunnelServer.Log("Delivery channel {0}: no {1} in the data folder.", m_Channel.Number, MenuFileName)
            Return
        End If
        If m_SignOn.InboxPath.Length = 0 Then
            TunnelServer.Log("Delivery channel {0}: the client named no inbox folder for {1}.", m_Channel.Number, MenuFileName)
            Return
        End If
        Dim inbox = LocalPath(m_SignOn.InboxPath)
        Directory.CreateDirectory(inbox)
        File.Copy(source, Path.Combine(inbox, MenuFileName), True)
        TunnelServer.Log("Delivery channel {0}: {1} placed in {2}.", m_Channel.Number, MenuFileName, inbox)
    End Sub

    ''' <summary>The digit cipher the client's DeCryptDBInfo reverses: character j becomes the three
    ''' digits of 255 - j - its code.</summary>
    Public Shared Function EncryptDbInfo(ByVal plain As String) As String
        Dim encrypted As New Text.StringBuilder()
        For j = 0 To plain.Length - 1
            encrypted.Append((255 - j - AscW(plain(j))).ToString("000"))
        Next
        Return encrypted.ToString()
    End Function

    Private Sub SendLoadMenu()
        Dim settings = m_Channel.Settings
        Dim dbUser = EncryptDbInfo(settings.Value("Database.User", ""))
        Dim dbPassword = EncryptDbInfo(settings.Value("Database.Password", ""))
        m_Records.Send("LOADMENU",
                       settings.Value("SecondsTillLock", "0"),
                       settings.Value("UpdateAvailable", "N"),
                       settings.Value("DataPort", "1583"),
                       ServerDatabase.ServerVersion(settings),
                       dbUser, dbPassword,
                       dbUser, dbPassword,
                       m_SignOn.SessionName,
                       "",
                       settings.Value("RestrictToMenu", "N"),
                       settings.Value("SecondsTillLogoff", "0"))
        TunnelServer.Log("Delivery channel {0}: LOADMENU sent to {1} (databases {2} and {3}).", m_Channel.Number, m_SignOn.SessionName,
                         ServerDatabase.CompanyDatabaseName(settings, m_SignOn.User.Company), ServerDatabase.PgmsDatabaseName(settings))
    End Sub

End Class

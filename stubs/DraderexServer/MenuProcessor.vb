' Stand-in for the DRADEREX server: the menu processor, the service on the authentication channel
' (port 50001), as far as sign-on. When the client opens the channel it is sent
'   SIGNON        server name (setting ServerName), interface versions (setting InterfaceVersions)
' and answers SignonRet (user, password, company, MAC, data source folder, inbox folder, versions,
' terminate prior session, new password, .NET versions, COBOL version). The user is checked against
' users.txt: a wrong company, user or password gets
'   ERROR         SYYSIGN, the sign-on message
' and a good one
'   STARTDELIVERY DELIVERY, the delivery channel's port (setting DeliveryPort)
' after which the delivery channel's service sends LOADMENU. A second session of a user (ALREADY),
' expired passwords (EXPIRED) and the operator's commands to the clients are SessionControl's; a menu
' option request (MenuRet) is answered by MenuOptions. Other records are logged.
Public Class MenuProcessor
    Implements IChannelService

    Public Const Port As Integer = 50001

    Private m_Channel As ServerChannel
    Private m_Records As ChannelRecords

    Public Sub Open(ByVal channel As ServerChannel) Implements IChannelService.Open
        m_Channel = channel
        m_Records = New ChannelRecords(channel, AddressOf Process)
    End Sub

    Public Sub Opened() Implements IChannelService.Opened
        Dim settings = m_Channel.Settings
        m_Records.Send("SIGNON", settings.Value("ServerName", Environment.MachineName), settings.Value("InterfaceVersions", ""))
        TunnelServer.Log("Menu channel {0}: SIGNON sent.", m_Channel.Number)
    End Sub

    Public Sub DataReceived(ByVal data As Byte()) Implements IChannelService.DataReceived
        Try
            m_Records.DataReceived(data)
        Catch ex As Exception
            TunnelServer.Log("Menu channel {0}: {1} The channel is closed.", m_Channel.Number, ex.Message)
            m_Channel.Close()
        End Try
    End Sub

    Public Sub Closed() Implements IChannelService.Closed
        TunnelServer.Log("Menu channel {0} closed.", m_Channel.Number)
    End Sub

    Private Shared Function Field(ByVal fields As String(), ByVal index As Integer) As String
        If index < fields.Length AndAlso fields(index) IsNot Nothing Then Return fields(index)
        Return ""
    End Function

    Private Sub Process(ByVal fields As String())
        Select Case Field(fields, 0).ToUpperInvariant()
            Case "SIGNONRET"
                ' ALREADY, EXPIRED and password changes (SessionControl) come first.
                If Not SessionControl.SignOnAllowed(m_Channel, m_Records, fields) Then Return
                SignOn(fields)
                SessionControl.SignedOn(m_Channel, m_Records)

            Case "MENURET"
                MenuOptions.Request(m_Channel, m_Records, fields)
            Case "READY"
                Dim signOn = ServerUsers.SignOnOf(m_Channel.Session)
                TunnelServer.Log("Menu channel {0}: {1} is ready.", m_Channel.Number, If(signOn Is Nothing, "the client", signOn.SessionName))
            Case Else
                TunnelServer.Log("Menu channel {0}: received {1}.", m_Channel.Number, String.Join("|", fields))
        End Select
    End Sub

    Private Sub SignOn(ByVal fields As String())
        Dim userID = Field(fields, 1)
        Dim password = Field(fields, 2)
        Dim company = Field(fields, 3)
        Dim settings = m_Channel.Settings

        Dim user = ServerUsers.Find(settings, company, userID)
        If user Is Nothing OrElse user.Password <> password Then
            Dim message As String
            If Not ServerUsers.Companies(settings).Contains(company, StringComparer.OrdinalIgnoreCase) Then
                message = "Company '" & company & "' is not set up on this server."
            Else
                message = "Invalid user ID or password."
            End If
            TunnelServer.Log("Menu channel {0}: sign-on of {1} to company {2} refused: {3}", m_Channel.Number, userID, company, message)
            m_Records.Send("ERROR", "SYYSIGN", message)
            Return
        End If

        Dim signOn = ServerUsers.RecordSignOn(m_Channel.Session, user, Field(fields, 6), Field(fields, 5))
        TunnelServer.Log("Menu channel {0}: {1} signed on to company {2}, session {3}.", m_Channel.Number, user.UserID, user.Company, signOn.SessionName)
        m_Records.Send("STARTDELIVERY", "DELIVERY", DeliveryService.PortOf(settings).ToString())
    End Sub

End Class

' Stand-in for the DRADEREX server: relays a channel to a TCP endpoint named in the settings
' (Relay.<port>=host:port), e.g. the database port to PostgreSQL. Bytes go both ways unchanged;
' when the far end closes, the channel is destroyed, and when the channel goes, the far end is closed.
Public Class RelayService
    Implements IChannelService

    Private ReadOnly m_Target As DnsEndPoint
    Private m_Channel As ServerChannel
    Private m_Client As TcpClient
    Private m_Stream As NetworkStream

    Public Sub New(ByVal target As DnsEndPoint)
        m_Target = target
    End Sub

    Public Sub Open(ByVal channel As ServerChannel) Implements IChannelService.Open
        m_Channel = channel
        m_Client = New TcpClient()
        m_Client.NoDelay = True
        m_Client.Connect(m_Target.Host, m_Target.Port)
        m_Stream = m_Client.GetStream()
        TunnelServer.Log("Channel {0} port {1} relayed to {2}:{3}.", channel.Number, channel.Port, m_Target.Host, m_Target.Port)
    End Sub

    Public Sub Opened() Implements IChannelService.Opened
        Dim reader As New Thread(AddressOf ReadFarEnd)
        reader.IsBackground = True
        reader.Name = "Relay " & m_Channel.Port.ToString()
        reader.Start()
    End Sub

    Private Sub ReadFarEnd()
        Dim buffer = New Byte(MessageManager.MessageLengthInBytes - MessageManager.ProtocalLengthOfOverhead - 1) {}
        Try
            Do
                Dim count = m_Stream.Read(buffer, 0, buffer.Length)
                If count = 0 Then Exit Do
                m_Channel.Send(buffer, 0, count)
            Loop
        Catch ex As Exception
            If Not m_Channel.IsClosed Then TunnelServer.Log("Relay of channel {0} failed: {1}", m_Channel.Number, ex.Message)
        End Try
        m_Channel.Close()
    End Sub

    Public Sub DataReceived(ByVal data As Byte()) Implements IChannelService.DataReceived
        Try
            m_Stream.Write(data, 0, data.Length)
        Catch ex As Exception
            TunnelServer.Log("Relay of channel {0} cannot write: {1}", m_Channel.Number, ex.Message)
            m_Channel.Close()
        End Try
    End Sub

    Public Sub Closed() Implements IChannelService.Closed
        Try
            m_Client.Close()
        Catch
        End Try
    End Sub

End Class

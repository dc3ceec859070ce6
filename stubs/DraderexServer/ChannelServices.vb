' Stand-in for the DRADEREX server: the services that answer the client's channels, by port.
' A service is made for each channel the client opens to its port (CreateChannel with that port).
' Ports no service is registered for go to a relay when the settings name one (Relay.<port>);
' any other port is refused with DestroyChannel.

''' <summary>What serves one channel. One instance per channel.</summary>
Public Interface IChannelService
    ''' <summary>The client opened the channel. Throw to refuse it (the client gets DestroyChannel).
    ''' Nothing may be sent yet: CreateChannelReply goes out when this returns.</summary>
    Sub Open(ByVal channel As ServerChannel)
    ''' <summary>CreateChannelReply has been sent; the service may send from now on.</summary>
    Sub Opened()
    ''' <summary>Bytes the client sent on the channel, one Data message.</summary>
    Sub DataReceived(ByVal data As Byte())
    ''' <summary>The channel is gone: the client destroyed it, the service closed it, or the session ended.</summary>
    Sub Closed()
End Interface

''' <summary>The registry of services by channel port.</summary>
Public Class ChannelServiceRegistry

    Private ReadOnly m_Factories As New Dictionary(Of Integer, Func(Of IChannelService))
    Private ReadOnly m_Settings As ServerSettings

    Friend Sub New(ByVal settings As ServerSettings)
        m_Settings = settings
    End Sub

    Public Sub Register(ByVal port As Integer, ByVal factory As Func(Of IChannelService))
        SyncLock m_Factories
            m_Factories(port) = factory
        End SyncLock
    End Sub

    Public Sub Unregister(ByVal port As Integer)
        SyncLock m_Factories
            m_Factories.Remove(port)
        End SyncLock
    End Sub

    ''' <summary>A new service for a channel to port, or Nothing when the port is not served.</summary>
    Friend Function CreateService(ByVal port As Integer) As IChannelService
        Dim factory As Func(Of IChannelService) = Nothing
        SyncLock m_Factories
            m_Factories.TryGetValue(port, factory)
        End SyncLock
        If factory IsNot Nothing Then Return factory()
        Dim relayTo = m_Settings.RelayEndPoint(port)
        If relayTo IsNot Nothing Then Return New RelayService(relayTo)
        Return Nothing
    End Function

End Class

''' <summary>One open channel of a session, as its service sees it.</summary>
Public Class ServerChannel

    Private ReadOnly m_Service As IChannelService
    Private m_Closed As Boolean

    Public ReadOnly Property Session As TunnelSession
    Public ReadOnly Property Number As Byte
    Public ReadOnly Property Port As Integer

    Friend Sub New(ByVal session As TunnelSession, ByVal number As Byte, ByVal port As Integer, ByVal service As IChannelService)
        Me.Session = session
        Me.Number = number
        Me.Port = port
        m_Service = service
    End Sub

    Friend ReadOnly Property Service As IChannelService
        Get
            Return m_Service
        End Get
    End Property

    Public ReadOnly Property Settings As ServerSettings
        Get
            Return Session.Server.Settings
        End Get
    End Property

    Public ReadOnly Property IsClosed As Boolean
        Get
            Return m_Closed
        End Get
    End Property

    ''' <summary>Sends bytes to the client on this channel, split into Data messages of at most 7993 bytes.</summary>
    Public Sub Send(ByVal data As Byte())
        Send(data, 0, data.Length)
    End Sub

    Public Sub Send(ByVal data As Byte(), ByVal offset As Integer, ByVal count As Integer)
        Const MaxDataBytes As Integer = MessageManager.MessageLengthInBytes - MessageManager.ProtocalLengthOfOverhead
        While count > 0
            If m_Closed Then Return
            Dim chunk = Math.Min(count, MaxDataBytes)
            Dim message = MessageManager.GetAvailableMessage()
            message.EraseMessageData()
            message.Channel = Number
            message.Command = Command.Data
            message.WriteToData(data.Skip(offset).Take(chunk).ToArray())
            Session.Send(message)
            offset += chunk
            count -= chunk
        End While
    End Sub

    ''' <summary>The service ends the channel: the client is sent DestroyChannel.</summary>
    Public Sub Close()
        If MarkClosed() Then
            Session.RemoveChannel(Me)
            Session.SendChannelCommand(Number, Command.DestroyChannel)
            m_Service.Closed()
        End If
    End Sub

    ''' <summary>True for the first caller only.</summary>
    Friend Function MarkClosed() As Boolean
        SyncLock Me
            If m_Closed Then Return False
            m_Closed = True
            Return True
        End SyncLock
    End Function

End Class

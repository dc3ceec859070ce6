' Stand-in for the DRADEREX server: one client session (one SolvoVia TunnelManager, known by its
' GUID). It outlives a lost TCP connection, so the client can Reconnect to it. Like the client it
' numbers every message it sends except acknowledgements, keeps them until the client acknowledges
' them (ReceivedMessage), and after a Reconnect sends again, renumbered, what the client did not get.
' Messages from the client are acknowledged as they arrive. Channels are opened to the service of
' their port (CreateChannel -> CreateChannelReply, or DestroyChannel when refused).
Public Class TunnelSession

    Private ReadOnly m_SendLock As New Object()
    Private m_Connection As TunnelConnection
    Private m_Pending As New Queue(Of Message)
    Private ReadOnly m_History As New Queue(Of Message)
    Private m_LastSentSequenceNumber As Integer
    Private m_LastReceivedSequenceNumber As Integer
    Private ReadOnly m_Channels As New Dictionary(Of Byte, ServerChannel)
    Private m_Ended As Boolean

    Public ReadOnly Property Server As TunnelServer
    Public ReadOnly Property SessionGuid As Guid
    ''' <summary>Set when the client sent BeginShutdown.</summary>
    Public Property ShutdownStarted As Boolean

    Friend Sub New(ByVal server As TunnelServer, ByVal sessionGuid As Guid)
        Me.Server = server
        Me.SessionGuid = sessionGuid
    End Sub

    Friend ReadOnly Property LastReceivedSequenceNumber As Integer
        Get
            Return m_LastReceivedSequenceNumber
        End Get
    End Property

#Region "Connection"

    ''' <summary>
    ''' Takes the new connection. After a Reconnect, clientLastReceived is the last number the
    ''' client got: the history up to it is done with, and the rest goes out again ahead of what
    ''' waits, numbered on from it.
    ''' </summary>
    Friend Sub Attach(ByVal connection As TunnelConnection, ByVal clientLastReceived As Integer?)
        Dim oldConnection As TunnelConnection
        SyncLock m_SendLock
            oldConnection = m_Connection
            m_Connection = connection
            If clientLastReceived.HasValue Then
                RemoveAcknowledged(clientLastReceived.Value)
                m_LastSentSequenceNumber = clientLastReceived.Value
                Dim resend As New Queue(Of Message)(m_History.Concat(m_Pending))
                m_History.Clear()
                m_Pending = resend
                If m_Pending.Count > 0 Then TunnelServer.Log("Session {0}: sending {1} message(s) again.", SessionGuid, m_Pending.Count)
            End If
            FlushPending()
        End SyncLock
        If oldConnection IsNot Nothing AndAlso oldConnection IsNot connection Then oldConnection.Close()
    End Sub

    Friend Sub Detach(ByVal connection As TunnelConnection)
        SyncLock m_SendLock
            If m_Connection Is connection Then m_Connection = Nothing
        End SyncLock
    End Sub

    ''' <summary>Closes the current TCP connection; the session stays. True when there was one.</summary>
    Friend Function DropConnection() As Boolean
        Dim connection As TunnelConnection
        SyncLock m_SendLock
            connection = m_Connection
            m_Connection = Nothing
        End SyncLock
        If connection Is Nothing Then Return False
        connection.Close()
        Return True
    End Function

#End Region

#Region "Sending"

    ''' <summary>Queues a numbered message (anything but an acknowledgement) and sends what it can.</summary>
    Public Sub Send(ByVal message As Message)
        SyncLock m_SendLock
            If m_Ended Then Return
            m_Pending.Enqueue(message)
            FlushPending()
        End SyncLock
    End Sub

    ''' <summary>Sends a message with no data on a channel (CreateChannelReply, DestroyChannel, ...).</summary>
    Friend Sub SendChannelCommand(ByVal channelNumber As Byte, ByVal command As Command)
        Dim message = MessageManager.GetAvailableMessage()
        message.EraseMessageData()
        message.Channel = channelNumber
        message.Command = command
        Send(message)
    End Sub

    ''' <summary>Caller holds m_SendLock. A message leaves the queue only once it went out whole.</summary>
    Private Sub FlushPending()
        While m_Connection IsNot Nothing AndAlso m_Pending.Count > 0
            Dim message = m_Pending.Peek()
            message.MessageSequenceNumber = m_LastSentSequenceNumber + 1
            Try
                m_Connection.SendEncrypted(message)
            Catch ex As Exception
                TunnelServer.Log("Session {0}: send failed: {1}", SessionGuid, ex.Message)
                m_Connection.Close()
                m_Connection = Nothing
                Return
            End Try
            m_LastSentSequenceNumber += 1
            m_Pending.Dequeue()
            m_History.Enqueue(message)
        End While
    End Sub

    Private Sub SendAcknowledgement()
        SyncLock m_SendLock
            If m_Connection Is Nothing Then Return
            Dim message = MessageManager.GetAvailableMessage()
            message.EraseMessageData()
            message.Channel = 0
            message.Command = Command.ReceivedMessage
            message.MessageSequenceNumber = m_LastReceivedSequenceNumber
            Try
                m_Connection.SendEncrypted(message)
            Catch ex As Exception
                m_Connection.Close()
                m_Connection = Nothing
            End Try
            MessageManager.ReturnMessageToPool(message)
        End SyncLock
    End Sub

    ''' <summary>Caller holds m_SendLock.</summary>
    Private Sub RemoveAcknowledged(ByVal lastAcknowledged As Integer)
        While m_History.Count > 0 AndAlso m_History.Peek().MessageSequenceNumber <= lastAcknowledged
            MessageManager.ReturnMessageToPool(m_History.Dequeue())
        End While
    End Sub

#End Region

#Region "Receiving"

    Friend Sub ProcessIncoming(ByVal message As Message)
        If message.Command = Command.ReceivedMessage Then
            SyncLock m_SendLock
                RemoveAcknowledged(message.MessageSequenceNumber)
            End SyncLock
            MessageManager.ReturnMessageToPool(message)
            Return
        End If

        If Server.Holding Then
            TunnelServer.Log("Session {0}: held (lost) {1} on channel {2}, seq {3}.", SessionGuid, message.Command, message.Channel, message.MessageSequenceNumber)
            MessageManager.ReturnMessageToPool(message)
            Return
        End If

        m_LastReceivedSequenceNumber = message.MessageSequenceNumber
        SendAcknowledgement()

        Select Case message.Command
            Case Command.Data
                Dim data = message.MessageData
                If data IsNot Nothing Then ChannelData(message.Channel, data)
            Case Command.CreateChannel
                OpenChannel(message.Channel, BitConverter.ToInt32(message.MessageData, 0))
            Case Command.DestroyChannel
                CloseChannelForClient(message.Channel)
            Case Command.Ping
                SendChannelCommand(0, Command.PingReply)
            Case Command.PingReply
            Case Command.BeginShutdown
                ShutdownStarted = True
                TunnelServer.Log("Session {0}: the client begins its shutdown.", SessionGuid)
            Case Command.Disconnect
                SendChannelCommand(0, Command.DisconnectReply)
                TunnelServer.Log("Session {0}: disconnected by the client.", SessionGuid)
                EndSession()
            Case Else
                MessageManager.ReturnMessageToPool(message)
                Throw New InvalidDataException(String.Format("Unexpected command {0} on channel {1}.", CInt(message.Command), message.Channel))
        End Select
        MessageManager.ReturnMessageToPool(message)
    End Sub

#End Region

#Region "Channels"

    Private Sub OpenChannel(ByVal number As Byte, ByVal port As Integer)
        Dim oldChannel As ServerChannel = Nothing
        SyncLock m_Channels
            m_Channels.TryGetValue(number, oldChannel)
        End SyncLock
        If oldChannel IsNot Nothing AndAlso oldChannel.MarkClosed() Then
            RemoveChannel(oldChannel)
            oldChannel.Service.Closed()
        End If

        Dim service As IChannelService = Nothing
        Try
            service = Server.Services.CreateService(port)
            If service Is Nothing Then
                TunnelServer.Log("Session {0}: channel {1} to port {2} refused: no service and no relay.", SessionGuid, number, port)
                SendChannelCommand(number, Command.DestroyChannel)
                Return
            End If
            Dim channel As New ServerChannel(Me, number, port, service)
            SyncLock m_Channels
                m_Channels(number) = channel
            End SyncLock
            service.Open(channel)
            SendChannelCommand(number, Command.CreateChannelReply)
            service.Opened()
        Catch ex As Exception
            TunnelServer.Log("Session {0}: channel {1} to port {2} refused: {3}", SessionGuid, number, port, ex.Message)
            SyncLock m_Channels
                m_Channels.Remove(number)
            End SyncLock
            SendChannelCommand(number, Command.DestroyChannel)
        End Try
    End Sub

    Private Sub ChannelData(ByVal number As Byte, ByVal data As Byte())
        Dim channel As ServerChannel = Nothing
        SyncLock m_Channels
            m_Channels.TryGetValue(number, channel)
        End SyncLock
        If channel Is Nothing OrElse channel.IsClosed Then
            TunnelServer.Log("Session {0}: {1} bytes for channel {2}, which is not open, dropped.", SessionGuid, data.Length, number)
            Return
        End If
        channel.Service.DataReceived(data)
    End Sub

    ''' <summary>The client destroyed the channel: its service ends and DestroyChannel goes back.</summary>
    Private Sub CloseChannelForClient(ByVal number As Byte)
        Dim channel As ServerChannel = Nothing
        SyncLock m_Channels
            m_Channels.TryGetValue(number, channel)
        End SyncLock
        If channel Is Nothing OrElse Not channel.MarkClosed() Then Return
        RemoveChannel(channel)
        SendChannelCommand(number, Command.DestroyChannel)
        channel.Service.Closed()
    End Sub

    Friend Sub RemoveChannel(ByVal channel As ServerChannel)
        SyncLock m_Channels
            Dim current As ServerChannel = Nothing
            If m_Channels.TryGetValue(channel.Number, current) AndAlso current Is channel Then m_Channels.Remove(channel.Number)
        End SyncLock
    End Sub

#End Region

    ''' <summary>Ends the session: its channels close and it can no longer be reconnected to.</summary>
    Friend Sub EndSession()
        Dim channels As List(Of ServerChannel)
        SyncLock m_Channels
            channels = m_Channels.Values.ToList()
            m_Channels.Clear()
        End SyncLock
        For Each channel In channels
            If channel.MarkClosed() Then channel.Service.Closed()
        Next
        SyncLock m_SendLock
            m_Ended = True
        End SyncLock
        Server.RemoveSession(Me)
    End Sub

End Class

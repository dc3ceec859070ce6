Imports System.Net.Sockets
Imports SolvoVia.DraderexMessageManager

Namespace SolvoVia

    ''' <summary>
    ''' Manages a channel connection. 
    ''' </summary>
    ''' <remarks>Communicates with the Draderex Tunnel, as well as the calling program.</remarks>
    Public Class SocketChannelManager
        ''' <summary>
        ''' Raised when the status of the connection changed
        ''' </summary>
        ''' <param name="ChannelConnectionState">The connection state to which the channel has changed to</param>
        Public Delegate Sub ChannelStateChanged(ByVal ChannelConnectionState As ConnectionState)
        ''' <summary>
        ''' RaiseEvent runs handlers on the thread that changed the state. That is often a socket
        ''' callback or timer thread, so handlers must not assume a particular thread.
        ''' </summary>
        Public Event OnChannelStateChanged As ChannelStateChanged
        ''' <summary>
        ''' Raised when an error has occured.
        ''' </summary>
        ''' <param name="LastErrorMessage">The last error message</param>
        Public Delegate Sub ErrorOccurred(ByVal LastErrorMessage As String)
        ''' <summary>
        ''' Raised from constructor, callback, timer and cleanup paths, so it can arrive on any
        ''' thread and more than once for one failure.
        ''' </summary>
        Public Event OnErrorOccurred As ErrorOccurred
        ''' <summary>
        ''' Raised when the object wishes to be removed from the Manager class.
        ''' </summary>
        ''' <param name="ChannelNumber">The channel number the object wishes to be removed from.</param>
        ''' <param name="Port">The port number.</param>
        ''' <remarks>By using the parameters, the correct entry in a list can be removed. To the object it self - self destruction is not posible.
        ''' </remarks>
        Friend Delegate Sub ChannelManagerRemoveMe(ByVal ChannelNumber As Byte, ByVal Port As Integer)

        ''' <summary>
        ''' The state of the connection with the remote program
        ''' </summary>
        Public Enum ConnectionState
            ''' <summary>
            ''' The connection is being established.
            ''' </summary>
            Connecting
            ''' <summary>
            ''' The connection is established
            ''' </summary>
            Connected
            ''' <summary>
            ''' The connection has been disconnected, but the disconnection process has not completed
            ''' </summary>
            Disconnecting
            ''' <summary>
            ''' The connection has been completely disconnected.
            ''' </summary>
            Disconnected
            ' Names the client's other parts use for these states.
            Listening = Connected
            TunnelNotActive = Disconnected
        End Enum

#Region "Properties"
        Private m_ChannelNumber As Byte
        ''' <summary>
        ''' The channel number this manager handles
        ''' </summary>
        Public Property ChannelNumber() As Byte
            Get
                Return m_ChannelNumber
            End Get
            Private Set(ByVal value As Byte)
                m_ChannelNumber = value
            End Set
        End Property

        Private m_ServerPort As Integer
        ''' <summary>
        ''' The serverPort number for the remote server
        ''' </summary>
        Public Property ServerPort() As Integer
            Get
                Return m_ServerPort
            End Get
            Private Set(ByVal value As Integer)
                m_ServerPort = value
            End Set
        End Property

        Private m_ListeningOnPort As Integer
        ''' <summary>
        ''' The port that this class is listening on.
        ''' </summary>
        Public Property ListeningOnPort() As Integer
            Get
                Return m_ListeningOnPort
            End Get
            Private Set(ByVal value As Integer)
                m_ListeningOnPort = value
            End Set
        End Property

        Private m_TunnelMgr As TunnelManager
        ''' <summary>
        ''' The Tunnel Manager that handles the tunnel that all channels communicate with
        ''' </summary>
        Private Property TunnelMgr() As TunnelManager
            Get
                Return m_TunnelMgr
            End Get
            Set(ByVal value As TunnelManager)
                m_TunnelMgr = value
            End Set
        End Property

        Private m_ChannelMgrMgr As ChannelManagerManager
        Private Property ChannelMgrMgr() As ChannelManagerManager
            Get
                Return m_ChannelMgrMgr
            End Get
            Set(ByVal value As ChannelManagerManager)
                m_ChannelMgrMgr = value
            End Set
        End Property

        Private m_ListenerSocket As Socket
        ''' <summary>
        ''' The socket used to establish the local socket
        ''' </summary>
        Private Property ListenerSocket() As Socket
            Get
                Return m_ListenerSocket
            End Get
            Set(ByVal value As Socket)
                m_ListenerSocket = value
            End Set
        End Property

        Private m_ChannelLocalSocket As Socket
        ''' <summary>
        ''' Local socket through which data is transfered to the local program
        ''' </summary>
        Private Property ChannelLocalSocket() As Socket
            Get
                Return m_ChannelLocalSocket
            End Get
            Set(ByVal value As Socket)
                m_ChannelLocalSocket = value
            End Set
        End Property

        Private m_SocketReadMessage As Message
        ''' <summary>
        ''' Message used to store the current message to be send through the tunnel
        ''' </summary>
        Private Property SocketReadMessage() As Message
            Get
                Return m_SocketReadMessage
            End Get
            Set(ByVal value As Message)
                m_SocketReadMessage = value
            End Set
        End Property

        Private m_LastErrorMessage As String
        ''' <summary>
        ''' The message describing the last error.
        ''' </summary>
        Public Property LastErrorMessage() As String
            Get
                Return m_LastErrorMessage
            End Get
            Private Set(ByVal value As String)
                m_LastErrorMessage = value
            End Set
        End Property

        Private m_ChannelConnectionState As ConnectionState
        ''' <summary>
        ''' The connection state of the remote connection.
        ''' </summary>
        Public Property ChannelConnectionState() As ConnectionState
            Get
                Return m_ChannelConnectionState
            End Get
            Private Set(ByVal value As ConnectionState)
                m_ChannelConnectionState = value
            End Set
        End Property

        Private m_WakeUpAndDoWorkTimer As Timers.Timer
        ''' <summary>
        ''' Timer that will wake up the object so that it can do work (in the future)
        ''' </summary>
        Private Property WakeUpAndDoWorkTimer() As Timers.Timer
            Get
                Return m_WakeUpAndDoWorkTimer
            End Get
            Set(ByVal value As Timers.Timer)
                m_WakeUpAndDoWorkTimer = value
            End Set
        End Property

        Private m_TimeSinceBeginAcceptRequest As Stopwatch
        Private Property TimeSinceBeginAcceptRequest() As Stopwatch
            Get
                Return m_TimeSinceBeginAcceptRequest
            End Get
            Set(ByVal value As Stopwatch)
                m_TimeSinceBeginAcceptRequest = value
            End Set
        End Property

        ''' <summary>
        ''' The ArrayList only serves as a lock object. Holding it guards ChannelWriteMessageQue and
        ''' ChannelHasActiveSend together.
        ''' </summary>
        Private m_ChannelSendResorceLocker As ArrayList
        Private Property ChannelSendResorceLocker() As ArrayList
            Get
                Return m_ChannelSendResorceLocker
            End Get
            Set(ByVal value As ArrayList)
                m_ChannelSendResorceLocker = value
            End Set
        End Property

        ''' <summary>
        ''' The ArrayList only serves as a lock object. Holding it guards ChannelHasActiveReceive
        ''' and SocketReadMessage together.
        ''' </summary>
        Private m_ChannelReceiveResorceLocker As ArrayList
        Private Property ChannelReceiveResorceLocker() As ArrayList
            Get
                Return m_ChannelReceiveResorceLocker
            End Get
            Set(ByVal value As ArrayList)
                m_ChannelReceiveResorceLocker = value
            End Set
        End Property

        Private m_ChannelHasActiveSend As Boolean
        ''' <summary>
        ''' True if the channel is sending data to the Server.
        ''' </summary>
        Private Property ChannelHasActiveSend() As Boolean
            Get
                Return m_ChannelHasActiveSend
            End Get
            Set(ByVal value As Boolean)
                m_ChannelHasActiveSend = value
            End Set
        End Property

        Private m_ChannelHasActiveReceive As Boolean
        ''' <summary>
        ''' True if the channel is receiving data to the Server.
        ''' </summary>
        Private Property ChannelHasActiveReceive() As Boolean
            Get
                Return m_ChannelHasActiveReceive
            End Get
            Set(ByVal value As Boolean)
                m_ChannelHasActiveReceive = value
            End Set
        End Property

        ''' <summary>
        ''' Holds Data messages from the tunnel in arrival order. The head stays in the queue while
        ''' it is being sent and is removed only after EndSend.
        ''' </summary>
        Private m_ChannelWriteMessageQue As Queue
        ''' <summary>
        ''' Stores the que of messages ready to be written to the server
        ''' </summary>
        Private Property ChannelWriteMessageQue As Queue
            Get
                Return m_ChannelWriteMessageQue
            End Get
            Set(ByVal value As Queue)
                m_ChannelWriteMessageQue = value
            End Set
        End Property

        ''' <summary>
        ''' In the code shown this only ever changes from False to True. Once set, callbacks exit at
        ''' their first check and a second cleanup call returns early.
        ''' </summary>
        Private m_CleanupAndRemoveMeHaveBeenDone As Boolean
        ''' <summary>
        ''' True if the cleanup and remove me has been initiated.
        ''' </summary>
        Friend Property CleanupAndRemoveMeHaveBeenDone() As Boolean
            Get
                Return m_CleanupAndRemoveMeHaveBeenDone
            End Get
            Private Set(ByVal value As Boolean)
                m_CleanupAndRemoveMeHaveBeenDone = value
            End Set
        End Property

        Private m_ChannelLocalSocketErrorHasOccurred As Boolean
        ''' <summary>
        ''' True if the channel shuts down for whatever reason 
        ''' </summary>
        Friend Property ChannelLocalSocketErrorHasOccurred() As Boolean
            Get
                Return m_ChannelLocalSocketErrorHasOccurred
            End Get
            Set(ByVal value As Boolean)
                m_ChannelLocalSocketErrorHasOccurred = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Creates an instance of the ChannelManager.SolvoVia class, and starts its operation.
        ''' </summary>
        ''' <param name="newChannelNumber">The channel number to be assigned to this ChannelManager</param>
        ''' <param name="newServerPort">The serverPort on the remote server</param>
        ''' <param name="newTunnelMgr">A reference to the Tunnel Manager class.</param>
        ''' <param name="channelManagerManager">A refeence to the Channel Manager Manager that manages all channels.</param>
        Friend Sub New(ByVal newChannelNumber As Byte, ByVal newServerPort As Integer, ByVal channelManagerManager As ChannelManagerManager, ByVal newTunnelMgr As TunnelManager)
            'By storing references to the parameters, any modifications to the original object is reflected in these stored parameters.
            Try


                ' Each instance serves one local connection as one channel. It listens on
                ' loopback, accepts a single local program, asks the tunnel for CreateChannel, and
                ' starts moving data only after CreateChannelReply arrives.
                Me.ChannelNumber = newChannelNumber
                Me.ServerPort = newServerPort
                Me.TunnelMgr = newTunnelMgr
                Me.ChannelMgrMgr = channelManagerManager

                'These two array lists contains objects used to make a resource (send/receive semiphor) that is used to lock the object so that only one thread at a time can handle the resource.
                Me.ChannelSendResorceLocker = New ArrayList
                Me.ChannelReceiveResorceLocker = New ArrayList

                'These two values is True if a BeginReceive/Send has been called but not completed.
                Me.ChannelHasActiveReceive = False
                Me.ChannelHasActiveSend = False

                'When the CleanupAndRemoveMe proc is called, one or more asyncronous callback methods will be running. To ensure they don't cause an error by assuming that the conditions are the same as
                'when the procedures were started, the CleanupAndRemoveMe will be setting the 'CleanupAndRemoveMe has been done' variable to false. All CallBackMethods should check the value of
                'this variable before executing, and not execute if this variable is true.
                Me.CleanupAndRemoveMeHaveBeenDone = False

                'There are two coneditions that can set this error code. 1) The socket has been disconnected without the TCP session being shutdown first. or 2) An error has occured in the low level socket code.
                'Either of theese two errors are disaster recovery mode failures, and set the channel to its off state (disconnecting the remote connection if it is connected.)
                Me.ChannelLocalSocketErrorHasOccurred = False

                'All messages that was originated from the local client is stored here before being sent to the remote client. Thus optimizing any time needed to wait for the connection.
                Me.ChannelWriteMessageQue = New Queue

                Me.TimeSinceBeginAcceptRequest = New Stopwatch

                'Create a timmer falls that will raise the befor accept call back methods after the time has elapsed. 
                'Should a response be used on time, the timmer will not do any thing.
                Me.WakeUpAndDoWorkTimer = New Timers.Timer
                ' Checks run about once per second against the 8000 ms limit tested in
                ' WakeUpAndDoWork.
                Me.WakeUpAndDoWorkTimer.Interval = 1000
                AddHandler Me.WakeUpAndDoWorkTimer.Elapsed, AddressOf Me.WakeUpAndDoWork
                Me.WakeUpAndDoWorkTimer.Enabled = True


                Dim tempAddress As New Net.IPEndPoint(Net.IPAddress.Parse("127.0.0.1"), 0)
                'Listen for a connection by the local program
                Me.ListenerSocket = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
                Me.ListenerSocket.Bind(tempAddress)
                ' A backlog of 1 is enough because only one connection is ever accepted before the
                ' listener is closed.
                Me.ListenerSocket.Listen(1)

                'Read the port number that was allocated to this local port (for use in the message to the remote server
                Dim localEndPoint = DirectCast(Me.ListenerSocket.LocalEndPoint, Net.IPEndPoint)
                ' The real port is known only after Bind, because 0 was requested.
                Me.ListeningOnPort = localEndPoint.Port

                'As the local host port is already open for a connection, the accept call below will NEVER fail. Either an error will be raised, or the local client will connect, and say that the call should succeed.
                Me.ListenerSocket.BeginAccept(AddressOf Me.AcceptCallback, Me.ListenerSocket)

                'Record the date and time the accept request was sent, and start the timmer for the call overtime.
                TimeSinceBeginAcceptRequest.Restart()

            Catch ex As Exception
                ' Any failure during setup goes through the same cleanup path as a runtime
                ' failure, with the exception text as the error message.
                CleanupAndRequestRemoveMe(ex.Message)
            End Try
        End Sub

#Region "TCP Listener Connection Handling"

        'A connection have been established and this method is called.
        'The Accept call MUST be called on the listener socked that instantied the call. In this case "ListenerSocket"
        Private Sub AcceptCallback(ByVal asyncResult As IAsyncResult)
            ' Runs on an I/O thread. The listener is closed after the first accept, so each
            ' channel serves exactly one local connection.
            Try
                'At this point, the local program is connected to the ListenerSocket, but communication does not yet take place through this socket.
                'Start ->
                'I have never seen a reason to the statement below, but lets just do what MS says (and hope that they are not including a requirement in their documentation because of internal implementation details.
                Me.ChannelLocalSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                'End <-

                'The line below is MS documented twice, and its purpose is to grant access to a newly established socket connection (in this case a client socket) 
                'so that the server can start a communication session with that client.
                Me.ChannelLocalSocket = Me.ListenerSocket.EndAccept(asyncResult)
                'The timmer should be disabled as the ChannelLocalSocket is now connected, and ready to receive data.
                Me.WakeUpAndDoWorkTimer.Enabled = False

                'A socket that has issues a call to accept, MUST be closed.
                Me.ListenerSocket.Close()

                'Connecting to the remote host is done asyncronously, so a call is initiated which will than return immedietly.
                ConnectToRemoteHost()
            Catch ex As Exception
                'The channel in this state, will cause a disaster recovery.
                Me.ChannelLocalSocketErrorHasOccurred = True
                ' With the error flag set, every later Begin and callback method exits at its
                ' first check.
                CleanupAndRequestRemoveMe(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Connects the local socket to the remote program through the tunnel. 
        ''' </summary>
        ''' <remarks>If the connection is successful, begin to read and send and receive data between the local program</remarks>
        Private Sub ConnectToRemoteHost()
            Try
                'Set the connection state to Connecting and call the event to indicate that the connection process have been started.
                ChannelConnectionState = ConnectionState.Connecting
                ' State becomes Connecting before the CreateChannel request is queued, so
                ' listeners see it before any reply can arrive.
                RaiseEvent OnChannelStateChanged(ChannelConnectionState)
                'Send a message to the Draderex Tunnel to request that the remote tunnel allocate a socket and connect it to the remote server.
                Dim sendMessage = MessageManager.GetAvailableMessage
                sendMessage.EraseMessageData()
                sendMessage.Channel = Me.ChannelNumber
                sendMessage.Command = Command.CreateChannel
                ' Four bytes of the Int32 port go in machine byte order (BitConverter). The
                ' message index becomes 7 + 4 = 11 and the stored length 9.
                Dim bytesToWrite = BitConverter.GetBytes(Me.ServerPort)
                sendMessage.WriteToData(bytesToWrite)
                'Send the message to the tunnel through the Tunnel Manager class.
                Me.TunnelMgr.EnqueMessageAndBeginSendToTunnel(sendMessage)
            Catch ex As Exception
                CleanupAndRequestRemoveMe(ex.Message)
            End Try
        End Sub
#End Region

#Region "Function and Subs to handle the call back from the Message class"
        'All methods within this class should check the value of the 'CleanupAndRemoveMe has been done' variable to ensure that the conditions assumed to exist are still existing.

        ''' <summary>
        ''' Processes a message that originated from the tunnel in this thread.
        ''' </summary>
        ''' <param name="messageFromTunnel">The message that came from the tunnel</param>
        Friend Sub ProcessMessageFromTunnel(ByVal messageFromTunnel As Message)
            ' The command byte comes from the peer. Values outside Data, CreateChannelReply and
            ' DestroyChannel fall to Case Else and only raise an error.
            Select Case messageFromTunnel.Command
                Case Command.Data
                    'Messages that contains data are return to the pool immedietly in this proc, and should not be returned elsewhere.
                    EnqueMessageAndBeginSendToSocket(messageFromTunnel)
                Case Command.CreateChannelReply
                    ProcessCreateChannelReply(messageFromTunnel)
                Case Command.DestroyChannel
                    ProcessDestroyChannel(messageFromTunnel)
                Case Else
                    'The tunnel manager class have some how recived a full message from the tunnel that the client do not recognise. 
                    LastErrorMessage = String.Format("The channel {0} recived an unexpected command ({1}) from the server.", Me.ChannelNumber.ToString, messageFromTunnel.Command.ToString)
                    RaiseEvent OnErrorOccurred(LastErrorMessage)
            End Select
        End Sub

        ''' <summary>
        ''' Process the create channel reply message.
        ''' </summary>
        ''' <param name="messageFromTunnel"></param>
        ''' <remarks>This method will initiate the first listen and send data to the tunnel</remarks>
        Private Sub ProcessCreateChannelReply(ByVal messageFromTunnel As Message)
            ' The reply carries nothing this method uses, so the message is released at once.
            MessageManager.ReturnMessageToPool(messageFromTunnel)

            'Set the connection state to connected and call the event to indicate that We've connected.
            ChannelConnectionState = ConnectionState.Connected
            RaiseEvent OnChannelStateChanged(ChannelConnectionState)

            ' Reading from the local program starts only now. Until the remote side confirms, its
            ' bytes wait in the local socket's receive buffer.
            BeginReceiveSocket()
        End Sub

        ''' <summary>
        ''' Process the remote server disconnection. This method will do a disaster recovery, and Cleanup the connection and ask the CMM class to remove this class immedietly.
        ''' </summary>
        ''' <param name="messageFromTunnel"></param>
        Private Sub ProcessDestroyChannel(ByVal messageFromTunnel As Message)
            MessageManager.ReturnMessageToPool(messageFromTunnel)

            'Set the connection state to disconnected and call the event to indicate that We've disconnected.
            ChannelConnectionState = ConnectionState.Disconnected
            RaiseEvent OnChannelStateChanged(ChannelConnectionState)

            ' The state was set to Disconnected above, so this cleanup does not send a
            ' DestroyChannel back. The empty text suppresses the error event.
            CleanupAndRequestRemoveMe("")
        End Sub
#End Region

        ''' <summary>
        ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so this can run at the same
        ''' time as socket callbacks.
        ''' </summary>
        Private Sub WakeUpAndDoWork(ByVal source As Object, ByVal e As Timers.ElapsedEventArgs)
            Dim ElapsedMilliseconds As Long
            SyncLock ChannelSendResorceLocker
                ElapsedMilliseconds = TimeSinceBeginAcceptRequest.ElapsedMilliseconds
            End SyncLock
            ' The channel times out while no local program has connected. A channel already marked
            ' as failed is left to the error path instead of being timed out.
            If (ElapsedMilliseconds > 8000) AndAlso Not Me.ChannelLocalSocketErrorHasOccurred AndAlso ((Me.ChannelLocalSocket Is Nothing) OrElse Not Me.ChannelLocalSocket.Connected) Then
                CleanupAndRequestRemoveMe("SocketChannelManager timmed out waiting for local program to connect.")
            End If
        End Sub

#Region "Functions that initiate and handle the call back from the sockets wire code."
        'All methods within this class should check the value of the 'CleanupAndRemoveMe has been done' variable to ensure that the conditions assumed to exist are still existing.

        ''' <summary>
        ''' Starts the reading process from the local socket using the BeginReceiveSocket. 
        ''' </summary>
        Friend Sub BeginReceiveSocket()
            Try
                ' After cleanup or a local socket error, no new receive may start on the socket.
                If Me.CleanupAndRemoveMeHaveBeenDone OrElse Me.ChannelLocalSocketErrorHasOccurred Then Exit Sub

                'If the ChannelHasActiveReceive is true, then the Receive callback handler class will start the next receive. Otherwise no more data will be sent.
                SyncLock Me.ChannelReceiveResorceLocker
                    ' At most one receive is outstanding. A second call while one is pending does
                    ' nothing, which keeps data in read order.
                    If Not ChannelHasActiveReceive Then
                        Me.ChannelHasActiveReceive = True

                        'Setup a MMM Message to contain the message to be send to the tunnel. 
                        Me.SocketReadMessage = MessageManager.GetAvailableMessage
                        ' Initialize resets the index to 0, and EraseMessageData then moves it
                        ' past the 7 header bytes. Calling them in the other order would leave
                        ' received data over the header.
                        Me.SocketReadMessage.Initialize()
                        Me.SocketReadMessage.Channel = Me.ChannelNumber
                        Me.SocketReadMessage.Command = Command.Data
                        Me.SocketReadMessage.EraseMessageData()

                        ' Data lands directly after the header at index 7, with up to
                        ' FreeByteCount (8000 - 7 = 7993) bytes per receive.
                        Me.ChannelLocalSocket.BeginReceive(SocketReadMessage.FullMessage, SocketReadMessage.DisplacementIndex, SocketReadMessage.FreeByteCount, SocketFlags.None, AddressOf Me.BeginReceiveSocketCallback, Me)
                    End If
                End SyncLock
            Catch ex As Exception
                Me.ChannelLocalSocketErrorHasOccurred = True
                Me.LastErrorMessage = ex.Message
                RaiseEvent OnErrorOccurred(Me.LastErrorMessage)
                DisconnectFromRemoteHost()
            End Try
        End Sub

        Private Sub BeginReceiveSocketCallback(ByVal asyncResult As IAsyncResult)
            Try
                ' Callbacks can still arrive after cleanup has closed the socket. Without this
                ' check, EndReceive would run on a closed socket.
                If Me.CleanupAndRemoveMeHaveBeenDone OrElse Me.ChannelLocalSocketErrorHasOccurred Then Exit Sub

                'Store and process the data read by the async receive.
                Dim bytesReadCount = Me.ChannelLocalSocket.EndReceive(asyncResult)
                ' This setter also advances DisplacementIndex. It must be set once per receive,
                ' because setting it twice would count the bytes twice.
                Me.SocketReadMessage.BytesLastReadCount = bytesReadCount

                ' The length field is the index minus the 2 length bytes. For example, a read of
                ' 100 bytes gives index 107 and a stored length of 105.
                Me.SocketReadMessage.StoreNewMessageLength()

                'Handle the disconnection that sould not happen
                'NOTE: Because the Remote Sockets immedietly sends a DestroyChannel command when the original host disconnects. This condition will only occur if the local program disconnects the socket without sending any data.
                If Me.SocketReadMessage.BytesLastReadCount = 0 Then
                    ' EndReceive returns 0 when the local program has closed its side, so the
                    ' remote end is told to destroy the channel.
                    MessageManager.ReturnMessageToPool(Me.SocketReadMessage)
                    DisconnectFromRemoteHost()
                    Exit Sub
                End If

                'There is room in the message for additional data. So request the tunnel to send this message to the remote host when it can do so.
                'It is done this way to limit the amount of data send over the tunnel by each channel. Without this, a transfer intensive channel could gain priority on the tunnel and hog resources.

                'Before signalling that it is safe to call the BeginReceive again, ensure that the last message put into the que is fully send, otherwise the order of the messages could be wrong.
                SyncLock Me.ChannelReceiveResorceLocker
                    ' This callback does not start the next receive itself. Clearing the flag lets
                    ' the next BeginReceiveSocket call start one.
                    Me.ChannelHasActiveReceive = False
                    ' Queuing happens under the receive lock, so a following receive cannot queue
                    ' its message ahead of this one. This channel does not write to the message
                    ' again, because the next receive takes a fresh one from the pool.
                    Me.TunnelMgr.EnqueMessageAndBeginSendToTunnel(SocketReadMessage)
                End SyncLock

            Catch ex As Exception
                Me.ChannelLocalSocketErrorHasOccurred = True
                Me.LastErrorMessage = ex.Message
                RaiseEvent OnErrorOccurred(Me.LastErrorMessage)
                DisconnectFromRemoteHost()
            End Try
        End Sub

        ''' <summary>
        ''' Takes ownership of a Data message from the tunnel. It is returned to the pool only after
        ''' it has been fully sent to the local program.
        ''' </summary>
        Friend Sub EnqueMessageAndBeginSendToSocket(ByVal messageToQue As Message)
            SyncLock ChannelSendResorceLocker
                Me.ChannelWriteMessageQue.Enqueue(messageToQue)
                ' Only one send is outstanding at a time. A message added during a send is picked
                ' up by the callback of that send.
                If Not Me.ChannelHasActiveSend Then
                    'The is no active channel, so start a new one
                    BeginSendToSocket()
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Starts a the process of sending data to socket 
        ''' </summary>
        ''' <remarks>If the channel server can save data, it is simply added to the end of the buffer. If the line is clear, a new send
        ''' is initiated. The Async call will ensure that all the data is send, and when that is done BeginSendToSocket is called to 
        ''' remove the first data package from the buffer, and send it over the line.</remarks>
        Private Sub BeginSendToSocket()
            'The destination servers ability to receive data can pause the stream at any time. To be able to handle this situation, the sender should use the async methods supplied with BeginSend, and use the EndSend to
            'determin when it is safe to start another send. If more data is send without ensuring that you are allowed to send at that moment in time, the background software will start to chop and cut the send stream to 
            'make it work. When done in this wilfull disreguared manner, the remote receiving socket can receive data and complete the EndReceive, but some of the data send will be missing. The approapriate way to send, and
            'the only safe way to send, is to call BeginSend, and await the EndSend to be called before ending another send request. The StartSend method will also stop and start depending on data being added to the send
            'buffer, and the sockets availability to send new data.
            Try
                If Me.CleanupAndRemoveMeHaveBeenDone OrElse Me.ChannelLocalSocketErrorHasOccurred Then Exit Sub

                ' The caller must hold ChannelSendResorceLocker and the queue must not be empty,
                ' because Peek throws InvalidOperationException on an empty queue. Peek rather
                ' than Dequeue keeps the message owned by the queue until EndSend.
                Dim sendMessage = CType(Me.ChannelWriteMessageQue.Peek, Message)
                ' Set before BeginSend, so a message enqueued while this send is pending is not
                ' sent in parallel.
                Me.ChannelHasActiveSend = True
                ' Only the data after the 7 header bytes goes to the local program,
                ' MessageDataLength bytes in all.
                Me.ChannelLocalSocket.BeginSend(sendMessage.FullMessage, MessageManager.ProtocalLengthOfOverhead, sendMessage.MessageDataLength, SocketFlags.None, AddressOf Me.BeginSendToSocketCallback, Me)
            Catch ex As Exception
                Me.ChannelLocalSocketErrorHasOccurred = True
                Me.LastErrorMessage = ex.Message
                RaiseEvent OnErrorOccurred(Me.LastErrorMessage)
                DisconnectFromRemoteHost()
            End Try
        End Sub

        Private Sub BeginSendToSocketCallback(ByVal asyncResult As IAsyncResult)
            Try
                If Me.CleanupAndRemoveMeHaveBeenDone OrElse Me.ChannelLocalSocketErrorHasOccurred Then Exit Sub

                ' EndSend must complete before the message is dequeued, because its buffer is
                ' still in use until then.
                Me.ChannelLocalSocket.EndSend(asyncResult)

                SyncLock ChannelSendResorceLocker
                    'Discard the last message as it has been completely processesed now.
                    Dim completedMessage As Message = CType(Me.ChannelWriteMessageQue.Dequeue, Message)
                    MessageManager.ReturnMessageToPool(completedMessage)

                    ' The next send starts while the lock is still held, so a concurrent enqueue
                    ' cannot start a second send.
                    If ChannelWriteMessageQue.Count > 0 Then
                        'There are more messages that have not yet been send. So start the send again, this time with the next message to be send.
                        'Note that the BeginRecieve has finished and will normally accept a new message to be added to the end of this que.
                        'To allow the BeginReceive to excpect a signal to continue after this new BeginSend have begon, it is important that all the messages in the com buffer are copied into the algorithm buffer before the BeginSend is called.
                        'Otherwise the transfer of information might be severly intereupted.
                        'The EndReceive will set the ChannelHasActiveReceive to false and will restart the BeginReceive again if no send is active.
                        BeginSendToSocket()
                    Else
                        'There is no more data in the write que, so it is save to allow a new send.
                        Me.ChannelHasActiveSend = False
                    End If
                End SyncLock
            Catch ex As Exception
                Me.ChannelLocalSocketErrorHasOccurred = True
                Me.LastErrorMessage = ex.Message
                RaiseEvent OnErrorOccurred(Me.LastErrorMessage)
                DisconnectFromRemoteHost()
            End Try
        End Sub

#End Region

#Region "Cleanup Subs"
        'All methods within this class should check the value of the 'CleanupAndRemoveMe has been done' variable to ensure that the conditions assumed to exist are still existing.

        ''' <summary>
        ''' Shutdowns and closes the communicaiton channel, release the channel for other calling programs.
        ''' </summary>
        ''' <param name="errorMessage">[Optional] if specified the proc will raise the error event.</param>
        Friend Sub CleanupAndRequestRemoveMe(ByVal errorMessage As String)
            Try
                ' The timer is stopped first, so the timeout check cannot start another cleanup.
                ' Empty text means a silent shutdown with no error event; callers pass an empty
                ' string rather than Nothing.
                Me.WakeUpAndDoWorkTimer.Enabled = False

                'Set the error message to be returned and raise the event if the calling procedure wants anything else than a silent shutdown.
                If errorMessage.Length > 0 Then
                    Me.LastErrorMessage = errorMessage
                    RaiseEvent OnErrorOccurred(Me.LastErrorMessage)
                End If

                'Send a message to the tunnel manager that will inform the remote server that this channel have been closed. The remote server
                'should close the communications to the remote client program, and dispose any memory used.
                'The disconnectFromRemoteHost will initiate the sending of a message to the tunnel manager.
                If Me.ChannelConnectionState = ConnectionState.Connected Then
                    'It is assumed when the CleanupAngRemoveMe is called that the LocalSock has not been used to send or receive data ever.
                    DisconnectFromRemoteHost()
                    'Ensure that no other Cleanup proc will be called for this socket
                    Exit Sub
                Else
                    'Make certain that the cleanup and remove me have not yet been issued as some of the conditions needed that has gone out of scope are in scope, and will parse the threshhold that might have taken
                    'place since the original dispose and it are used.
                    If Me.CleanupAndRemoveMeHaveBeenDone Then Exit Sub

                    'Signal to all call back methods that the channel have already started the dispose process and to not enter any more critical code.
                    Me.CleanupAndRemoveMeHaveBeenDone = True
                End If
            Catch ex As Exception
                'Ignore anything that goes wrong. The only stuff done here when encountering an error (and should be done, is to kill threads as they might cause an error state. Other than that, the whole connection is setting 
                'as disposed, and therfor everything is irrelevant.
            End Try

            'Cleanup and close the local socket connection to the local host
            Try
                ' Shutdown before Close lets the local program see an orderly close. It throws if
                ' the socket is already closed or was never connected, so errors are ignored.
                Me.ChannelLocalSocket.Shutdown(SocketShutdown.Both)
            Catch ex As Exception
                'Ignore any erros (there are bug in MS socket.shutdown that will point the innocent coder in a wrong direction if we used the LastErrorMessage)
            End Try

            Try
                If Me.ListenerSocket IsNot Nothing Then Me.ListenerSocket.Close()
                If Me.ChannelLocalSocket IsNot Nothing Then Me.ChannelLocalSocket.Close()
                ' Removal is requested only after Close returns. If Close throws, this call is
                ' skipped.
                CleanupAndRequestRemoveMe()
            Catch ex As Exception
                'Whether the close works or not, the next line will clean up this object. Which will ensure - all though not per defintion - that all handles used by this object are also being closed for good.
            End Try
        End Sub


        ''' <summary>
        ''' The manager is identified to the ChannelManagerManager by ChannelNumber alone.
        ''' </summary>
        Friend Sub CleanupAndRequestRemoveMe()
            'Remove the channel from the chaneldictionary and initiate the process that will remove the channel.
            ChannelMgrMgr.RemoveChannelManager(Me.ChannelNumber)
        End Sub

        Private Sub DisconnectFromRemoteHost()
            Try
                ' Only a Connected channel has a remote side to tear down. A second call finds
                ' Disconnecting and sends nothing more.
                If Me.ChannelConnectionState <> ConnectionState.Connected Then Exit Sub

                ' The state leaves Connected before the message is sent, so repeated error paths
                ' queue at most one DestroyChannel in sequence.
                Me.ChannelConnectionState = ConnectionState.Disconnecting
                RaiseEvent OnChannelStateChanged(ChannelConnectionState)

                ' EraseMessageData leaves only the header: index 7 and a stored length of 5.
                Dim sendMessage = MessageManager.GetAvailableMessage
                sendMessage.EraseMessageData()
                sendMessage.Channel = Me.ChannelNumber
                sendMessage.Command = Command.DestroyChannel
                'The DestroyChannel message does not have any data (in the message contents), so simply erase the message data.
                'The TunnelMgr will send the disconnect message to the tunnel, and upon transmition being completed the newly freed memory object will be returned to the pool.
                Me.TunnelMgr.EnqueMessageAndBeginSendToTunnel(sendMessage)
            Catch ex As Exception
                ' Failures here raise the error event only. The channel is not removed from this
                ' path.
                LastErrorMessage = ex.Message
                RaiseEvent OnErrorOccurred(Me.LastErrorMessage)
            End Try
        End Sub
#End Region

    End Class

End Namespace

' Runs one numbered channel through the tunnel: it asks the far end to connect to a port, sends
' data messages, and gathers the payload of incoming data into a byte queue that the application
' reads. The tunnel side passes each incoming message to ProcessMessageFromTunnel, which
' dispatches on its command. A create reply makes the channel Connected; a destroy makes it
' Disconnected and removes it from ChannelManagerManager. Reads and the notification check all
' lock on the byte queue. Data-available events are one-shot: the application sets
' DataavailableNotificationOption, the event fires once when its condition holds, and the option
' falls back to DontNotify until set again.
Namespace SolvoVia
Public Class ClientChannelManager

    Public Delegate Sub DataAvailable(ByVal NumberOfBytesAvailable As Integer)
    Public Delegate Sub ChannelStateChanged(ByVal ChannelConnectionState As ConnectionState)
    Public Delegate Sub ErrorOccurred(ByVal LastErrorMessage As String)

    Private m_ChannelNumber As Byte
    Private m_Port As Integer
    Private m_LastErrorMessage As String
    Private m_ChannelConnectionState As ConnectionState

    Public Sub New(ByVal newChannelNumber As Byte, ByVal newPort As Integer, ByVal channelManagerMgr As ChannelManagerManager, ByVal newTunnelMgr As TunnelManager)

        ChannelNumber = newChannelNumber
        Port = newPort
        ChannelMgrMgr = channelManagerMgr
        TunnelMgr = newTunnelMgr

        'In case the app uses the GetAllDataFromQueue in V1.0 way, we will never
        'be able to fill this up.... as there are only 256 possible channel numbers
        'and if each channel had 65535 bytes, that is a lot of memory, 
        'but any more than this is too much for a chat session (we hope) and the app will get
        'notified of data available and read from the queue before it fills up.
        'Chat programs should not send more than (the chat program defined)
        'one screen's worth of data which is likely to be something like 200 bytes, but
        'better safe than sorry... so lets make the holding queues size 8000 which is about
        'as big as any screen at the time of writing.  The app should read/empty this queue
        'once it starts receiving the data available event from this object.

        ChannelDataRecivedByteQue = New Queue(8000)
        ' Until the application picks an option, incoming data raises no event.
        m_dataavailableNotificationOption = DataavailableNotificationOptions.DontNotify

        ChannelConnectionState = ConnectionState.Disconnected

    End Sub

    ''' <summary>
    ''' The state becomes Connecting now; it becomes Connected only when the server's
    ''' CreateChannelReply reaches ProcessCreateChannelReply.
    ''' </summary>
    Public Sub ConnectToRemoteHost()

        ChannelConnectionState = ConnectionState.Connecting
        RaiseEvent OnChannelStateChanged(ChannelConnectionState)

        Dim newCreateMessage As DraderexMessageManager.Message = DraderexMessageManager.MessageManager.GetAvailableMessage()
        newCreateMessage.EraseMessageData()
        newCreateMessage.Channel = Me.ChannelNumber
        newCreateMessage.Command = DraderexMessageManager.Command.CreateChannel
        ' The payload is the port's four Integer bytes in the platform's byte order.
        Dim portBytes As Byte() = BitConverter.GetBytes(Me.Port)
        newCreateMessage.WriteToData(portBytes)

        TunnelMgr.EnqueMessageAndBeginSendToTunnel(newCreateMessage)

    End Sub

    Public Sub DisconnectFromRemoteHost()

        ' Only a connected channel sends a destroy request; in any other state the call does
        ' nothing.
        If ChannelConnectionState <> ConnectionState.Connected Then
            Return
        End If

        ' The state becomes Disconnected, and the channel leaves the manager, only when the tunnel
        ' delivers DestroyChannel.
        ChannelConnectionState = ConnectionState.Disconnecting
        RaiseEvent OnChannelStateChanged(ChannelConnectionState)

        Dim newMessage As DraderexMessageManager.Message = DraderexMessageManager.MessageManager.GetAvailableMessage()
        newMessage.EraseMessageData()
        newMessage.Channel = ChannelNumber
        newMessage.Command = DraderexMessageManager.Command.DestroyChannel
        TunnelMgr.EnqueMessageAndBeginSendToTunnel(newMessage)

    End Sub

    Public Sub SendBytesToChannel(ByVal bytesToWrite As Byte())

        ' Bytes sent while not connected are dropped without any error.
        If ChannelConnectionState <> ConnectionState.Connected Then
            Return
        End If

        Dim newMessage As DraderexMessageManager.Message = DraderexMessageManager.MessageManager.GetAvailableMessage()
        ' Each call must fit in one message; larger data is refused rather than split, so the
        ' caller has to send it in pieces.
        If bytesToWrite.Length > newMessage.FreeByteCount Then
            LastErrorMessage = String.Format("Request to send {0} bytes exceeds maximum of {1}.", bytesToWrite.Length, newMessage.FreeByteCount)
            Throw New SystemException(LastErrorMessage)
        End If

        newMessage.EraseMessageData()
        newMessage.Channel = ChannelNumber
        newMessage.Command = DraderexMessageManager.Command.Data
        newMessage.WriteToData(bytesToWrite)

        TunnelMgr.EnqueMessageAndBeginSendToTunnel(newMessage)

    End Sub

    Public ReadOnly Property BytesAvailableInQueueCount As Integer

        Get
            Dim countOfBytesAvail As Integer
            SyncLock ChannelDataRecivedByteQue
                countOfBytesAvail = ChannelDataRecivedByteQue.Count
            End SyncLock
            Return countOfBytesAvail

        End Get

    End Property


    ''' <summary>
    ''' Only TwoByteLengthIncudesItsOwnLenth allows message-level reads and notifications. With
    ''' NotSpecified, GetMessageFromQueue returns Nothing and NotifyMessageavailable never fires.
    ''' </summary>
    Public Property ChannelMessageType As MessageType

    Public Enum MessageType
        NotSpecified
        TwoByteLengthIncudesItsOwnLenth
        ' Names the client's other parts use; they all read whole messages with GetMessageFromQueue.
        UnencryptedObject = TwoByteLengthIncudesItsOwnLenth
        PlainText = TwoByteLengthIncudesItsOwnLenth
        Bytes_MultiMessage = TwoByteLengthIncudesItsOwnLenth
    End Enum

    ''' <summary>
    ''' Holds payload bytes as boxed Objects in arrival order, across message boundaries. It is also
    ''' the lock object for every read and for the notification check.
    ''' </summary>
    Private Property ChannelDataRecivedByteQue As Queue

    Public Property ChannelNumber As Byte
        Get
            Return m_ChannelNumber
        End Get
        Private Set(ByVal value As Byte)
            m_ChannelNumber = value
        End Set
    End Property

    Public Property ChannelConnectionState As ConnectionState
        Get
            Return m_ChannelConnectionState
        End Get
        Private Set(ByVal value As ConnectionState)
            m_ChannelConnectionState = value
        End Set
    End Property

    Public Enum ConnectionState
        Connecting
        Connected
        Disconnecting
        Disconnected
        ' Name the client's other parts use for this state.
        con_established = Connected
    End Enum

    Private m_dataavailableNotificationOption As DataavailableNotificationOptions
    Public Enum DataavailableNotificationOptions
        DontNotify
        NotifyAnyDataavailable
        NotifyMessageavailable
        ' Names the client's other parts use; each arms a notification for the next whole message
        ' (028 re-arms its delivery channel with NoNotification once it has read the queue, as it
        ' re-arms the menu channel with Trappable_Event, so later deliveries and agent requests are
        ' still seen).
        ChannelDataRecievedEvent = NotifyMessageavailable
        DataIsAppended = NotifyMessageavailable
        Trappable_Event = NotifyMessageavailable
        NotifyWhenBufferIsEmpty = NotifyMessageavailable
        NoNotification = NotifyMessageavailable
    End Enum

    Public Property DataavailableNotificationOption As DataavailableNotificationOptions
        Get
            Return m_dataavailableNotificationOption
        End Get

        Set(ByVal value As DataavailableNotificationOptions)
            ' Any option other than DontNotify checks the queue at once, so data that arrived
            ' before the option was set still raises the event.
            m_dataavailableNotificationOption = value
            If m_dataavailableNotificationOption <> DataavailableNotificationOptions.DontNotify Then
                NotifyOfDataAvailable()
            End If
        End Set
    End Property


    Public Event OnChannelStateChanged As ChannelStateChanged

    Public Event OnDataAvailable As DataAvailable
    Public Event OnErrorOccurred As ErrorOccurred

    Public Property LastErrorMessage As String
        Get
            Return m_LastErrorMessage
        End Get
        Private Set(ByVal value As String)
            m_LastErrorMessage = value
        End Set
    End Property

    Private Property TunnelMgr As TunnelManager
    Private Property ChannelMgrMgr As ChannelManagerManager

    Public Property Port As Integer
        Get
            Return m_Port
        End Get
        Private Set(ByVal value As Integer)
            m_Port = value
        End Set
    End Property

    ''' <summary>
    ''' Called by the tunnel side for each message addressed to this channel. The Data,
    ''' CreateChannelReply and DestroyChannel handlers each return the message to the pool.
    ''' </summary>
    Friend Sub ProcessMessageFromTunnel(ByVal messageFromTunnel As DraderexMessageManager.Message)

        Select Case messageFromTunnel.Command

            Case DraderexMessageManager.Command.Data
                ProcessDataFromTunnel(messageFromTunnel)

            Case DraderexMessageManager.Command.CreateChannelReply
                ProcessCreateChannelReply(messageFromTunnel)

            Case DraderexMessageManager.Command.DestroyChannel
                ProcessDestroyChannel(messageFromTunnel)

            Case Else
                Me.LastErrorMessage = String.Format("The channel {0} recived an unexpected command ({1}) from the server.", Me.ChannelNumber.ToString, messageFromTunnel.Command.ToString())
                RaiseEvent OnErrorOccurred(Me.LastErrorMessage)

        End Select

    End Sub

    Private Sub ProcessDataFromTunnel(ByVal messageFromTunnel As DraderexMessageManager.Message)

        SyncLock ChannelDataRecivedByteQue
            ' The payload runs from just past the header to DisplacementIndex - 1. For example,
            ' with an H-byte header and a DisplacementIndex of H + 10, ten bytes are queued.
            Dim lastIndexedInMessage As Integer = messageFromTunnel.DisplacementIndex - 1
            Const firstBytePosition As Integer = DraderexMessageManager.MessageManager.ProtocalLengthOfOverhead 'skip the header data.
            Dim fullMessage As Byte() = messageFromTunnel.FullMessage
            For i As Integer = firstBytePosition To lastIndexedInMessage
                Me.ChannelDataRecivedByteQue.Enqueue(fullMessage(i))
            Next
        End SyncLock

        ' The bytes are already copied, so the message can go back to the pool before the
        ' application is told.
        DraderexMessageManager.MessageManager.ReturnMessageToPool(messageFromTunnel)

        NotifyOfDataAvailable()

    End Sub

    ''' <summary>
    ''' Under the queue lock, decides whether the current option is met and how many bytes to
    ''' report. It raises the event after leaving the lock, so the application's handler does not
    ''' run while the lock is held.
    ''' </summary>
    Private Sub NotifyOfDataAvailable()

        Dim notifyApp As Boolean = False
        Dim lengthOfNextMessageAvaliable As Integer = 0

        SyncLock ChannelDataRecivedByteQue

            Dim bytesAvailableInQue As Integer = 0
            bytesAvailableInQue = Me.ChannelDataRecivedByteQue.Count
            If bytesAvailableInQue > 0 Then

                Select Case m_dataavailableNotificationOption

                    Case DataavailableNotificationOptions.NotifyAnyDataavailable
                        notifyApp = True
                        lengthOfNextMessageAvaliable = bytesAvailableInQue

                    Case DataavailableNotificationOptions.NotifyMessageavailable

                        Select Case Me.ChannelMessageType

                            Case MessageType.TwoByteLengthIncudesItsOwnLenth
                                ' Two bytes are needed before the length prefix can be read, and
                                ' the length counts the prefix itself. For example, a queue
                                ' starting 07 00 on a little-endian machine gives a length of 7,
                                ' so the event fires once at least 7 bytes are queued and reports
                                ' 7.
                                If bytesAvailableInQue > 1 Then
                                    Dim messageLength As Int16 = GetMessageLength()
                                    If bytesAvailableInQue >= messageLength Then
                                        notifyApp = True
                                        lengthOfNextMessageAvaliable = messageLength
                                    End If
                                End If
                        End Select

                End Select

            End If

        End SyncLock

        If notifyApp Then

            ' Cleared before raising, so each arming yields one event; the application has to set
            ' the option again to hear about the next data.
            Me.m_dataavailableNotificationOption = DataavailableNotificationOptions.DontNotify

            RaiseEvent OnDataAvailable(lengthOfNextMessageAvaliable)

        End If

    End Sub

    ''' <summary>
    ''' Empties the whole queue into one array, running any message boundaries together. It returns
    ''' Nothing, not an empty array, when the queue is empty.
    ''' </summary>
    Public Function GetAllDataFromQueue() As Byte()

        Dim returnData As Byte() = Nothing
        SyncLock ChannelDataRecivedByteQue
            If ChannelDataRecivedByteQue.Count > 0 Then
                Dim lastIndex As Integer = Me.ChannelDataRecivedByteQue.Count - 1
                ReDim returnData(Me.ChannelDataRecivedByteQue.Count - 1)
                For i As Integer = 0 To lastIndex
                    returnData(i) = CByte(Me.ChannelDataRecivedByteQue.Dequeue)
                Next
            End If
        End SyncLock

        Return returnData

    End Function

    Public Function GetDataFromQueue(ByVal bytesToGet As Integer) As Byte()

        Dim returnData As Byte() = Nothing
        SyncLock ChannelDataRecivedByteQue

            ' All or nothing: if bytesToGet is not positive, or fewer than bytesToGet bytes are
            ' queued, nothing is dequeued and Nothing is returned.
            If bytesToGet > 0 AndAlso ChannelDataRecivedByteQue.Count >= bytesToGet Then
                Dim lastIndex As Integer = bytesToGet - 1
                ReDim returnData(bytesToGet - 1)
                For i As Integer = 0 To lastIndex
                    returnData(i) = CByte(Me.ChannelDataRecivedByteQue.Dequeue)
                Next
            End If

        End SyncLock

        Return returnData

    End Function

    ''' <summary>
    ''' Dequeues exactly one whole message, including its two length bytes, once all of it has
    ''' arrived. A partial message stays queued and the call returns Nothing.
    ''' </summary>
    Public Function GetMessageFromQueue() As Byte()

        Dim returnData As Byte() = Nothing
        SyncLock ChannelDataRecivedByteQue

            Dim bytesAvailableInQue As Integer = 0
            bytesAvailableInQue = Me.ChannelDataRecivedByteQue.Count
            Select Case Me.ChannelMessageType

                Case MessageType.TwoByteLengthIncudesItsOwnLenth
                    If bytesAvailableInQue > 1 Then
                        Dim messageLength As Int16 = GetMessageLength()
                        If bytesAvailableInQue >= messageLength Then
                            Dim lastIndex As Integer = messageLength - 1
                            ReDim returnData(messageLength - 1)
                            For i As Integer = 0 To lastIndex
                                returnData(i) = CByte(Me.ChannelDataRecivedByteQue.Dequeue)
                            Next
                        End If
                    End If

            End Select

        End SyncLock

        Return returnData

    End Function

    ''' <summary>
    ''' Peeks at the first two queued bytes without removing them and reads them as a signed 16-bit
    ''' length in the platform's byte order. Callers hold the queue lock. Returns 0 when fewer than
    ''' two bytes are queued.
    ''' </summary>
    Private Function GetMessageLength() As Int16

        Dim returnData As Int16 = 0
        If ChannelDataRecivedByteQue.Count > 1 Then
            Dim twoByteArray As Byte() = New Byte(1) {}
            Dim index As Integer = 0
            For Each item As Object In ChannelDataRecivedByteQue
                Dim byteItem As Byte = CByte(item)
                index += 1
                If index = 1 Then
                    twoByteArray(0) = byteItem
                ElseIf index = 2 Then
                    twoByteArray(1) = byteItem
                    Exit For
                End If
            Next
            returnData = BitConverter.ToInt16(twoByteArray, 0)
        End If

        Return returnData

    End Function

    Private Sub ProcessCreateChannelReply(ByVal messageFromTunnel As DraderexMessageManager.Message)

        ' Channel 1 is the authentication channel, so its coming up is reported to the tunnel
        ' manager.
        If ChannelNumber = ChannelManagerManager.AuthenticationChannelNumber Then
            TunnelMgr.AuthenticationChannelIsUp = True
        End If
        DraderexMessageManager.MessageManager.ReturnMessageToPool(messageFromTunnel)

        ChannelConnectionState = ConnectionState.Connected
        RaiseEvent OnChannelStateChanged(ChannelConnectionState)

    End Sub

    Private Sub ProcessDestroyChannel(ByVal messageFromTunnel As DraderexMessageManager.Message)

        DraderexMessageManager.MessageManager.ReturnMessageToPool(messageFromTunnel)

        ' Tells the tunnel manager that the authentication channel is gone.
        If ChannelNumber = ChannelManagerManager.AuthenticationChannelNumber Then
            TunnelMgr.AuthenticationChannelIsUp = False
        End If

        ChannelConnectionState = ConnectionState.Disconnected
        RaiseEvent OnChannelStateChanged(ChannelConnectionState)

        ' After removal, ChannelManagerManager can hand this channel number to a new channel.
        CleanupAndRequestRemoveMe()

    End Sub

    ''' <summary>
    ''' Only takes this channel's number out of the manager's table; the object keeps its own state
    ''' and queued bytes.
    ''' </summary>
    Friend Sub CleanupAndRequestRemoveMe()

        ChannelMgrMgr.RemoveChannelManager(ChannelNumber)

    End Sub

End Class
End Namespace

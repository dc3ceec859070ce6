Imports System.Environment
Imports System.Net.Sockets
Imports System.Net
Imports System.threading
Imports SolvoVia.DraderexMessageManager

Namespace SolvoVia
''' <summary>
''' Keeps one encrypted TCP connection to the server that carries all channels. Outgoing messages
''' pass through TunnelSendMessageQue with one send in flight. Sent ones wait in
''' TunnelWriteHistoryQue until acknowledged and are resent after a reconnect. WakeUpAndDoWork runs
''' once a second for acknowledgements, pings, timeouts and retries.
''' </summary>
Public Class TunnelManager


    ''---------------------------------------------------------------
    ''   TunnelManager Properties
    ''---------------------------------------------------------------
    ' Tunnel Control
    Private m_LastErrorMessage As String
    Public Property LastErrorMessage As String
        Get
            Return m_LastErrorMessage
        End Get
        Private Set(value As String)
            m_LastErrorMessage = value
        End Set
    End Property

    Private m_SessionRequestError As Boolean
    Public Property SessionRequestError As Boolean
        Get
            Return m_SessionRequestError
        End Get
        Private Set(value As Boolean)
            m_SessionRequestError = value
        End Set
    End Property

    Private m_ShutdownStarted As Boolean
    Public Property ShutdownStarted As Boolean
        Get
            Return m_ShutdownStarted
        End Get
        Private Set(value As Boolean)
            m_ShutdownStarted = value
        End Set
    End Property

    Private m_ClientServerClockDiffInSeconds As Integer
    Public Property ClientServerClockDiffInSeconds As Integer
        Get
            Return m_ClientServerClockDiffInSeconds
        End Get
        Private Set(value As Integer)
            m_ClientServerClockDiffInSeconds = value
        End Set
    End Property

    ' Client/Server
    Private Property TunnelSocket As Socket
    Private Property ErrorOnTunnelSocket As Boolean

    Private m_TunnelLocalIpAddress As String
    Public Property TunnelLocalIpAddress As String
        Get
            Return m_TunnelLocalIpAddress
        End Get
        Private Set(value As String)
            m_TunnelLocalIpAddress = value
        End Set
    End Property

    Private m_TunnelRemoteIpAddress As String
    Public Property TunnelRemoteIpAddress As String
        Get
            Return m_TunnelRemoteIpAddress
        End Get
        Private Set(value As String)
            m_TunnelRemoteIpAddress = value
        End Set
    End Property

    Private m_TunnelRemotePort As Integer
    Public Property TunnelRemotePort As Integer
        Get
            Return m_TunnelRemotePort
        End Get
        Private Set(value As Integer)
            m_TunnelRemotePort = value
        End Set
    End Property

    Private Property ServerEncryptionKeyByteArray As Byte()
    Private Property ClientProtocolVersion As Byte

    Private Property SessionGuid As Guid
    Friend Property AuthenticationChannelIsUp As Boolean
    Private Property SessionEstablishedWithServer As Boolean

    ' Tunnel Read Variables
    Private Property GettingLength As Boolean
    Private Property LengthOfLastReceiveRequest As Integer
    Private Property TunnelReadMessage As Message

    ' Chore Timer().
    Private Property TunnelConnectionWorker As Thread
    Private Property WakeUpAndDoWorkTimer As Timers.Timer
    Private Property TimeSinceLastSend As Stopwatch
    Private Property TimeWithoutAReciveSinceASend As Stopwatch
    Private Property TimeSinceLastAcknowledgementSent As Stopwatch
    Private Property TimeSinceDisconnectRequested As Stopwatch
    Private Property TimeSinceLastConnectionFailure As Stopwatch

    ' Connection Metrics
    Private Property TimeSinceLastPingSent As Stopwatch
    ''' <summary>
    ''' The last 10 ping times in milliseconds.
    ''' </summary>
    Private Property PingTimeHistory As Queue

    Private m_AveragePingTime As Integer
    Public Property AveragePingTime As Integer
        Get
            Return m_AveragePingTime
        End Get
        Private Set(value As Integer)
            m_AveragePingTime = value
        End Set
    End Property

    Dim m_LastPingTime As Integer
    Dim m_MaxPingTime As Integer = 0

    Private m_DisconnectCount As Integer
    Public Property DisconnectCount As Integer
        Get
            Return m_DisconnectCount
        End Get
        Private Set(value As Integer)
            m_DisconnectCount = value
        End Set
    End Property

    Private m_ReconnectAttemptCount As Integer
    Public Property ReconnectAttemptCount As Integer
        Get
            Return m_ReconnectAttemptCount
        End Get
        Private Set(value As Integer)
            m_ReconnectAttemptCount = value
        End Set
    End Property

    Private m_TotalBytesSent As Long
    Public Property TotalBytesSent As Long
        Get
            Return m_TotalBytesSent
        End Get
        Private Set(value As Long)
            m_TotalBytesSent = value
        End Set
    End Property

    Private m_TotalBytesReceived As Long
    Public Property TotalBytesReceived As Long
        Get
            Return m_TotalBytesReceived
        End Get
        Private Set(value As Long)
            m_TotalBytesReceived = value
        End Set
    End Property

    Private m_TotalBytesOverall As Long
    Public Property TotalBytesOverall As Long
        Get
            Return m_TotalBytesOverall
        End Get
        Private Set(value As Long)
            m_TotalBytesOverall = value
        End Set
    End Property

    ' Synchronization Locks
    Private Property TunnelQueLocker As ArrayList
    Private Property TunnelSendMessageQue As Queue
    Private Property TunnelHasActiveSend As Boolean
    Private Property TunnelHasActiveSendLocker As ArrayList
    Friend Property TunnelWriteHistoryQue As Queue

    ''' <summary>
    ''' LastSent counts the non-acknowledgement messages sent here, and LastReceived is the number
    ''' of the last message received. The other two record what each side has acknowledged.
    ''' </summary>
    Friend Property LastSentMessageSequenceNumber As Integer
    Friend Property LastReceivedMessageSequenceNumber As Integer
    Friend Property LastMessageSequenceNumberAcknowledgedByTheOtherEnd As Integer
    Friend Property LastMessageSequenceNumberAcknowledgementWeHaveSent As Integer

    Friend Property MillisecondsBetweenConnectionAttemps As Integer

    ' Track Channels
    Private Property ChannelMgrMgr As ChannelManagerManager

    ' Encryption
    Private Property Crypt As Crypto

    Private Property TunnelEncryptedBytesSend As Byte()
    Private Property TunnelEncryptedBytesReceive As Byte()
    ''' <summary>
    ''' Bytes of the current incoming frame received so far, prefix included.
    ''' </summary>
    Private Property TunnelEncryptedBytesDisplacementIndex As Integer

    Public Enum ConnectionState
        Disconnected
        Connecting
        Negotiating
        Connected
        Disconnecting
        Reconnecting
        ' Names the client's other parts use for these states.
        NotStarted = Disconnected
        Closed = Disconnected
        Up = Connected
        ConnectedState = Connected
        ConnectionSuccessful = Connected
        SignedOn = Connected
        Authenticated = Connected
        TunnelAndWatchDogActive = Connected
        Listening = Connected
        SigningOn_HaveConnectedToATunnelPort_Connected_First_Part_of_message_confirms_login_of_tunnel_not_of_user = Connected
        Reconnected = Connected
        DisconnectRequested = Disconnecting
    End Enum

    Private m_TunnelConnectionState As ConnectionState
    Public Property TunnelConnectionState As ConnectionState
        Get
            Return m_TunnelConnectionState
        End Get
        Private Set(value As ConnectionState)
            m_TunnelConnectionState = value
        End Set
    End Property

    ''' <summary>
    ''' Snapshot handed to OnConnectionMetricChanged handlers.
    ''' </summary>
    Public Class ConnectionMetric
        ' Trigger and actual Metrics
        Enum ReasonsForNotification
            PingReply
            TunnelStateChanged
            ' Names the client's other parts use for these reasons.
            latestConnectionMetrics = PingReply
            ReconnectingAfterDisconnect = TunnelStateChanged
        End Enum
        Public ReasonForNotification As ReasonsForNotification
        ' Actual Metrics
        Public PingTimeHistory As Queue
        Public AveragePingTime As Integer
        Public LastPingTime As Integer
        Public MaxPingTime As Integer
        Public ReconnectAttemptCount As Integer
        Public DisconnectCount As Integer
        Public TotalBytesSent As Long
        Public TotalBytesReceived As Long
        Public TotalBytesOverall As Long
    End Class
    Public Delegate Sub ConnectionMetricChanged(CurrentConnectionMetrics As ConnectionMetric)

    Public Delegate Sub ConnectionStateChanged(TunnelConnectionState As ConnectionState)
    Public Delegate Sub ErrorOccurred(LastErrorMessage As String)
    Private Property TunnelConnectionStateLocker As ArrayList

    Private m_AutoResetEventToMakeCallerWait As Threading.AutoResetEvent


    ''---------------------------------------------------------------
    ''   TunnelManager Events
    ''---------------------------------------------------------------
    Public Event OnConnectionStateChanged As ConnectionStateChanged
    Public Event OnErrorOccurred As ErrorOccurred
    Public Event OnConnectionMetricChanged As ConnectionMetricChanged


    ''---------------------------------------------------------------
    ''
    ''   Name:   New
    ''
    ''   Inputs and Outputs:
    ''       Input:  N/A
    ''       Output: N/A
    ''
    ''   Description:
    ''       Constructor
    ''
    ''---------------------------------------------------------------
    Public Sub New()
        ''
        ''{
        ''
        ''---------------------------------------------------------------
        ''   Initialize Base Variables
        ''---------------------------------------------------------------
        SessionGuid = Guid.NewGuid()
        ' These ArrayLists serve only as lock objects.
        TunnelQueLocker = New ArrayList()
        TunnelConnectionStateLocker = New ArrayList()
        TunnelHasActiveSendLocker = New ArrayList()
        ClientProtocolVersion = 1
        AuthenticationChannelIsUp = False
        ShutdownStarted = False

        ''---------------------------------------------------------------
        ''   Initialize Arrays
        ''---------------------------------------------------------------
        TunnelEncryptedBytesSend = New Byte(8099) {}
        ' 8100 bytes per frame, including the 2-byte length prefix.
        TunnelEncryptedBytesReceive = New Byte(8099) {}

        ''---------------------------------------------------------------
        ''   Initialize Timers
        ''---------------------------------------------------------------
        TimeSinceLastSend = New Stopwatch()
        TimeWithoutAReciveSinceASend = New Stopwatch()
        TimeSinceLastAcknowledgementSent = New Stopwatch()
        TimeSinceDisconnectRequested = New Stopwatch()
        TimeSinceLastConnectionFailure = New Stopwatch()
        TimeSinceLastPingSent = New Stopwatch()
        WakeUpAndDoWorkTimer = New Timers.Timer()

        ''}
        ''
    End Sub

    ''' <summary>
    ''' Starts the first connection. Does nothing unless Disconnected with no session recorded.
    ''' Exceptions are reported through OnErrorOccurred, not thrown. The connect runs on a
    ''' thread-pool thread, so this returns before it completes.
    ''' </summary>
    Public Sub BeginConnectToServer(remoteIpAddress As String, remotePort As Integer)
        ''
        ''{
        ''
        Try
            If TunnelConnectionState <> ConnectionState.Disconnected Then
                ''---------------------------------------------------------------
                ''   If We have already connected, or are connecting, just exit
                ''---------------------------------------------------------------
                Return
            End If

            If SessionEstablishedWithServer Then
                ''---------------------------------------------------------------
                ''   If we have already established a session, we can not
                ''       call connect. We Need to be Disconectedd
                ''---------------------------------------------------------------
                Return
            End If


            ''---------------------------------------------------------------
            ''   Initialize Tunnel
            ''---------------------------------------------------------------
            TunnelRemoteIpAddress = remoteIpAddress
            TunnelRemotePort = remotePort
            SessionEstablishedWithServer = False
            SessionRequestError = False

            ''---------------------------------------------------------------
            ''   Initialize Collections
            ''---------------------------------------------------------------
            TunnelSendMessageQue = New Queue()
            TunnelWriteHistoryQue = New Queue()

            ''---------------------------------------------------------------
            ''   Initialize Connection Metric Properties
            ''---------------------------------------------------------------
            PingTimeHistory = New Queue()
            m_MaxPingTime = 0
            AveragePingTime = 0
            DisconnectCount = 0
            ReconnectAttemptCount = 0

            LastErrorMessage = ""
            LastSentMessageSequenceNumber = 0
            LastReceivedMessageSequenceNumber = 0
            LastMessageSequenceNumberAcknowledgedByTheOtherEnd = 0
            LastMessageSequenceNumberAcknowledgementWeHaveSent = 0
            MillisecondsBetweenConnectionAttemps = 3000
            m_AutoResetEventToMakeCallerWait = Nothing

            ' A new ChannelManagerManager on each call, so channels from an earlier call are not
            ' carried over.
            ChannelMgrMgr = New ChannelManagerManager(Me)

            TimeSinceLastSend.Reset()
            TimeWithoutAReciveSinceASend.Reset()
            TimeSinceLastAcknowledgementSent.Reset()
            TimeSinceDisconnectRequested.Reset()
            TimeSinceLastConnectionFailure.Reset()
            TimeSinceLastPingSent.Reset()

            ' One-second tick. System.Timers.Timer raises Elapsed on pool threads, so
            ' WakeUpAndDoWork can run alongside socket callbacks; that is why the shared
            ' stopwatches are locked.
            WakeUpAndDoWorkTimer.Interval = 1000.0
            RemoveHandler WakeUpAndDoWorkTimer.Elapsed, AddressOf WakeUpAndDoWork
            AddHandler WakeUpAndDoWorkTimer.Elapsed, AddressOf WakeUpAndDoWork

            WakeUpAndDoWorkTimer.Enabled = True

            StartConnectToServer()

        Catch ex As Exception
            LastErrorMessage = ex.ToString()
            RaiseEvent OnErrorOccurred(LastErrorMessage)
        End Try
        ''
        ''}
        ''
    End Sub

    ''' <summary>
    ''' Sends a ping if none is outstanding, then blocks the calling thread until ProcessPingReply
    ''' or ErrorDisconnectFromSocket signals. Returns at once when another call is already waiting
    ''' or the tunnel is not Connected. Don't call it from a handler raised on the receive path: the
    ''' reply cannot be processed until that handler returns.
    ''' </summary>
    Public Sub TestTunnel()
        Dim RequestPingSent As Boolean

        If m_AutoResetEventToMakeCallerWait IsNot Nothing Then
            Return
        End If

        If TunnelConnectionState <> ConnectionState.Connected Then
            Return
        End If

        RequestPingSent = False
        SyncLock TimeSinceLastPingSent
            If TimeSinceLastPingSent.IsRunning = False Then
                TimeSinceLastPingSent.Restart()
                RequestPingSent = True
            End If
        End SyncLock

        If RequestPingSent Then
            SendPingToServer()
        End If

        If TunnelConnectionState = ConnectionState.Connected Then
            m_AutoResetEventToMakeCallerWait = New Threading.AutoResetEvent(False)
            If TimeSinceLastPingSent.IsRunning Then
                m_AutoResetEventToMakeCallerWait.WaitOne()
            End If
            m_AutoResetEventToMakeCallerWait = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Tells the server a shutdown is beginning, carrying the last number acknowledged to it. Does
    ''' nothing while Disconnected or Disconnecting, and leaves the tunnel state unchanged.
    ''' </summary>
    Public Sub StartingShutdown()
        Dim Message As Message
        If TunnelConnectionState = ConnectionState.Disconnected Then
            Return
        End If
        If TunnelConnectionState = ConnectionState.Disconnecting Then
            Return
        End If

        ShutdownStarted = True

        Message = MessageManager.GetAvailableMessage()
        Message.EraseMessageData()
        Message.Channel = 0
        Message.Command = DraderexMessageManager.Command.BeginShutdown
        Message.MessageSequenceNumber = LastMessageSequenceNumberAcknowledgementWeHaveSent

        EnqueMessageAndBeginSendToTunnel(Message)

    End Sub

    ''' <summary>
    ''' Only Connected sends a Disconnect message. Connecting and Negotiating close the socket at
    ''' once. Reconnecting changes the state and starts the disconnect timeout, so a queued attempt exits.
    ''' </summary>
    Public Sub BeginDisconnectFromServer()
        Dim StartTheDisconnect As Boolean
        StartTheDisconnect = False
        SyncLock (TunnelConnectionStateLocker)
            Select Case TunnelConnectionState
                Case ConnectionState.Disconnected
                    ' We are already disconnected,
                    '   Exit without an error message.
                    Exit Sub

                Case ConnectionState.Connecting, _
                     ConnectionState.Negotiating
                    WakeUpAndDoWorkTimer.Enabled = False
                    TunnelConnectionState = ConnectionState.Disconnecting
                    RaiseEvent OnConnectionStateChanged(TunnelConnectionState)
                    ' Cleared so ErrorDisconnectFromSocket does not skip this as a repeat error.
                    ' It closes the socket, which makes a blocked handshake call fail, and moves
                    ' Disconnecting to Disconnected.
                    ErrorOnTunnelSocket = False
                    ErrorDisconnectFromSocket("Disconnect requested while trying to connect.")
                    Exit Sub

                Case ConnectionState.Connected
                    StartTheDisconnect = True
                    Exit Select
                Case ConnectionState.Disconnecting
                    ' We are already disconnecting,
                    '   Exit without an error message.
                    Exit Sub

                Case ConnectionState.Reconnecting
                    ' A queued ConnectToServer exits on seeing Disconnecting.
                    TunnelConnectionState = ConnectionState.Disconnecting
                    RaiseEvent OnConnectionStateChanged(TunnelConnectionState)
                    TimeSinceDisconnectRequested.Restart()
                    Exit Sub
            End Select
        End SyncLock

        If StartTheDisconnect Then
            StartDisconnectFromServer()
        End If

    End Sub


    ''---------------------------------------------------------------
    ''  CreateAuthenticationChannel
    ''       Returns a New Client Channel That has been initialized by
    ''          our SolvoVia.SolvoVia.CreateClientChannel method.
    ''       NOTE:  
    ''          Authentication Channel can only be created once,
    ''       Inputs and Oututs:
    ''          Input:
    ''             port --- port we want to listen on.
    ''                         NOTE: I am not yet sure how I want to handle
    ''                               dynamic port assignments on the server
    ''                               side.
    ''                                  Perhaps we should use an integer
    ''                               for the starting port, and add one to
    ''                               wach time a new channel is opened,
    ''                               or use  a multiple of 256 or 512 or
    ''                               something.                     
    ''          Output: An initialized client channel object
    ''---------------------------------------------------------------
    Public Function CreateAuthenticationChannel(port As Integer) As ClientChannelManager
        Dim EnvironmentUserDomain As String
        Dim LowAuthenticationChannel As Integer
        Dim HighAuthenticationChannel As Integer
        ' The authentication channel is the one stored under key 1, and it must be the first
        ' channel created.
        If ChannelMgrMgr.ChannelManagers.ContainsKey(ChannelManagerManager.AuthenticationChannelNumber) Then
            LastErrorMessage = "Authentication Channel has already been created."
            Throw New SystemException(LastErrorMessage)
        End If

        If ChannelMgrMgr.ChannelManagers.Count > 0 Then
            LastErrorMessage = "Authentication Channel can not be recreated while other channels exist."
            Throw New SystemException(LastErrorMessage)
        End If

        EnvironmentUserDomain = GetEnvironmentVariable("UserDomain")
        ' The port must be exactly 50001. On a user domain matching the check below, the range
        ' widens to 50001 through 50099 (50001 + 98).
        LowAuthenticationChannel = 50001
        HighAuthenticationChannel = 50001
        If (EnvironmentUserDomain Is Nothing) = False Then
            If EnvironmentUserDomain.ToUpper().Contains("ZALVALIN") Then
                ' Use a wider port range for development purposes on
                '   the development domain.  This only makes sense
                '   if both server and client are running on the same
                '   physical machine.
                HighAuthenticationChannel = LowAuthenticationChannel + 98
            End If
        End If

        If (port < LowAuthenticationChannel) OrElse (port > HighAuthenticationChannel) Then
            LastErrorMessage = String.Format("Authentication port must be in the range {0} to {1}.", LowAuthenticationChannel, _
                                             HighAuthenticationChannel)
            Throw New SystemException(LastErrorMessage)
        End If

        ' CreateChannel stays refused until AuthenticationChannelIsUp becomes True.
        AuthenticationChannelIsUp = False

        Return ChannelMgrMgr.AddNewClientChannel(port)
    End Function

    ''---------------------------------------------------------------
    ''   CreateClientChannel
    ''       Returns a New Client Channel that has been initialized by
    ''       our SolvoVia.SolvoVia.CreateClientChannel method.
    ''   Inputs and Oututs:
    ''       Input:
    ''          port --- port we want to listen on.
    ''                         NOTE: I am not yet sure how I want to handle
    ''                               dynamic port assignments on the server
    ''                               side.
    ''                                  Perhaps we should use an integer
    ''                               for the starting port, and add one to
    ''                               wach time a new channel is opened,
    ''                               or use  a multiple of 256 or 512 or
    ''                               something.
    ''       Output: An initialized client channel object
    ''---------------------------------------------------------------
    Public Function CreateChannel(port As Integer) As ClientChannelManager
        If Not AuthenticationChannelIsUp OrElse Not ChannelMgrMgr.ChannelManagers.ContainsKey(ChannelManagerManager.AuthenticationChannelNumber) Then
            LastErrorMessage = "Authentication Channel has not been created."
            Throw New SystemException(LastErrorMessage)
        End If
        Return ChannelMgrMgr.AddNewClientChannel(port)
    End Function

    Public Function CreateSockChannel(port As Integer) As SocketChannelManager
        ' Unlike CreateChannel, a socket channel only needs the authentication channel to exist,
        ' not to be up.
        If Not ChannelMgrMgr.ChannelManagers.ContainsKey(ChannelManagerManager.AuthenticationChannelNumber) Then
            LastErrorMessage = "Authentication Channel has not been created."
            Throw New SystemException(LastErrorMessage)
        End If
        Return ChannelMgrMgr.AddNewSocketChannel(port)
    End Function
    'PRIVATE METHODS
    Private Sub WakeUpAndDoWork(source As Object, e As Timers.ElapsedEventArgs)
        ''
        ''{
        ''
        Select Case TunnelConnectionState
            Case ConnectionState.Disconnected
                ' We are intentionally disconnected, there is nothing to do.
                Return
            Case ConnectionState.Connecting, ConnectionState.Negotiating, ConnectionState.Reconnecting
                ' If there is not an Error, keep waiting to complete the connection.
                ' Otherwise try again after a decent interval.
                If ErrorOnTunnelSocket Then
                    ' ErrorDisconnectFromSocket restarts this stopwatch on failure and
                    ' StartConnectToServer resets it, so only one attempt is in flight. Example:
                    ' at 3000 ms the retry starts on the first tick after 3 s.
                    If TimeSinceLastConnectionFailure.ElapsedMilliseconds > MillisecondsBetweenConnectionAttemps Then
                        TimeSinceLastConnectionFailure.Reset()
                        StartConnectToServer()
                        ' After the first retry, further retries wait 5000 ms. A successful
                        ' connect sets 2000 ms for the next outage.
                        MillisecondsBetweenConnectionAttemps = 5000
                    End If
                End If

            Case ConnectionState.Connected
                ' Process Normal Chores 
                ' If the WakeUpAndDoWorkTimer.Interval is changed, 
                '   Be sure that TimeWithoutAReciveSinceASend is increased
                '   to fit the new Interval.
                Dim TimeSinceLastSendInMilliSeconds As Long
                Dim SendReceiveAcknowledged As Boolean
                Dim PingRequestSent As Boolean

                SendReceiveAcknowledged = False

                ' Received messages are acknowledged explicitly once more than 2000 ms have passed
                ' since the first unacknowledged one arrived. With the 1-second tick, a message
                ' received at 0 s is acknowledged on the tick after 2 s, about 3 s in.
                If LastReceivedMessageSequenceNumber > LastMessageSequenceNumberAcknowledgementWeHaveSent Then
                    SyncLock TimeSinceLastAcknowledgementSent
                        ' Normally ACK always comes back via
                        ' normal tunnel traffic.  If not, send it explicitely.
                        If (TimeSinceLastAcknowledgementSent.ElapsedMilliseconds > 2000) Then
                            TimeSinceLastAcknowledgementSent.Reset()
                            SendReceiveAcknowledged = True
                            ' Record the fact that he number has been sent
                            LastMessageSequenceNumberAcknowledgementWeHaveSent = LastReceivedMessageSequenceNumber
                        End If
                    End SyncLock
                End If

                If SendReceiveAcknowledged Then
                    SendAcknowledgementToOtherEnd()

                    ' No more work to do right now.
                    Return
                End If

                ' An idle link sends a ping after 15 s, and the watchdog then allows 10 s. A
                ' silent server is therefore noticed roughly 25 to 27 s after the last send.
                TimeSinceLastSendInMilliSeconds = TimeSinceLastSend.ElapsedMilliseconds
                ' No-reply watchdog: the first non-acknowledgement send starts it and any receive
                ' stops it. More than 10000 ms with nothing back drops the connection, which moves
                ' Connected to Reconnecting.
                If TimeWithoutAReciveSinceASend.IsRunning Then
                    If TimeWithoutAReciveSinceASend.ElapsedMilliseconds > 10000 Then
                        ErrorDisconnectFromSocket("The server failed to reply within the allotted time.")
                        Return
                    End If
                End If

                ' If more that 15 seconds have elapsed without us sending a message,
                '   request a ping
                If TimeSinceLastSendInMilliSeconds > 15000 Then
                    ' Only send if we are not Waiting for a reply
                    PingRequestSent = False
                    SyncLock TimeSinceLastPingSent
                        ' Only one ping may be outstanding. The stopwatch runs from the request
                        ' until ProcessPingReply stops it, and that elapsed time is the measured
                        ' ping.
                        If TimeSinceLastPingSent.IsRunning = False Then
                            TimeSinceLastPingSent.Restart()
                            PingRequestSent = True
                        End If
                    End SyncLock

                    If PingRequestSent Then
                        SendPingToServer()
                    End If
                End If

            Case ConnectionState.Disconnecting


                ' Process Normal Chores, all though we are just looking for the Disconnect Reply and some
                '   timesout.
                '
                ' If Something Goes wrong with disconnect, or server goes away without Disconnect
                ' catch it with a time-out therre is no way to distingish this fromm
                '   single socket without reveicving ad undesired message somehow
                '   that might kill the other end.  If a message gets lost
                '   due to timeout, reconecnt
                ' and it gets requeued
                If TimeSinceDisconnectRequested.ElapsedMilliseconds > 10000 Then
                    Dim DisconnectReplyMessage As Message
                    DisconnectReplyMessage = MessageManager.GetAvailableMessage()
                    ProcessDisconnectReply(DisconnectReplyMessage)
                End If
        End Select
        ''
        ''}
        ''
    End Sub

    ' Send Message that we have received their last message
    Private Sub SendAcknowledgementToOtherEnd()
        Dim AcknowledgeReceivedMessageRequest As Message

        AcknowledgeReceivedMessageRequest = MessageManager.GetAvailableMessage()
        AcknowledgeReceivedMessageRequest.EraseMessageData()
        AcknowledgeReceivedMessageRequest.Channel = 0
        AcknowledgeReceivedMessageRequest.Command = DraderexMessageManager.Command.ReceivedMessage
        AcknowledgeReceivedMessageRequest.MessageSequenceNumber = LastMessageSequenceNumberAcknowledgementWeHaveSent

        EnqueMessageAndBeginSendToTunnel(AcknowledgeReceivedMessageRequest)

    End Sub


    ' Request Server Ping
    Private Sub SendPingToServer()
        Dim PingRequestMessage As Message

        PingRequestMessage = MessageManager.GetAvailableMessage()
        PingRequestMessage.EraseMessageData()
        PingRequestMessage.Channel = 0
        PingRequestMessage.Command = DraderexMessageManager.Command.Ping

        EnqueMessageAndBeginSendToTunnel(PingRequestMessage)
    End Sub

    Private Sub StartConnectToServer()
        ' Reset so WakeUpAndDoWork sees zero elapsed and starts nothing more until this attempt
        ' fails and ErrorDisconnectFromSocket restarts the stopwatch.
        TimeSinceLastConnectionFailure.Reset()
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf ConnectToServer))
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread. Any failure goes to ErrorDisconnectFromSocket, which schedules
    ''' the next attempt.
    ''' </summary>
    Private Sub ConnectToServer(state As [Object])
        ''
        ''{
        ''
        Try
            Dim LocalIpEndPoint As IPEndPoint
            Dim SendBeginCallerNow As Boolean
            If TunnelConnectionState = ConnectionState.Disconnecting Then
                ''---------------------------------------------------------------
                ''   By our understanding, since we are not waiting for 
                ''       responses from the other end, a disconnect coming Now,
                ''       even though we have not yet made an attempt to 
                ''       actually connect means that we just get to drop
                ''       to work, the connection does not and will not yet exist.
                ''---------------------------------------------------------------
                Exit Sub
            End If

            ' Each reconnect counts as an attempt; a successful connect resets the count.
            If SessionEstablishedWithServer Then
                TunnelConnectionState = ConnectionState.Reconnecting
                ReconnectAttemptCount += 1
                NotifyOfConnectionMetricChange(ConnectionMetric.ReasonsForNotification.TunnelStateChanged)
            Else
                TunnelConnectionState = ConnectionState.Connecting
            End If
            RaiseEvent OnConnectionStateChanged(TunnelConnectionState)

            '    ''---------------------------------------------------------------
            '    ''   Connect To Tunnel
            '    ''       Connect to Tunnel
            '    ''---------------------------------------------------------------

            TunnelSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            ' Nothing can be in flight on a new socket. A leftover True would keep
            ' EnqueMessageAndBeginSendToTunnel from ever starting a send.
            TunnelHasActiveSend = False

            '    ''---------------------------------------------------------------
            '    ''   Initialize Encryption for sestion
            '    ''       Exchange KeyS
            '    ''---------------------------------------------------------------
            Crypt = New Crypto()

            '    ''---------------------------------------------------------------
            '    ''   Connect to the tunnel
            '    ''---------------------------------------------------------------
            ErrorOnTunnelSocket = False

            ' These timeouts apply to the synchronous Send and Receive calls of the handshake. A
            ' server that stays silent for 10 s makes Receive throw, and the attempt fails.
            TunnelSocket.SendTimeout = 10000
            TunnelSocket.ReceiveTimeout = 10000
            TunnelSocket.Connect(TunnelRemoteIpAddress, TunnelRemotePort)

            ''---------------------------------------------------------------
            ''   Save the Local IP Address the socket was bound to.
            ''---------------------------------------------------------------
            LocalIpEndPoint = TryCast(TunnelSocket.LocalEndPoint, IPEndPoint)
            TunnelLocalIpAddress = LocalIpEndPoint.Address.ToString()

            ''---------------------------------------------------------------
            ''   Indicate we have connected in authentication channel is connecting
            ''---------------------------------------------------------------
            SyncLock (TunnelConnectionStateLocker)
                If TunnelConnectionState <> ConnectionState.Disconnecting Then
                    TunnelConnectionState = ConnectionState.Negotiating
                    RaiseEvent OnConnectionStateChanged(TunnelConnectionState)
                End If
            End SyncLock

            ''---------------------------------------------------------------
            ''   We have connected, exchange public keys.
            ''---------------------------------------------------------------
            ExchangePublicKeys()

            ''---------------------------------------------------------------
            ''   Send Crypto Key 
            ''---------------------------------------------------------------
            ExchangeOngoingKeys()

            RequestConnectOrReconnect()

            ' Synchonize message Numbers if this is a reconnect on the same session
            If SessionEstablishedWithServer Then
                ExchangeLastReceivedMessageSequenceNumberWithServer()
            End If

            ' Make sure the session does not change status while we are in this process
            SendBeginCallerNow = False
            ' Re-checked under the lock because BeginDisconnectFromServer may have changed the
            ' state while the handshake ran.
            SyncLock (TunnelConnectionStateLocker)

                Select Case TunnelConnectionState
                    ''---------------------------------------------------------------
                    ''   Session was disconnected while we were trying to connect.
                    ''---------------------------------------------------------------
                    Case ConnectionState.Disconnected
                        Return
                    Case ConnectionState.Disconnecting
                        SendBeginCallerNow = True
                        Exit Select

                    Case Else
                        TunnelConnectionState = ConnectionState.Connected
                        RaiseEvent OnConnectionStateChanged(TunnelConnectionState)
                        Exit Select
                End Select
            End SyncLock

            If SendBeginCallerNow Then
                StartDisconnectFromServer()

            End If


            If TunnelConnectionState = ConnectionState.Connected Then
                ' Set only after reaching Connected. From then on, attempts send Reconnect and
                ' exchange sequence numbers instead of starting a new session.
                SessionEstablishedWithServer = True

                ''---------------------------------------------------------------
                ''   Initialize Flags TimeSinceLastSend and TimeWithOutReciveSinceASend
                ''---------------------------------------------------------------
                TimeSinceLastSend.Restart()
                ' Clears a ping left outstanding on the dropped connection so new pings are not
                ' blocked.
                TimeSinceLastPingSent.Reset()

                StartInitialTunnelReceive()

                ''---------------------------------------------------------------
                ''   Reset Connection attempt counter after successful connect
                ''---------------------------------------------------------------
                ReconnectAttemptCount = 0

                MillisecondsBetweenConnectionAttemps = 2000

                ''---------------------------------------------------------------
                ''   Initialize que
                ''---------------------------------------------------------------
                Dim InitializeQueRequired = False
                ' Starts sending messages queued while disconnected or during the handshake. This
                ' includes those put back by MoveLostSentMessagesBackToSendQue.
                SyncLock TunnelHasActiveSendLocker
                    If (TunnelHasActiveSend = False) Then
                        SyncLock TunnelQueLocker
                            If TunnelSendMessageQue.Count > 0 Then
                                InitializeQueRequired = True
                                TunnelHasActiveSend = True
                            End If
                        End SyncLock
                    End If
                End SyncLock

                If InitializeQueRequired Then
                    BeginSendToTunnel()

                End If


            End If
        Catch ex As SocketException
            ' Errors after a disconnect request are not reported; the disconnect path owns the
            ' state by then.
            If TunnelConnectionState <> ConnectionState.Disconnecting Then
                If TunnelConnectionState <> ConnectionState.Disconnected Then
                    ErrorDisconnectFromSocket(ex.Message)
                End If
            End If
            Return
        Catch ex As Exception
            If TunnelConnectionState <> ConnectionState.Disconnecting Then
                If TunnelConnectionState <> ConnectionState.Disconnected Then
                    ErrorDisconnectFromSocket(ex.ToString())
                End If
            End If
            Return
        End Try

        ''
        ''}
        ''
    End Sub

    Private Sub ExchangePublicKeys()
        ''
        Dim ExchangeKeysMessage As Message
        Dim TotalBytesToReceive As Integer
        Dim BytesReceived As Integer
        ''{
        ''
        ExchangeKeysMessage = Nothing
        Try
            ''---------------------------------------------------------------
            ''   Get A Messgae Object And initialize
            ''---------------------------------------------------------------
            ExchangeKeysMessage = MessageManager.GetAvailableMessage()
            ''
            ''---------------------------------------------------------------
            ''   Set Fields Required for Key Exchange;
            ''       NOTE: Message Sequence Number is always set to 0 on Key Exchanges 
            ''---------------------------------------------------------------
            ExchangeKeysMessage.Channel = 0
            ExchangeKeysMessage.Command = DraderexMessageManager.Command.ProcessPublicKey

            ''---------------------------------------------------------------
            ''   Prepare our public key to be sent
            ''       NOTE Necessary to make a byte array with the first byte
            ''       telling the server the protocol version, due to encrypting
            ''       entire message payloads as if theyt were big integers
            ''       all zero length messag payloads must encode as zero length
            ''       byte array rather than the zero length byte array 
            ''       encodeed as a big integer containing a zero!!! :-(
            ''---------------------------------------------------------------
            Dim OurPublicKeyAsBytes = New Byte(Crypt.RsaOurPublicKeyBytesEncrypted.Length) {}
            OurPublicKeyAsBytes(0) = ClientProtocolVersion
            Array.Copy(Crypt.RsaOurPublicKeyBytesEncrypted, 0, OurPublicKeyAsBytes, 1, Crypt.RsaOurPublicKeyBytesEncrypted.Length)

            ''---------------------------------------------------------------
            ''   Send our public key
            ''---------------------------------------------------------------
            ExchangeKeysMessage.EraseMessageData()
            ExchangeKeysMessage.WriteToData(OurPublicKeyAsBytes)
            TunnelSocket.Send(ExchangeKeysMessage.FullMessage, ExchangeKeysMessage.DisplacementIndex, SocketFlags.None)

            TotalBytesSent += ExchangeKeysMessage.DisplacementIndex
            TotalBytesOverall += ExchangeKeysMessage.DisplacementIndex
            ''
            ''---------------------------------------------------------------
            ''   Get our repy
            ''---------------------------------------------------------------
            ExchangeKeysMessage.Initialize()
            ' Each handshake reply is read as a 2-byte length, then MessageLength body bytes. A
            ' short read fails the handshake and with it the attempt.
            TotalBytesToReceive = MessageManager.ProtocolLengthOfMessageLength
            BytesReceived = TunnelSocket.Receive(ExchangeKeysMessage.FullMessage, ExchangeKeysMessage.DisplacementIndex, TotalBytesToReceive, SocketFlags.None)
            TotalBytesReceived += BytesReceived
            TotalBytesOverall += BytesReceived

            ExchangeKeysMessage.BytesLastReadCount = BytesReceived
            If BytesReceived <> TotalBytesToReceive Then
                Throw New SystemException("Could not read server's message length-Kp. (Disconnected?)")
            End If

            ''---------------------------------------------------------------
            ''   Get the messgae data
            ''---------------------------------------------------------------
            TotalBytesToReceive = ExchangeKeysMessage.MessageLength
            BytesReceived = TunnelSocket.Receive(ExchangeKeysMessage.FullMessage, ExchangeKeysMessage.DisplacementIndex, TotalBytesToReceive, SocketFlags.None)
            TotalBytesReceived += BytesReceived
            TotalBytesOverall += BytesReceived

            ExchangeKeysMessage.BytesLastReadCount = BytesReceived
            If BytesReceived <> TotalBytesToReceive Then
                Throw New SystemException("Could not read server's message-Kp. (Disconnected?)")
            End If

            ''---------------------------------------------------------------
            ''   Process our public-key response
            ''---------------------------------------------------------------
            If ExchangeKeysMessage.Command <> DraderexMessageManager.Command.ProcessPublicKey Then
                Throw New SystemException(String.Format("Command back from server was {0}.", ExchangeKeysMessage.Command.ToString()))
            End If
            Crypt.DecodeOtherEndsPublicKey(ExchangeKeysMessage.MessageData)
            ''
            ''      

        Catch ex As Exception
            Throw New SystemException("An error Occurred in ExchangeKeys " + ex.ToString())
        Finally
            If ExchangeKeysMessage IsNot Nothing Then
                MessageManager.ReturnMessageToPool(ExchangeKeysMessage)
            End If

        End Try

        ''
        ''}
        ''
    End Sub

    Private Sub ExchangeOngoingKeys()
        Dim ExchangeKeysMessage As Message
        ''{
        ''
        ExchangeKeysMessage = Nothing
        Try
            ''---------------------------------------------------------------
            ''   Get A Messgae Object And initialize
            ''---------------------------------------------------------------
            ExchangeKeysMessage = MessageManager.GetAvailableMessage()
            ''
            ''---------------------------------------------------------------
            ''   Set Fields Required for Key Exchange;
            ''       NOTE: Message Sequence Number is always set to 0 on Key Exchanges 
            ''---------------------------------------------------------------
            ExchangeKeysMessage.Channel = 0
            ExchangeKeysMessage.Command = DraderexMessageManager.Command.ProcessOnGoingKey

            ''---------------------------------------------------------------
            ''   Send our public key
            ''---------------------------------------------------------------
            ExchangeKeysMessage.EraseMessageData()
            ExchangeKeysMessage.WriteToData(Crypt.OurOngoingAesKeyEncrypted)
            TunnelSocket.Send(ExchangeKeysMessage.FullMessage, ExchangeKeysMessage.DisplacementIndex, SocketFlags.None)

            TotalBytesSent += ExchangeKeysMessage.DisplacementIndex
            TotalBytesOverall += ExchangeKeysMessage.DisplacementIndex
            ''---------------------------------------------------------------
            ''   Get our repy
            ''---------------------------------------------------------------
            ExchangeKeysMessage.Initialize()
            Dim TotalBytesToReceive As Integer = MessageManager.ProtocolLengthOfMessageLength
            Dim BytesReceived As Integer = TunnelSocket.Receive(ExchangeKeysMessage.FullMessage, ExchangeKeysMessage.DisplacementIndex, TotalBytesToReceive, SocketFlags.None)

            TotalBytesReceived += BytesReceived
            TotalBytesOverall += BytesReceived

            ExchangeKeysMessage.BytesLastReadCount = BytesReceived
            If BytesReceived <> TotalBytesToReceive Then
                Throw New SystemException("Could not read server's message length-Ko. (Disconnected?)")
            End If

            ''---------------------------------------------------------------
            ''   Get the messgae data
            ''---------------------------------------------------------------
            TotalBytesToReceive = ExchangeKeysMessage.MessageLength
            BytesReceived = TunnelSocket.Receive(ExchangeKeysMessage.FullMessage, ExchangeKeysMessage.DisplacementIndex, TotalBytesToReceive, SocketFlags.None)
            TotalBytesReceived += BytesReceived
            TotalBytesOverall += BytesReceived

            ExchangeKeysMessage.BytesLastReadCount = BytesReceived
            If BytesReceived <> TotalBytesToReceive Then
                Throw New SystemException("Could not read server's message-Ko. (Disconnected?)")

            End If

            ''---------------------------------------------------------------
            ''   Process our public-key response
            ''---------------------------------------------------------------
            If ExchangeKeysMessage.Command <> DraderexMessageManager.Command.ProcessOnGoingKey Then
                Throw New SystemException(String.Format("Command back from server was {0}.", ExchangeKeysMessage.Command.ToString()))
            End If
            Crypt.DecodeOtherEndsOngoingKey(ExchangeKeysMessage.MessageData)
            ''
        Catch ex As Exception
            Throw New SystemException("An error Occurred in ExchangeKeys " + ex.ToString())
        Finally
            If ExchangeKeysMessage IsNot Nothing Then
                MessageManager.ReturnMessageToPool(ExchangeKeysMessage)
            End If

        End Try
        ''}
        ''
    End Sub

    Private Sub RequestConnectOrReconnect()
        ''
        Dim ReconnectRequest As Message
        ''{
        ''
        ReconnectRequest = Nothing
        ' Cleared on each attempt, so a rejection is judged only on this reply.
        SessionRequestError = False
        Try
            Dim RequestCommand As Command
            ReconnectRequest = MessageManager.GetAvailableMessage
            ReconnectRequest.EraseMessageData()
            ReconnectRequest.Channel = 0
            If SessionEstablishedWithServer Then
                RequestCommand = Command.Reconnect
            Else
                RequestCommand = Command.InitialConnect
            End If

            ReconnectRequest.Command = RequestCommand
            ' SessionGuid is created once in the constructor, so every reconnect of this instance
            ' presents the same session.
            Dim SessionGuidByteArray As Byte() = SessionGuid.ToByteArray()
            ' Requets Reconnecct With Our Last Message sequenceNumber
            ReconnectRequest.WriteToData(SessionGuidByteArray)
            TunnelSocket.Send(ReconnectRequest.FullMessage, ReconnectRequest.DisplacementIndex, SocketFlags.None)

            TotalBytesSent += ReconnectRequest.DisplacementIndex
            TotalBytesOverall += ReconnectRequest.DisplacementIndex

            ''---------------------------------------------------------------
            ''   Receive the servers reply
            ''---------------------------------------------------------------
            ReconnectRequest.Initialize()
            Dim bytesRecieved As Integer
            ' Get the message length
            Dim TotalBytesToReceive As Integer = MessageManager.ProtocolLengthOfMessageLength
            bytesRecieved = TunnelSocket.Receive(ReconnectRequest.FullMessage, ReconnectRequest.DisplacementIndex, TotalBytesToReceive, SocketFlags.None)

            TotalBytesReceived += bytesRecieved
            TotalBytesOverall += bytesRecieved

            ReconnectRequest.BytesLastReadCount = bytesRecieved

            If bytesRecieved <> TotalBytesToReceive Then
                Throw New SystemException("Could not read server's message length-D. (Disconnected?)")
            End If

            ' Get the message
            TotalBytesToReceive = ReconnectRequest.MessageLength
            bytesRecieved = TunnelSocket.Receive(ReconnectRequest.FullMessage, ReconnectRequest.DisplacementIndex, TotalBytesToReceive, SocketFlags.None)
            TotalBytesReceived += bytesRecieved
            TotalBytesOverall += bytesRecieved

            ReconnectRequest.BytesLastReadCount = bytesRecieved
            If bytesRecieved <> TotalBytesToReceive Then
                Throw New SystemException("Could not read server's message-D. (Disconnected?)")
            End If

            ' The server must echo the command that was sent. Anything else sets
            ' SessionRequestError, and ErrorDisconnectFromSocket then goes to Disconnected with no
            ' further retries.
            If ReconnectRequest.Command <> RequestCommand Then
                SessionRequestError = True
                Throw New SystemException("The server rejected the session Request.")
            End If

            ' The reply data starts with the server's UTC time as 8 bytes of DateTime ticks. The
            ' difference is kept unsigned and truncated: 90.7 s ahead or behind both give 90.
            Dim ServerDateTimeAsLong As Long = BitConverter.ToInt64(ReconnectRequest.MessageData, 0)
            Dim ServerDateTime As DateTime = New DateTime(ServerDateTimeAsLong, DateTimeKind.Utc)
            Dim LocalDateTime As DateTime = DateTime.UtcNow()
            Dim TimeSpanBetweenServerAndLocal As TimeSpan = ServerDateTime.Subtract(LocalDateTime)
            ClientServerClockDiffInSeconds = CInt(Math.Truncate(Math.Abs(TimeSpanBetweenServerAndLocal.Totalseconds)))

        Catch ex As Exception
            Throw New SystemException("RequestConnectOrReconnect encountered an error: " + ex.ToString())
        Finally

            If ReconnectRequest IsNot Nothing Then
                MessageManager.ReturnMessageToPool(ReconnectRequest)
            End If

        End Try
        ''
        ''}
        ''
    End Sub

    ' This proc must be completed before beginsendtotunnel is called.
    Private Sub ExchangeLastReceivedMessageSequenceNumberWithServer()
        Dim ReconnectRequest As Message
        ''{
        ''---------------------------------------------------------------
        ''   Send Our LSR to the server
        ''---------------------------------------------------------------
        ReconnectRequest = Nothing
        Try
            ReconnectRequest = MessageManager.GetAvailableMessage
            ReconnectRequest.Channel = 0
            ReconnectRequest.Command = Command.ReceivedMessage
            ' Tells the server the last sequence number received here; the reply carries the last
            ' number the server received from us.
            ReconnectRequest.MessageSequenceNumber = LastReceivedMessageSequenceNumber
            ReconnectRequest.EraseMessageData()
            TunnelSocket.Send(ReconnectRequest.FullMessage, ReconnectRequest.DisplacementIndex, SocketFlags.None)

            TotalBytesSent += ReconnectRequest.DisplacementIndex
            TotalBytesOverall += ReconnectRequest.DisplacementIndex

            ''---------------------------------------------------------------
            ''   Receive the servers reply
            ''---------------------------------------------------------------
            ReconnectRequest.Initialize()
            Dim bytesRecieved As Integer
            ' Get the message length
            Dim TotalBytesToReceive As Integer = MessageManager.ProtocolLengthOfMessageLength
            bytesRecieved = TunnelSocket.Receive(ReconnectRequest.FullMessage, ReconnectRequest.DisplacementIndex, TotalBytesToReceive, SocketFlags.None)

            TotalBytesReceived += bytesRecieved
            TotalBytesOverall += bytesRecieved

            ReconnectRequest.BytesLastReadCount = bytesRecieved
            If bytesRecieved <> TotalBytesToReceive Then
                Throw New SystemException("Could not read server's message length-R. (Disconnected?)")
            End If

            ' Get the message
            TotalBytesToReceive = ReconnectRequest.MessageLength
            bytesRecieved = TunnelSocket.Receive(ReconnectRequest.FullMessage, ReconnectRequest.DisplacementIndex, TotalBytesToReceive, SocketFlags.None)
            TotalBytesReceived += bytesRecieved
            TotalBytesOverall += bytesRecieved

            ReconnectRequest.BytesLastReadCount = bytesRecieved
            If ReconnectRequest.MessageDataLength <> 0 Then
                Throw New SystemException("Could not read server's message-R. (Disconnected?)")
            End If

            If ReconnectRequest.Command <> Command.ReceivedMessage Then
                Throw New SystemException(String.Format("Command back from server was {0}.", ReconnectRequest.Command.ToString()))
            End If

            ' Everything up to this number has arrived; MoveLostSentMessagesBackToSendQue queues
            ' the rest again.
            LastMessageSequenceNumberAcknowledgedByTheOtherEnd = ReconnectRequest.MessageSequenceNumber

            ''---------------------------------------------------------------
            ''   Move any messages from the history que to the send que 
            ''      if Lastsendmessagesequence > LastMessageSequenceNumberAcknowladgedByTheOtherEnd
            ''      remove any messages from the histry que 
            ''---------------------------------------------------------------

            MoveLostSentMessagesBackToSendQue()

        Catch ex As Exception
            Throw New SystemException("An error Occurred in ExchangeLastReceivedMessageSequenceNumberWithServer " + ex.ToString())

        Finally
            If ReconnectRequest IsNot Nothing Then
                MessageManager.ReturnMessageToPool(ReconnectRequest)

            End If
        End Try
        ''
        ''}
        ''
    End Sub

    ''' <summary>
    ''' Rebuilds the send queue after a reconnect so every sent but unacknowledged message goes out
    ''' again ahead of anything still waiting. Example: the server acknowledged 6, history holds 7
    ''' and 8, and message A is waiting; the queue becomes 7, 8, A and they are resent numbered 7, 8
    ''' and 9. This must run before any BeginSendToTunnel on the new connection.
    ''' </summary>
    Private Sub MoveLostSentMessagesBackToSendQue()

        ' Remove All Un needed messages frreom Que
        Call RemoveAcknowledgedMessagesFromHistoryQue()

        ' Numbering restarts right after the last number the server holds, so resent messages take
        ' the numbers that follow it, in their original order.
        LastSentMessageSequenceNumber = LastMessageSequenceNumberAcknowledgedByTheOtherEnd

        SyncLock TunnelQueLocker

            If TunnelWriteHistoryQue.Count > 0 Then
                Dim TempMessage As Message
                ' Make a temporary Send que To hold the messages in the correct order.
                '   Messages put in correct order so my accounting is easier and more robust
                '   then if I put the old messages back in the TunnalSEndQue and Got the
                '   Order wrong.
                Dim TempQue = New Queue()

                ' First Put Back The SAVED HISTORY QUE onto the queue the correct order
                While TunnelWriteHistoryQue.Count > 0
                    TempMessage = TunnelWriteHistoryQue.Dequeue()
                    ' Zero is only a placeholder; BeginSendToTunnel assigns the real number when
                    ' the message is sent again.
                    TempMessage.MessageSequenceNumber = 0
                    TempQue.Enqueue(TempMessage)
                End While

                ' Second Put Back The tunnel Send QUE onto the queue the correct order
                While TunnelSendMessageQue.Count > 0
                    TempMessage = TunnelSendMessageQue.Dequeue()
                    TempQue.Enqueue(TempMessage)
                End While
                TunnelSendMessageQue = TempQue
            End If
        End SyncLock

    End Sub

    Private Sub StartDisconnectFromServer()
        TimeSinceLastSend.Reset()
        ' The state is set before queuing, because EnqueMessageAndBeginSendToTunnel only starts a
        ' send while Connected or Disconnecting.
        TunnelConnectionState = ConnectionState.Disconnecting
        RaiseEvent OnConnectionStateChanged(TunnelConnectionState)

        ' The 10000 ms disconnect-reply timeout in WakeUpAndDoWork is measured from here.
        TimeSinceDisconnectRequested.Start()
        Dim DisconnectMessage As Message

        DisconnectMessage = MessageManager.GetAvailableMessage
        DisconnectMessage.EraseMessageData()
        DisconnectMessage.Command = Command.Disconnect
        DisconnectMessage.Channel = 0
        EnqueMessageAndBeginSendToTunnel(DisconnectMessage)

    End Sub

    ''' <summary>
    ''' Starts the receive loop once the handshake is done; every frame begins with a 2-byte length.
    ''' </summary>
    Private Sub StartInitialTunnelReceive()
        ''
        ''{
        ''
        Try

            GettingLength = True
            LengthOfLastReceiveRequest = MessageManager.ProtocolLengthOfMessageLength
            TunnelEncryptedBytesDisplacementIndex = 0
            TunnelSocket.BeginReceive(TunnelEncryptedBytesReceive, TunnelEncryptedBytesDisplacementIndex, LengthOfLastReceiveRequest, SocketFlags.None, AddressOf TunnelReceiveCallback, Me)

        Catch ex As Exception
            ErrorDisconnectFromSocket("An Error Occurred in StartInitialTunnelReceive." + ex.ToString())
        End Try
        ''
        ''}
        ''
    End Sub

    ''---------------------------------------------------------------
    ''
    ''   Name:   TunnelReceiveCallback
    ''   
    ''   Inputs and Outputs:
    ''       Input:  N/A
    ''       Output: N/A
    ''
    ''   Description:
    ''       TunnelReceiveCallback
    ''
    ''---------------------------------------------------------------
    Private Sub TunnelReceiveCallback(asyncResult As IAsyncResult)
        ''
        ''{
        ''
        Dim BytesReceived As Integer
        Try

            ''	-Make certain the socket has not be disconnected
            ''
            If ErrorOnTunnelSocket Then
                ' Once a disconnet has been postedto the que we tre 
                '   Ignoring any more recieves received from the server.
                Exit Sub
            End If

            ''---------------------------------------------------------------
            ''   Decrypt The Message
            ''---------------------------------------------------------------
            BytesReceived = TunnelSocket.EndReceive(asyncResult)
            TotalBytesReceived += BytesReceived
            TotalBytesOverall += BytesReceived

            ' Counts the bytes of the current frame including the 2-byte prefix, so the decrypt
            ' call below is given prefix plus body.
            TunnelEncryptedBytesDisplacementIndex += BytesReceived
            ' Any bytes from the server stop the no-reply watchdog; the next non-acknowledgement
            ' send starts it again.
            TimeWithoutAReciveSinceASend.Reset()

            ' Zero bytes from EndReceive means the server closed its side.
            If BytesReceived = 0 Then
                Throw New SystemException("Server closed connetion.")
            End If

            ' A partial read asks only for the remainder, at the advanced index. Example: 2 length
            ' bytes are requested and 1 arrives; the next read asks for 1 byte at index 1. This
            ' applies to both the length and the body.
            If BytesReceived < LengthOfLastReceiveRequest Then
                LengthOfLastReceiveRequest -= BytesReceived
                TunnelSocket.BeginReceive(TunnelEncryptedBytesReceive, TunnelEncryptedBytesDisplacementIndex, LengthOfLastReceiveRequest, SocketFlags.None, AddressOf TunnelReceiveCallback, Me)
                Exit Sub
            End If

            If GettingLength Then
                GettingLength = False
                ' The 2-byte prefix is the length of the encrypted body that follows. It must be
                ' positive and fit the rest of the 8100-byte buffer, so at most 8098. Anything
                ' else is treated as a broken stream and forces a reconnect. Example: prefix bytes
                ' 0x10 0x00 ask for 16 more bytes.
                LengthOfLastReceiveRequest = BitConverter.ToInt16(TunnelEncryptedBytesReceive, 0)
                If (LengthOfLastReceiveRequest <= 0) OrElse
                   (LengthOfLastReceiveRequest > TunnelEncryptedBytesReceive.Length - TunnelEncryptedBytesDisplacementIndex) Then
                    Throw New SystemException(String.Format("Invalid message length {0} received from server.", LengthOfLastReceiveRequest))
                End If

                TunnelSocket.BeginReceive(TunnelEncryptedBytesReceive, TunnelEncryptedBytesDisplacementIndex, LengthOfLastReceiveRequest, SocketFlags.None, AddressOf TunnelReceiveCallback, Me)
                Exit Sub

            End If

            ''---------------------------------------------------------------
            ''   Decrypt the incomming message
            ''---------------------------------------------------------------
            Dim decryptedBytes As Byte() = Crypt.DecryptMessageFromTunnelReceive(TunnelEncryptedBytesReceive, TunnelEncryptedBytesDisplacementIndex)
            TunnelReadMessage = MessageManager.GetAvailableMessage()
            TunnelReadMessage.Initialize()
            Array.Copy(decryptedBytes, 0, TunnelReadMessage.FullMessage, 0, decryptedBytes.Length)
            TunnelReadMessage.BytesLastReadCount = decryptedBytes.Length

            '''---------------------------------------------------------------
            If TunnelReadMessage.Command <> Command.ReceivedMessage Then
                ' May 9 2013 Bug fix.  Do not want to set LSN when SQN = 0.  
                '  My elh need to reset to throw out old messages., when the unit in question is 
                '  is a key exchange message, processepublickey, processongoingkey, or
                ' reconnect.
                LastReceivedMessageSequenceNumber = TunnelReadMessage.MessageSequenceNumber

                ' SEE IF WE NEED TO START THE TIMER FOR SEnDING A DELAYED (UNLESS RECEIVED FIRST) ACK msg.
                SyncLock TimeSinceLastAcknowledgementSent
                    ' Started only when idle, so the 2-second delay in WakeUpAndDoWork counts from
                    ' the oldest unacknowledged message. WakeUpAndDoWork stops it when the
                    ' acknowledgement goes out.
                    If TimeSinceLastAcknowledgementSent.IsRunning = False Then
                        TimeSinceLastAcknowledgementSent.Restart()

                    End If
                End SyncLock

            End If

            Select Case TunnelReadMessage.Command
                ' PASS DATA COMMANDS ON TO THE APPROPRIATE CHANNEL
                Case Command.Data, Command.CreateChannelReply, Command.DestroyChannel
                    RoutMessageToChannel(TunnelReadMessage)
       
                Case Command.Ping
                    ProcessPing(TunnelReadMessage)

                Case Command.PingReply
                    ProcessPingReply(TunnelReadMessage)

                Case Command.ReceivedMessage
                    ProcessMessageReceivedAcknowledgment(TunnelReadMessage)


                ' No new BeginReceive follows the disconnect reply, because ProcessDisconnectReply
                ' has closed the socket.
                Case Command.DisconnectReply
                    ProcessDisconnectReply(TunnelReadMessage)
                    ' Do NOT Continue processing messages once you have recieved the disconnect reply.
                    Exit Sub


                ' An unknown command counts as a broken stream; the catch below turns it into an
                ' error disconnect and a reconnect.
                Case Else
                    Throw New SystemException(String.Format("{0} Recived session message for unknown command={1}. Channel ={2}.",
                                                            TunnelRemoteIpAddress,
                                                            CInt(TunnelReadMessage.Command).ToString(), TunnelReadMessage.Channel))

            End Select

            ''---------------------------------------------------------------
            ''   Begin receiving from the tunnel Again.
            ''---------------------------------------------------------------
            GettingLength = True
            ' Resets for the next frame, starting with its 2-byte length.
            TunnelEncryptedBytesDisplacementIndex = 0
            LengthOfLastReceiveRequest = MessageManager.ProtocolLengthOfMessageLength
            TunnelSocket.BeginReceive(TunnelEncryptedBytesReceive, TunnelEncryptedBytesDisplacementIndex, LengthOfLastReceiveRequest, SocketFlags.None, AddressOf TunnelReceiveCallback, Me)

        Catch ex As Exception
            ' Tell our Owner other end Requested a disconnect.
            ErrorDisconnectFromSocket(String.Format("{0} Error Occurred in Tunnel socket TunnelReceiveCallback: {1} ", TunnelRemoteIpAddress,
                                                    ex.ToString()))
        End Try
        ''
        ''}
        ''
    End Sub

    ''' <summary>
    ''' The acknowledged number trims the history; the acknowledgement itself goes back to the pool.
    ''' </summary>
    Private Sub ProcessMessageReceivedAcknowledgment(incommingMessage As Message)
        ''{
        ''
        ' Keep track of EVEN UNNSUCCESSFULL SENDS, IF THE SEND GOT THROUGH
        ' IT WAS RECEIVED
        LastMessageSequenceNumberAcknowledgedByTheOtherEnd = incommingMessage.MessageSequenceNumber
        RemoveAcknowledgedMessagesFromHistoryQue()
        ''
        ''---------------------------------------------------------------
        ''   Deallocate the Message Object
        ''---------------------------------------------------------------
        MessageManager.ReturnMessageToPool(incommingMessage)
        ''
        ''}
        ''
    End Sub

    Private Sub RemoveAcknowledgedMessagesFromHistoryQue()
        SyncLock TunnelQueLocker

            If TunnelWriteHistoryQue.Count > 0 Then
                Dim TunnelMessage As Message

                TunnelMessage = TunnelWriteHistoryQue.Peek()
                Dim MessageSeqNum = TunnelMessage.MessageSequenceNumber

                ' The history is in ascending sequence order, so trimming stops at the first
                ' unacknowledged message. Example: history 5, 6, 7 with 6 acknowledged leaves only
                ' 7. An empty history is skipped.
                While MessageSeqNum <= LastMessageSequenceNumberAcknowledgedByTheOtherEnd
                    ''---------------------------------------------------------------
                    ''   Dequeue the Message and Object To The Pool
                    ''---------------------------------------------------------------
                    TunnelMessage = TunnelWriteHistoryQue.Dequeue()
                    ' Acknowledged messages go back to the pool here; until then the history owns
                    ' them.
                    MessageManager.ReturnMessageToPool(TunnelMessage)

                    If TunnelWriteHistoryQue.Count = 0 Then
                        Exit While
                    End If

                    TunnelMessage = TunnelWriteHistoryQue.Peek()
                    MessageSeqNum = TunnelMessage.MessageSequenceNumber
                End While
            End If
        End SyncLock
    End Sub

    Private Sub RoutMessageToChannel(incommingMessage As Message)
        ''
        ''{
        ''
        Dim channel As Byte

        channel = incommingMessage.Channel
        Dim ChannelObject = Nothing
        ChannelMgrMgr.ChannelManagers.TryGetValue(channel, ChannelObject)
        If ChannelObject Is Nothing = False Then
            ' Anything that is not a ClientChannelManager is cast to SocketChannelManager. Any
            ' other type throws, and the receive catch turns that into a disconnect.
            If TypeOf ChannelObject Is ClientChannelManager Then
                Dim ClientChannel As ClientChannelManager
                ClientChannel = DirectCast(ChannelObject, ClientChannelManager)
                If ClientChannel.ChannelConnectionState = ClientChannelManager.ConnectionState.Disconnected Then
                    ' If Channel is disconnected, do no more processing
                    '       and dealocate the message.
                    MessageManager.ReturnMessageToPool(incommingMessage)
                Else
                    ClientChannel.ProcessMessageFromTunnel(incommingMessage)
                End If
            Else
                Dim SocketChannel As SocketChannelManager
                SocketChannel = DirectCast(ChannelObject, SocketChannelManager)
                If SocketChannel.ChannelConnectionState = SocketChannelManager.ConnectionState.Disconnected Then
                    ' If Channel is disconnected, do no more processing
                    '       and dealocate the message.
                    MessageManager.ReturnMessageToPool(incommingMessage)
                Else
                    SocketChannel.ProcessMessageFromTunnel(incommingMessage)
                End If
            End If
        Else
            MessageManager.ReturnMessageToPool(incommingMessage)
        End If
        ''
        ''}
        ''
    End Sub

    ''' <summary>
    ''' Answers a server ping with an empty PingReply on channel 0; the request goes back to the
    ''' pool first.
    ''' </summary>
    Private Sub ProcessPing(incommingMessage As Message)
        ''
        Dim PingReplyMessage As Message
        ''{
        ''
        '   Return the ping message
        MessageManager.ReturnMessageToPool(incommingMessage)

        PingReplyMessage = MessageManager.GetAvailableMessage()
        PingReplyMessage.EraseMessageData()
        PingReplyMessage.Command = DraderexMessageManager.Command.PingReply
        PingReplyMessage.Channel = 0
        EnqueMessageAndBeginSendToTunnel(PingReplyMessage)


        ''
        ''}
        ''
    End Sub

    Private Sub ProcessPingReply(incommingMessage As Message)
        ''
        ''{
        ''
        MessageManager.ReturnMessageToPool(incommingMessage)

        SyncLock TimeSinceLastPingSent
            TimeSinceLastPingSent.[Stop]()
        End SyncLock

        ' Update max and average
        m_LastPingTime = CInt(TimeSinceLastPingSent.ElapsedMilliseconds)
        ' Replies slower than 12000 ms are recorded as the current average instead. Example: with
        ' history 40 and 60 (average 50), a reply after 16000 ms is recorded as 50.
        If m_LastPingTime > 12000 Then
            ' On a ping that times out, the elapsed time is 16 seconds,
            '   which is observed time of leaving tunnel locker, till calback,
            '   not ping-time beteen sender and receiver.  If we use that anomoly
            '   in our average ping time, it will affect things for several
            '   thousand messges, until it worka out of the average
            '   so use the average ping time as the last ping time instead
            '   of the clock that runs during a reconnect
            m_LastPingTime = AveragePingTime
        End If

        If m_LastPingTime > m_MaxPingTime Then
            m_MaxPingTime = m_LastPingTime
        End If

        PingTimeHistory.Enqueue(m_LastPingTime)
        ' Only the last 10 samples are kept.
        While PingTimeHistory.Count > 10
            ' Que of size 10
            PingTimeHistory.Dequeue()

        End While
        Dim TotalPings = 0
        Dim currentPingEntry As Integer
        For Each currentPingEntry In PingTimeHistory
            TotalPings += currentPingEntry
        Next

        ' Integer division; the count is at least 1 because a sample was just added. Example: 10,
        ' 11 and 13 give 11.
        AveragePingTime = TotalPings \ PingTimeHistory.Count

        NotifyOfConnectionMetricChange(ConnectionMetric.ReasonsForNotification.PingReply)

        ' Release the caller if it is waiting for the reply.
        If m_AutoResetEventToMakeCallerWait IsNot Nothing Then
            m_AutoResetEventToMakeCallerWait.Set()
        End If
        ''
        ''}
        ''
    End Sub

    Public Sub NotifyOfConnectionMetricChange(Reason As ConnectionMetric.ReasonsForNotification)
        Dim Metrics = New ConnectionMetric()
        ''{
        Metrics.ReasonForNotification = Reason
        Metrics.MaxPingTime = m_MaxPingTime
        Metrics.LastPingTime = m_LastPingTime
        ' A clone, so handlers can enumerate it while new ping samples arrive.
        Metrics.PingTimeHistory = DirectCast(PingTimeHistory.Clone(), Queue)
        Metrics.AveragePingTime = Me.AveragePingTime
        Metrics.ReconnectAttemptCount = ReconnectAttemptCount
        Metrics.DisconnectCount = DisconnectCount
        Metrics.TotalBytesReceived = TotalBytesReceived
        Metrics.TotalBytesSent = TotalBytesSent
        Metrics.TotalBytesOverall = TotalBytesOverall
        RaiseEvent OnConnectionMetricChanged(Metrics)
        ''
        ''}
        ''
    End Sub

    ' This exists only to test invalid disconnects
    Public Sub NastyCloseWithoutDisconnectFirstTestingOnly()
        ''
        ''{
        ''
        Try
            TunnelSocket.Shutdown(SocketShutdown.Both)
            TunnelSocket.Close()
        Catch

        End Try
        ''
        ''}
        ''
    End Sub
    ''' <summary>
    ''' Finishes a requested disconnect, either for the server's reply or after the 10000 ms
    ''' timeout. Ignored in any other state. Always returns the message passed in to the pool.
    ''' </summary>
    Private Sub ProcessDisconnectReply(incommingMessage As Message)

        MessageManager.ReturnMessageToPool(incommingMessage)

        ''---------------------------------------------------------------
        ''   If our session is not really disconnecting, the response back
        ''       from the server is invalid, just return
        ''---------------------------------------------------------------
        If TunnelConnectionState <> ConnectionState.Disconnecting Then
            Return
        End If

        TimeSinceDisconnectRequested.Reset()
        ' Stopping the timer ends retries, pings and acknowledgements after a clean disconnect.
        WakeUpAndDoWorkTimer.Stop()

        ''---------------------------------------------------------------
        ''   Set Me as Disconnected
        ''---------------------------------------------------------------
        ' Mark as disconnected, and inform user.
        TunnelConnectionState = ConnectionState.Disconnected

        Try
            TunnelSocket.Shutdown(SocketShutdown.Both)
            TunnelSocket.Close()

        Catch
            ' Ignore, we may have already had a socket error
        End Try

        RaiseEvent OnConnectionStateChanged(TunnelConnectionState)

    End Sub


    ' Method called by client Channels to que a message to the tunnel with touch
    ' of the TunnelSendQue and TunnelHasActiveSendBoolean
    ' Messages are placed in the queue and processed in order.
    ''---------------------------------------------------------------
    ''   Begin The Send Process To the Tunnel
    ''---------------------------------------------------------------
    Friend Sub EnqueMessageAndBeginSendToTunnel(messageToQue As Message)
        ' Every message is queued first, so order is kept. A send starts only with a connected
        ' socket in Connected or Disconnecting. Otherwise the message waits, and ConnectToServer
        ' starts the queue after the next successful connect.
        Dim InitializeQueRequired = False
        ''{
        ' Put request on que
        SyncLock TunnelQueLocker
            TunnelSendMessageQue.Enqueue(messageToQue)

        End SyncLock

        ' Rather than lock up the whole tunnel with the above lock, put
        ' the enque in its own lock. call the sub-lock TunnelHasActiveSendBoolean to
        ' generate a topic sending Queue

        ' If the tunnel Socket is not defined yet, return this message
        ' was Enqueued to be sent once we had aconnection.
        ' Basically these messages will be stored in the que until connect
        ' completes.  This allows us to send data even before the tunnel
        ' it is first connected.  
        If TunnelSocket Is Nothing Then
            Exit Sub
        End If

        ' if a connect or a reconnect is already running in a separate thread,
        ' allow it to build up the send que, and begin sendin only when the connectond or reconencts-
        '  completes succesfully.
        If Not TunnelSocket.Connected Then
            Exit Sub
        End If

        ' if the tunel is not connected, LEAVE HTE MESASGE BEHIND
        If (TunnelConnectionState <> ConnectionState.Connected) AndAlso (TunnelConnectionState <> ConnectionState.Disconnecting) Then
            Exit Sub
        End If

        ' Make certain next message will be sent when callback recieved.
        InitializeQueRequired = False
        SyncLock (TunnelHasActiveSendLocker)
            If TunnelHasActiveSend = False Then
                SyncLock TunnelQueLocker
                    If TunnelSendMessageQue.Count > 0 Then
                        InitializeQueRequired = True
                        TunnelHasActiveSend = True
                    End If
                End SyncLock
            End If
        End SyncLock

        If InitializeQueRequired Then
            BeginSendToTunnel()
        End If
        ''
        ''}
        ''
    End Sub

    Private Sub BeginSendToTunnel()
        Try

            ''---------------------------------------------------------------
            ''   If we had a socket error, dont try to send Again
            ''---------------------------------------------------------------
            If ErrorOnTunnelSocket Then
                Exit Sub
            End If
            Dim bytesToSend As Byte()
            Dim EncodedLengthArray As Byte()
            Dim TunnelMessage As Message

            ''---------------------------------------------------------------
            ''   Get the total message to send, including the lenght of the message
            ''       forst, followed by the encrypted message

            ''---------------------------------------------------------------
            ''   First as forst 16 bits of What bytes to send.
            ''---------------------------------------------------------------
            SyncLock TunnelQueLocker
                ' Peek, not Dequeue. The message stays at the head until
                ' TunnelSocketBeginSendCallback confirms the send, so a send lost to a socket
                ' error is still queued when MoveLostSentMessagesBackToSendQue runs. Callers must
                ' already have set TunnelHasActiveSend and found the queue non-empty.
                TunnelMessage = DirectCast(TunnelSendMessageQue.Peek(), Message)
            End SyncLock

            TimeSinceLastSend.Restart()

            ' Time To Reciever Of A send mesage
            If (TunnelMessage.Command <> Command.ReceivedMessage) AndAlso (TimeWithoutAReciveSinceASend.IsRunning = False) Then
                TimeWithoutAReciveSinceASend.Restart()
            End If


            ''---------------------------------------------------------------
            ''   Next give the message a sequence numbers
            ''---------------------------------------------------------------
            If TunnelMessage.Command <> Command.ReceivedMessage Then
                LastSentMessageSequenceNumber += 1
                TunnelMessage.MessageSequenceNumber = LastSentMessageSequenceNumber
            End If

            ''---------------------------------------------------------------
            ''   Now encrypt the message itself
            ''---------------------------------------------------------------
            bytesToSend = Crypt.EncodeMessageForTunnelSend(TunnelMessage)

            ' A frame is a 2-byte length in machine byte order followed by the encrypted bytes.
            ' Example: 100 encrypted bytes go out as 102 bytes with prefix 0x64 0x00. The
            ' encrypted size must fit the 8100-byte buffer less the 2 prefix bytes, so at most
            ' 8098. CShort overflows past 32767. Either failure ends in ErrorDisconnectFromSocket.
            EncodedLengthArray = BitConverter.GetBytes(CShort(bytesToSend.Length))
            Array.Copy(EncodedLengthArray, 0, TunnelEncryptedBytesSend, 0, EncodedLengthArray.Length)
            Array.Copy(bytesToSend, 0, TunnelEncryptedBytesSend, EncodedLengthArray.Length, bytesToSend.Length)
            ''
            ''---------------------------------------------------------------
            ''   Send the bytes to the server
            ''---------------------------------------------------------------
            TunnelSocket.BeginSend(TunnelEncryptedBytesSend, 0, EncodedLengthArray.Length + bytesToSend.Length, SocketFlags.None, New AsyncCallback(AddressOf TunnelSocketBeginSendCallback),
                                   Me)
        Catch ex As Exception
            ErrorDisconnectFromSocket("An error Occurred in BeginSendToTunnel. " + ex.ToString())
        End Try
    End Sub

    ''---------------------------------------------------------------
    ''
    ''   Name:   TunnelSocketBeginSendCallback
    ''
    ''   Inputs and Outputs:
    ''       Input:  N/A
    ''       Output: N/A
    ''
    ''   Description:
    ''       TunnelSocketBeginSendCallback
    ''
    ''   Process:
    ''       Get the message and deque it without removing it from the deque
    ''   when it was added, that way, if we error during the send,
    ''   other end says it is incomplete, then it glitches, and we try
    ''   to reconnect and resend it on the next user call over, it is
    ''   guaranteed to still be the first item ont the queue.
    ''---------------------------------------------------------------
    Private Sub TunnelSocketBeginSendCallback(asyncResult As IAsyncResult)
        Dim moreToSend As Boolean
        Dim sentMessage As Message

        Try

            ''	-Make certain the socket has not be disconnected
            ''
            If ErrorOnTunnelSocket Then
                Exit Sub
            End If
            TunnelSocket.EndSend(asyncResult)

            ''---------------------------------------------------------------
            ''   Remove The message and put it on the HIstory que.;
            ''   PROCESS THIS AS A SINGLE OPERATION AS FAR AS MESSAGE QUES GO-
            ''
            ''---------------------------------------------------------------
            '''''''SEE COMMENTS IN MOVE MESSAGES BACK TO SEND NEXT.
            moreToSend = False

            ' May 9 2013 Bug fix.  Do not want to Enque messages whose command is
            ' recivemessage or reconnect.

            ' Feb 21 2013 New-Sept
            '     All Messages Except the acknowledge message go into the write
            '     history que.  The acknowledge message has Sequence number of zero
            '     and is overwritten with each new acknowledge message.
            '     

            SyncLock TunnelQueLocker

                ' Assumes the head is the message whose send just finished. TunnelHasActiveSend
                ' keeps only one BeginSend in flight, so that holds.
                sentMessage = DirectCast(TunnelSendMessageQue.Dequeue(), Message)
                TotalBytesSent += sentMessage.DisplacementIndex
                TotalBytesOverall += sentMessage.DisplacementIndex

                If sentMessage.Command = Command.Data Then
                    Dim ChannelObject = Nothing
                    ChannelMgrMgr.ChannelManagers.TryGetValue(sentMessage.Channel, ChannelObject)
                    ' A socket channel's next socket read starts only after its previous data
                    ' message has gone out on the tunnel.
                    If TypeOf ChannelObject Is SocketChannelManager Then
                        Dim SocketMgr As SocketChannelManager
                        SocketMgr = DirectCast(ChannelObject, SocketChannelManager)
                        SocketMgr.BeginReceiveSocket()

                    End If

                End If

                ' Every message except acknowledgements stays in the history until the server
                ' acknowledges its number, so it can be resent after a reconnect.
                If sentMessage.Command <> Command.ReceivedMessage Then
                    TunnelWriteHistoryQue.Enqueue(sentMessage)
                End If

            End SyncLock
            ' Lock order is always TunnelHasActiveSendLocker, then TunnelQueLocker. It is the same
            ' here, in EnqueMessageAndBeginSendToTunnel and in ConnectToServer. Taking them the
            ' other way round anywhere could deadlock.
            SyncLock (TunnelHasActiveSendLocker)
                SyncLock TunnelQueLocker
                    If TunnelSendMessageQue.Count > 0 Then
                        moreToSend = True
                    Else
                        ' The flag is cleared while both locks are held. A message enqueued right
                        ' afterwards then sees no active send and starts one itself, so nothing is
                        ' left waiting.
                        TunnelHasActiveSend = False
                    End If
                End SyncLock
            End SyncLock

            If moreToSend Then
                BeginSendToTunnel()
            End If
        Catch ex As Exception
            ErrorDisconnectFromSocket("An error Occurred in TunnelSocketBeginSendCallback. " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Handles only the first error per socket. It closes the socket, then moves the state on.
    ''' Connected becomes Reconnecting, counted in DisconnectCount, with the retry timer started.
    ''' Disconnecting becomes Disconnected. The connecting states restart the retry timer. A session
    ''' rejection ends in Disconnected with no retry.
    ''' </summary>
    Private Sub ErrorDisconnectFromSocket(ErrorMessage As String)
        ''
        ''{
        ''
        ''---------------------------------------------------------------
        ''   Make Certain that We Process the first error, once an
        ''       error has occured, disconnect and ignore all others.
        ''---------------------------------------------------------------
        If ErrorOnTunnelSocket Then
            Exit Sub
        End If

        ''---------------------------------------------------------------
        ''   Stop Time At The Point of Error
        ''      Must Stop Time Before the try block or the timers may
        ''      increment before the When one tries to stop one of them.
        ''---------------------------------------------------------------
        ' Do not let any other processes go afowl after this disconnect!!!!
        Try
            ' Set first, so callbacks still running on this socket return early.
            ErrorOnTunnelSocket = True

            TimeSinceLastConnectionFailure.Reset()
            TimeSinceLastPingSent.Reset()
            TimeSinceLastSend.Reset()
            TimeWithoutAReciveSinceASend.Reset()
            TimeSinceLastAcknowledgementSent.Reset()
        Catch
        End Try

        ''---------------------------------------------------------------
        ''   Set Metrics And Notifications that occur only on
        ''       the First Error.
        ''---------------------------------------------------------------
        Try
            ''---------------------------------------------------------------
            ''   NOTIFY The Client, New Events Are Encapsulated in a try catch block
            ''     to keep  exception in notification callbacks inside of this class
            ''---------------------------------------------------------------
            LastErrorMessage = ErrorMessage
            RaiseEvent OnErrorOccurred(LastErrorMessage)
        Catch
        End Try


        ''---------------------------------------------------------------
        ''   Close the socket
        ''---------------------------------------------------------------
        Try
            If TunnelSocket IsNot Nothing Then
                TunnelSocket.Close()
            End If

        Catch
            ' Do Nothing it closes automaticly on socket error.
        End Try

        Try

            If TunnelSocket IsNot Nothing Then
                TunnelSocket.Dispose()
            End If
        Catch
        End Try

        ' With no socket, EnqueMessageAndBeginSendToTunnel only queues until the next connect.
        TunnelSocket = Nothing
        ' Lets the next connection start its own send.
        TunnelHasActiveSend = False

        ''---------------------------------------------------------------
        ''   Set Me as Disconnected.
        ''---------------------------------------------------------------
        ' Mark the tunnel and all channels as disconnected, and inform user.
        Try
            ' Disconnected matches no case in the Select below, and WakeUpAndDoWork does nothing
            ' while Disconnected, so no retry follows.
            If SessionRequestError Then
                ' On a session request Error, Never Reconnect- Disconnect completely
                TunnelConnectionState = ConnectionState.Disconnected
                RaiseEvent OnConnectionStateChanged(TunnelConnectionState)
            End If

        Catch
        End Try

        Try

            Select Case TunnelConnectionState
                Case ConnectionState.Connected
                    TunnelConnectionState = ConnectionState.Reconnecting
                    RaiseEvent OnConnectionStateChanged(TunnelConnectionState)
                    DisconnectCount += 1
                    NotifyOfConnectionMetricChange(ConnectionMetric.ReasonsForNotification.TunnelStateChanged)
                    TimeSinceLastConnectionFailure.Restart()

                Case ConnectionState.Disconnecting
                    TunnelConnectionState = ConnectionState.Disconnected
                    RaiseEvent OnConnectionStateChanged(TunnelConnectionState)

                Case ConnectionState.Connecting, ConnectionState.Negotiating, ConnectionState.Reconnecting
                    TimeSinceLastConnectionFailure.Restart()

            End Select
        Catch
        End Try
        ''---------------------------------------------------------------
        ''   Wake up the caller if we called a wait because
        ''       we were waiting for a respons.
        ''---------------------------------------------------------------
        Try

            ' Releases a TestTunnel caller, which would otherwise wait for a reply that cannot
            ' come.
            If m_AutoResetEventToMakeCallerWait IsNot Nothing Then
                m_AutoResetEventToMakeCallerWait.Set()
            End If

        Catch ex As Exception

        End Try
        ''
        ''}
        ''
    End Sub


End Class
End Namespace

' Stand-in for the DRADEREX server: one TCP connection of a client's tunnel, the server side of
' SolvoVia's TunnelManager. The handshake is plain frames [Int16 length][channel][command][seq x3][data]:
'   ProcessPublicKey  client [version 1][public key]    -> server [1][public key]
'   ProcessOnGoingKey client AES key under our key      -> server AES key under the client's key
'   InitialConnect    client session GUID               -> server echoes the command with UTC ticks (Int64)
'   or Reconnect      client session GUID               -> same for a known session, else Disconnect (rejected)
'     then ReceivedMessage, seq = last the client got   -> ReceivedMessage, seq = last the server got
' After it every frame is [Int16 length][Crypto-encrypted plain frame], handled by the session.
Friend Class TunnelConnection

    Private Const ProtocolVersion As Byte = 1

    Private ReadOnly m_Server As TunnelServer
    Private ReadOnly m_Socket As Socket
    Private ReadOnly m_RemoteName As String
    Private ReadOnly m_SendLock As New Object()
    Private m_Crypt As Crypto
    Private m_Session As TunnelSession
    Private m_Closed As Boolean

    Friend Sub New(ByVal server As TunnelServer, ByVal socket As Socket)
        m_Server = server
        m_Socket = socket
        m_RemoteName = socket.RemoteEndPoint.ToString()
    End Sub

    Friend Sub Run()
        Try
            m_Socket.NoDelay = True
            m_Socket.ReceiveTimeout = 10000
            If Not Handshake() Then Return
            m_Socket.ReceiveTimeout = 0
            Do
                Dim message = ReceiveEncrypted()
                If message Is Nothing Then Exit Do
                m_Session.ProcessIncoming(message)
            Loop
        Catch ex As Exception
            If Not m_Closed Then TunnelServer.Log("Tunnel {0}: {1}", m_RemoteName, ex.Message)
        Finally
            Close()
            If m_Session IsNot Nothing Then m_Session.Detach(Me)
            TunnelServer.Log("Tunnel {0} closed.", m_RemoteName)
        End Try
    End Sub

    Private Function Handshake() As Boolean
        Dim message = ReceivePlain(Command.ProcessPublicKey)
        Dim data = message.MessageData
        If data Is Nothing OrElse data(0) <> ProtocolVersion Then
            Throw New InvalidDataException("Unsupported tunnel protocol version.")
        End If
        m_Crypt = New Crypto()
        m_Crypt.DecodeOtherEndsPublicKey(data)
        Dim ourKey = m_Crypt.RsaOurPublicKeyBytesEncrypted
        Dim reply = New Byte(ourKey.Length) {}
        reply(0) = ProtocolVersion
        Array.Copy(ourKey, 0, reply, 1, ourKey.Length)
        SendPlain(Command.ProcessPublicKey, reply, 0)

        message = ReceivePlain(Command.ProcessOnGoingKey)
        m_Crypt.DecodeOtherEndsOngoingKey(message.MessageData)
        SendPlain(Command.ProcessOnGoingKey, m_Crypt.OurOngoingAesKeyEncrypted, 0)

        message = ReceivePlain(Command.InitialConnect, Command.Reconnect)
        Dim requested = message.Command
        Dim sessionGuid = New Guid(message.MessageData.Take(16).ToArray())
        Dim serverTicks = BitConverter.GetBytes(DateTime.UtcNow.Ticks)
        If requested = Command.InitialConnect Then
            m_Session = m_Server.StartSession(sessionGuid)
            SendPlain(Command.InitialConnect, serverTicks, 0)
            TunnelServer.Log("Tunnel {0}: InitialConnect, session {1}.", m_RemoteName, sessionGuid)
            m_Session.Attach(Me, Nothing)
            Return True
        End If

        Dim session = m_Server.FindSession(sessionGuid)
        If session Is Nothing Then
            SendPlain(Command.Disconnect, Text.Encoding.ASCII.GetBytes("Unknown session."), 0)
            TunnelServer.Log("Tunnel {0}: Reconnect to unknown session {1} rejected.", m_RemoteName, sessionGuid)
            Return False
        End If
        SendPlain(Command.Reconnect, serverTicks, 0)
        message = ReceivePlain(Command.ReceivedMessage)
        Dim lastReceivedByClient = message.MessageSequenceNumber
        SendPlain(Command.ReceivedMessage, Nothing, session.LastReceivedSequenceNumber)
        m_Session = session
        TunnelServer.Log("Tunnel {0}: Reconnect, session {1}; the client got up to {2}, we got up to {3}.",
                         m_RemoteName, sessionGuid, lastReceivedByClient, session.LastReceivedSequenceNumber)
        session.Attach(Me, lastReceivedByClient)
        Return True
    End Function

    ''' <summary>Reads one plain handshake frame, which must carry one of the expected commands.</summary>
    Private Function ReceivePlain(ByVal ParamArray expected As Command()) As Message
        Dim message = MessageManager.GetAvailableMessage()
        message.Initialize()
        ReadExactly(message.FullMessage, 0, MessageManager.ProtocolLengthOfMessageLength)
        message.BytesLastReadCount = MessageManager.ProtocolLengthOfMessageLength
        Dim length = message.MessageLength
        If length < MessageManager.ProtocalLengthOfOverhead - MessageManager.ProtocolLengthOfMessageLength OrElse
           length > MessageManager.MessageLengthInBytes - MessageManager.ProtocolLengthOfMessageLength Then
            Throw New InvalidDataException(String.Format("Invalid handshake length {0}.", length))
        End If
        ReadExactly(message.FullMessage, MessageManager.ProtocolLengthOfMessageLength, length)
        message.BytesLastReadCount = length
        If Not expected.Contains(message.Command) Then
            Throw New InvalidDataException(String.Format("Handshake expected {0}, got command {1}.", String.Join(" or ", expected), CInt(message.Command)))
        End If
        Return message
    End Function

    Private Sub SendPlain(ByVal command As Command, ByVal data As Byte(), ByVal sequenceNumber As Integer)
        Dim message = MessageManager.GetAvailableMessage()
        message.EraseMessageData()
        message.Channel = 0
        message.Command = command
        message.MessageSequenceNumber = sequenceNumber
        If data IsNot Nothing AndAlso data.Length > 0 Then message.WriteToData(data)
        SyncLock m_SendLock
            m_Socket.Send(message.FullMessage, 0, message.DisplacementIndex, SocketFlags.None)
        End SyncLock
        MessageManager.ReturnMessageToPool(message)
    End Sub

    ''' <summary>Reads one encrypted frame; Nothing when the client closed the connection.</summary>
    Private Function ReceiveEncrypted() As Message
        Dim buffer = New Byte(8099) {}
        If Not ReadExactly(buffer, 0, 2, True) Then Return Nothing
        Dim length As Integer = BitConverter.ToInt16(buffer, 0)
        If length <= 0 OrElse length > buffer.Length - 2 Then
            Throw New InvalidDataException(String.Format("Invalid message length {0} received from the client.", length))
        End If
        ReadExactly(buffer, 2, length)
        Dim plain = m_Crypt.DecryptMessageFromTunnelReceive(buffer, length + 2)
        If plain.Length < MessageManager.ProtocalLengthOfOverhead OrElse plain.Length > MessageManager.MessageLengthInBytes Then
            Throw New InvalidDataException(String.Format("Invalid decrypted message length {0}.", plain.Length))
        End If
        Dim message = MessageManager.GetAvailableMessage()
        message.Initialize()
        Array.Copy(plain, 0, message.FullMessage, 0, plain.Length)
        message.BytesLastReadCount = plain.Length
        Return message
    End Function

    ''' <summary>Encrypts and sends one message as [Int16 length][encrypted frame].</summary>
    Friend Sub SendEncrypted(ByVal message As Message)
        Dim encrypted = m_Crypt.EncodeMessageForTunnelSend(message)
        Dim frame = New Byte(encrypted.Length + 1) {}
        Array.Copy(BitConverter.GetBytes(CShort(encrypted.Length)), 0, frame, 0, 2)
        Array.Copy(encrypted, 0, frame, 2, encrypted.Length)
        SyncLock m_SendLock
            m_Socket.Send(frame, 0, frame.Length, SocketFlags.None)
        End SyncLock
    End Sub

    ''' <summary>Fills count bytes; False (or an exception unless endAllowed) when the stream ends first.</summary>
    Private Function ReadExactly(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer, Optional ByVal endAllowed As Boolean = False) As Boolean
        Dim received = 0
        While received < count
            Dim read = m_Socket.Receive(buffer, offset + received, count - received, SocketFlags.None)
            If read = 0 Then
                If endAllowed AndAlso received = 0 Then Return False
                Throw New EndOfStreamException("The client closed the connection.")
            End If
            received += read
        End While
        Return True
    End Function

    ''' <summary>Closes the TCP connection (both directions), as a lost network would end it.</summary>
    Friend Sub Close()
        SyncLock m_SendLock
            If m_Closed Then Return
            m_Closed = True
        End SyncLock
        Try
            m_Socket.Shutdown(SocketShutdown.Both)
        Catch
        End Try
        Try
            m_Socket.Close()
        Catch
        End Try
    End Sub

End Class

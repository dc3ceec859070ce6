Option Explicit On
Option Strict On

Namespace DraderexMessageManager
    ''' <summary>
    ''' The command byte of a tunnel message (byte 3 of every frame). Channel 0 carries the tunnel's
    ''' own commands: the key exchange, the session request, acknowledgements, pings, disconnect and
    ''' shutdown. Channels 1 to 255 carry CreateChannel, CreateChannelReply, DestroyChannel and Data.
    ''' Zero is left unused, so an unwritten command byte is never taken for a command.
    ''' </summary>
    Public Enum Command As Byte
        ''' <summary>Handshake step 1, both ways: [protocol version][RSA public key]. Sent plain.</summary>
        ProcessPublicKey = 1
        ''' <summary>Handshake step 2, both ways: the sender's AES key, encrypted with the receiver's public key. Sent plain.</summary>
        ProcessOnGoingKey = 2
        ''' <summary>Handshake step 3 for a new session: the 16-byte session GUID; the reply echoes it with the server's UTC ticks.</summary>
        InitialConnect = 3
        ''' <summary>Handshake step 3 for an existing session after a lost connection; same data as InitialConnect.</summary>
        Reconnect = 4
        ''' <summary>Acknowledgement: the sequence number field holds the last message number received.</summary>
        ReceivedMessage = 5
        Ping = 6
        PingReply = 7
        ''' <summary>Asks the other end to end the session; answered with DisconnectReply.</summary>
        Disconnect = 8
        DisconnectReply = 9
        ''' <summary>The client tells the server its session is shutting down.</summary>
        BeginShutdown = 10
        ''' <summary>Opens the channel in the channel byte to a server port (data: Int32 port).</summary>
        CreateChannel = 11
        CreateChannelReply = 12
        DestroyChannel = 13
        ''' <summary>Application bytes for the channel in the channel byte.</summary>
        Data = 14
    End Enum
End Namespace

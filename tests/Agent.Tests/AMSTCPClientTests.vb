''' <summary>AMSTCPClient (010, built once) against a listener of the test.</summary>
Public Class AMSTCPClientTests

    ''' <summary>
    ''' It retries while nothing listens, writes and reads once connected, raises PeerDisconnected when
    ''' the peer closes and connects again when restarted, as the agent's task manager restarts it.
    ''' </summary>
    <Fact>
    Public Sub RetriesConnectsReadsWritesAndReconnectsAfterThePeerCloses()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim retries = 0, connects = 0, disconnects = 0
        Dim client As New AMSTCPClient With {.IPAddressString = "127.0.0.1", .Port = port, .RetryConnectionInterval = 200}
        AddHandler client.WaitingToRetryConnection, Sub() Interlocked.Increment(retries)
        AddHandler client.ConnectedToServer, Sub() Interlocked.Increment(connects)
        AddHandler client.PeerDisconnected, Sub()
                                                Interlocked.Increment(disconnects)
                                                client.StopThread(5000)
                                                client.StartThread("")
                                            End Sub
        client.StartThread("")
        Try
            Assert.True(ServerProcess.WaitUntil(Function() retries > 1, 10000))
            Dim listener As New TcpListener(IPAddress.Loopback, port)
            listener.Start()
            Using peer = listener.AcceptTcpClient()
                Assert.True(ServerProcess.WaitUntil(Function() connects = 1, 10000))
                client.WriteData(Encoding.ASCII.GetBytes("ping"), 5000)
                Dim buffer(3) As Byte
                Assert.Equal(4, peer.GetStream().Read(buffer, 0, 4))
                Assert.Equal("ping", Encoding.ASCII.GetString(buffer))
                peer.GetStream().Write(Encoding.ASCII.GetBytes("pong"), 0, 4)
                Assert.True(client.WaitForData(4, 5000))
                Assert.Equal("pong", Encoding.ASCII.GetString(client.ReadData(4)))
                ' An AgentMsg made as a copy reads and writes a whole message, as a new one does.
                peer.GetStream().Write(New Byte() {3, 0, AgentMsg.MT_DATA, 79, 75}, 0, 5)
                Dim msg As New AgentMsg(New AgentMsg(AgentMsg.MT_STATUS, "x"))
                msg.Read(client, 5000)
                Assert.Equal("OK", msg.StringData)
                Dim copy As New AgentMsg(msg)
                copy.Write(client, 5000)
                Dim echo(4) As Byte, got = 0
                peer.ReceiveTimeout = 5000
                While got < 5 : got += peer.GetStream().Read(echo, got, 5 - got) : End While
                Assert.Equal(New Byte() {3, 0, AgentMsg.MT_DATA, 79, 75}, echo)
            End Using
            Using again = listener.AcceptTcpClient()
                Assert.True(ServerProcess.WaitUntil(Function() connects = 2 AndAlso disconnects = 1, 10000))
            End Using
            listener.Stop()
        Finally
            client.Dispose()
        End Try
    End Sub

End Class

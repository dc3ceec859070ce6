' The server stand-in's menu processor on the authentication channel, at the byte level: the records
' a client reads with 007 ByteConv and sends with ByteConvOut, as mdiMain does.
<Collection(SampleServer.CollectionName)>
Public Class SignOnTests

    Private ReadOnly m_Server As SampleServer

    Public Sub New(ByVal server As SampleServer)
        m_Server = server
    End Sub

    Private Sub SendSignonRet(ByVal password As String, ByVal inboxPath As String)
        ' user, password, company, MAC, data source folder, inbox folder, versions, terminate prior
        ' session, new password, .NET versions, COBOL version (mdiMain SendSignOnRetToServer)
        Dim fields = {"SignonRet", "admin", password, "DEMO", "001122AABBCC", Path.Combine(Path.GetTempPath(), "DataSource"), inboxPath, "", "N", "", "", "unknown"}
        m_Server.MenuChannel.SendBytesToChannel(New ByteConvOut().ProcessBytes(String.Join(Chr(255), fields), "N"))
    End Sub

    <Fact>
    Public Sub SignOnIsCheckedAgainstTheUsersAndTheDeliveryChannelAsksTheAgentForTheMenu()
        Dim signOn = SampleServer.ReadRecord(m_Server.MenuChannel)
        Assert.Equal({"SIGNON", "DRADEREX1"}, signOn.Take(2).ToArray())
        Assert.Contains("Dl_Via=20050919", signOn(2))

        Dim inbox = Path.Combine(Path.GetTempPath(), "DraderexInbox-" & Guid.NewGuid().ToString("N"))
        SendSignonRet("wrong", inbox)
        Assert.Equal({"ERROR", "SYYSIGN", "Invalid user ID or password."}, SampleServer.ReadRecord(m_Server.MenuChannel).Take(3).ToArray())

        SendSignonRet("admin1", inbox)
        Dim startDelivery = SampleServer.ReadRecord(m_Server.MenuChannel)
        Assert.Equal({"STARTDELIVERY", "DELIVERY", "50002"}, startDelivery.Take(3).ToArray())

        Dim delivery = m_Server.Tunnel.CreateChannel(CInt(startDelivery(2)))
        delivery.ChannelMessageType = ClientChannelManager.MessageType.TwoByteLengthIncudesItsOwnLenth
        delivery.ConnectToRemoteHost()
        ' Menu.csv goes into the inbox through the client's agent before LOADMENU (the client tests run both).
        Assert.StartsWith("Agent" & vbNullChar, SampleServer.ReadRecord(delivery)(0))
    End Sub

End Class

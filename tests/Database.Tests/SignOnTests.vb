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
    Public Sub SignOnIsCheckedAgainstTheUsersAndLoadMenuFollowsOnTheDeliveryChannel()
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
        Dim loadMenu = SampleServer.ReadRecord(delivery)
        Assert.Equal("LOADMENU", loadMenu(0))
        Assert.Equal({"1583", "V1"}, {loadMenu(3), loadMenu(4)})
        ' The company database's user and password, in the digit cipher mdiMain.DeCryptDBInfo reads.
        Dim decrypt = Function(digits As String) New String(Enumerable.Range(0, digits.Length \ 3).Select(Function(j) ChrW(255 - j - CInt(digits.Substring(j * 3, 3)))).ToArray())
        Assert.Equal({SampleServer.DbUser, SampleServer.DbPassword}, {decrypt(loadMenu(7)), decrypt(loadMenu(8))})
        Assert.Equal(File.ReadAllText(Path.Combine(m_Server.DataFolder, "Menu.csv")), File.ReadAllText(Path.Combine(inbox, "Menu.csv")))
        Directory.Delete(inbox, True)
    End Sub

End Class

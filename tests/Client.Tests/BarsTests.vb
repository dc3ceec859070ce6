' The client's bars, used as a user would with the server stand-in: the command box (J09), the
' status bar's Start menu (J08), the user-defined toolbar and its maintenance windows (J10), and the
' server's agent requests during a session with the AgentTester window (J16).
Public Class BarsTests
    Implements IClassFixture(Of SignedOnClient)

    Private Const StartMenu As String = "mdiMain.StatusBarMdiMain1.SM."
    Private ReadOnly m_Session As ClientSession

    Public Sub New(ByVal client As SignedOnClient)
        m_Session = client.Session
    End Sub

    Private Sub WaitForOption(ByVal menuOption As String)
        ClientSession.WaitFor(Function() m_Session.ServerLogged("menu option " & menuOption & " starts"), "the request for " & menuOption)
    End Sub

    Private Sub CloseMessage(ByVal caption As String)
        m_Session.WaitForForm("MessageBoxForm")
        Assert.Equal(caption, m_Session.Query("MessageBoxForm.Text"))
        m_Session.AnswerMessageBox(0)
        ClientSession.WaitFor(Function() Not m_Session.FormOpen("MessageBoxForm"), "the message to close")
    End Sub

    <Fact>
    Public Sub CommandBoxRunsTheMenuOptionTypedInIt()
        m_Session.TypeCommand("ar.custmnt")
        WaitForOption("AR.CUSTMNT")
        Assert.Equal("", m_Session.Query("mdiMain.StatusBarMdiMain1.cboCommandBar.Text"))
    End Sub

    <Fact>
    Public Sub CommandBoxBuiltInCommandsShowTheirWindows()
        m_Session.TypeCommand("HELP")
        CloseMessage("Command Line Help")
        m_Session.TypeCommand("DEBUGHELP")
        CloseMessage("Debug Help")
        m_Session.TypeCommand("SHOWERROR")
        m_Session.WaitForForm("GarreFenFrm")
        Assert.Contains("ShowError was entered", m_Session.Query("GarreFenFrm.txtErrMsg.Text"))
        m_Session.Probe("call GarreFenFrm.Close")
        ' Anything else goes to the server as a menu option; it refuses one not on the menu.
        m_Session.TypeCommand("NOSUCHOPT")
        m_Session.WaitForForm("DraderexMessage")
        Assert.Equal("Bad Menu Procedure!", m_Session.Query("DraderexMessage.Text"))
        m_Session.Click("DraderexMessage.Button1")
        ClientSession.WaitFor(Function() Not m_Session.FormOpen("DraderexMessage"), "the message to close")
    End Sub

    <Fact>
    Public Sub SessionTimeoutCommandSetsTheLimitsButNotALockAfterTheLogoff()
        m_Session.TypeCommand("SESSIONTIMEOUT 100 200")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.mMaxSecondsInactiveTillLogoff") = "200", "the new limits")
        Assert.Equal("100", m_Session.Query("mdiMain.mMaxSecondsInactiveTillLockSession"))
        m_Session.TypeCommand("SESSIONTIMEOUT 50 20")
        CloseMessage("Wrong values")
        Assert.NotEqual("50", m_Session.Query("mdiMain.mMaxSecondsInactiveTillLockSession"))
        Assert.NotEqual("20", m_Session.Query("mdiMain.mMaxSecondsInactiveTillLogoff"))
    End Sub

    <Fact>
    Public Sub StartMenuRunsAnOptionOfItsMenu()
        m_Session.Click("mdiMain.StatusBarMdiMain1.cmdStart")
        ClientSession.WaitFor(Function() m_Session.Query(StartMenu & "ctxStartMenu.Visible") = "True", "the start menu")
        ' Menu > AR Accounts Receivable > Reports > Sales by Customer.
        m_Session.Click(StartMenu & "mTsmiMenu.DropDownItems(0).DropDownItems(2).DropDownItems(0)")
        WaitForOption("AR.SALES")
        Assert.Equal("False", m_Session.Query(StartMenu & "ctxStartMenu.Visible"))
    End Sub

    <Fact>
    Public Sub StartMenuSearchFindsAndRunsAnOption()
        m_Session.Click(StartMenu & "mTsmiSearch")
        m_Session.WaitForForm("amsInputBox")
        m_Session.SetText("amsInputBox.txtAnswer", "part")
        m_Session.Click("amsInputBox.cmdOK")
        ClientSession.WaitFor(Function() m_Session.Query(StartMenu & "ctxSearch.Items.Count") = "3", "one search result")
        Assert.Equal("IN.PARTINQ - Part Inquiry", m_Session.Query(StartMenu & "ctxSearch.Items(2).Text"))
        m_Session.Click(StartMenu & "ctxSearch.Items(2)")
        WaitForOption("IN.PARTINQ")
    End Sub

    <Fact>
    Public Sub StartMenuFavoriteRunsItsOptionAndRecentDeliveryIsRequested()
        Dim favorite = StartMenu & "ctxFavs.Items(0).DropDownItems(0)"
        Dim menuOption = m_Session.Query(favorite & ".UserData.MenuOption")
        m_Session.Click(favorite)
        WaitForOption(menuOption)

        ' The newest delivery; not in the inbox yet, so it is asked of the server.
        Dim delivery = m_Session.Query(StartMenu & "ctxDelivs.Items(0).UserData.FileName")
        File.Delete(Path.Combine(m_Session.Query("mdiMain.oConn.InboxPath").Replace("\"c, "/"c), delivery))
        m_Session.Click(StartMenu & "ctxDelivs.Items(0)")
        ClientSession.WaitFor(Function() m_Session.ServerLogged(": " & delivery & " 0001 requested again"), "the request of " & delivery)
    End Sub

    <Fact>
    Public Sub ServersAgentRequestRunsTheCommandsOnTheClient()
        Dim inbox = m_Session.Query("mdiMain.oConn.InboxPath").Replace("\"c, "/"c)
        File.Delete(Path.Combine(inbox, "AgentPut.txt"))
        File.WriteAllLines(Path.Combine(m_Session.DataFolder, "Agent.txt"), {"HOSTNAME", "PUTFILE %INBOX%\AgentPut.txt < Deliveries/Welcome.txt"})
        m_Session.ServerCommand("agent")
        ClientSession.WaitFor(Function() m_Session.ServerLogged("HOSTNAME: answered " & Net.Dns.GetHostName()), "the agent's job")
        ClientSession.WaitFor(Function() File.Exists(Path.Combine(inbox, "AgentPut.txt")), "the agent's PUTFILE")
        Assert.True(m_Session.ServerLogged("received AgentRet"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(m_Session.DataFolder, "Deliveries", "Welcome.txt")), File.ReadAllBytes(Path.Combine(inbox, "AgentPut.txt")))
    End Sub

    <Fact>
    Public Sub AgentTesterFromTheCommandBoxAsksTheAgent()
        ' AGENTTEST opens the tester only in the program's debug mode.
        m_Session.Probe("static ZalsaVio.modMain.bRunningUnderDebug True")
        Try
            m_Session.TypeCommand("AGENTTEST")
            m_Session.WaitForForm("AgentTester")
        Finally
            m_Session.Probe("static ZalsaVio.modMain.bRunningUnderDebug False")
        End Try
        ClientSession.WaitFor(Function() m_Session.Query("AgentTester.btnSend.Enabled") = "True", "the agent to connect")
        m_Session.SetText("AgentTester.txtCommand", "HOSTNAME")
        m_Session.Click("AgentTester.btnSend")
        ClientSession.WaitFor(Function() m_Session.Query("AgentTester.lstReplies.Items.Count") = "4", "the agent's answer")
        Assert.Contains(Net.Dns.GetHostName(), m_Session.Query("AgentTester.lstReplies.Items(3)"))
        m_Session.Probe("call AgentTester.Close")
    End Sub

End Class

Public Class BarsSessionTests

    <Fact>
    Public Sub ToolbarButtonAddedFromTheTreeRunsIsMaintainedAndComesBackAtTheNextSignOn()
        Using s As New ClientSession()
            s.SignOn()
            Dim before = CInt(s.Query("mdiMain.tsUserDefined.Items.Count"))
            Assert.True(before > 0)
            s.Probe("select mdiMain.tvMenu Aged Trial Balance")
            s.Click("mdiMain.ctxMainMenu.Items(6)")
            s.WaitForForm("ToolbarMaintOfOneItem")
            s.SetText("ToolbarMaintOfOneItem.txtShortText", "Aging")
            s.Click("ToolbarMaintOfOneItem.cmdOk")
            ClientSession.WaitFor(Function() Not s.FormOpen("ToolbarMaintOfOneItem"), "the item window to close")
            ' The new last row moves up one, before the last of the earlier buttons.
            s.Click("ToolBarMaint.cmdUp")
            ClientSession.WaitFor(Function() s.Query("ToolBarMaint.ListView1.Items(" & (before - 1) & ").Text").Trim() = "Aging", "the row to move up")
            s.Click("ToolBarMaint.cmdOk")
            ClientSession.WaitFor(Function() s.Query("mdiMain.tsUserDefined.Items.Count") = CStr(before + 1), "the new button")
            Dim button = "mdiMain.tsUserDefined.Items(" & (before - 1) & ")"
            Assert.Equal("Aging", s.Query(button & ".Text"))
            s.Click(button)
            ClientSession.WaitFor(Function() s.ServerLogged("menu option AR.AGING starts"), "the button's option")

            ' An icon from amsicons.dll in place of the text.
            s.Click("mdiMain.tsmiOptionsMaintainUserDefinedToolbar")
            s.WaitForForm("ToolBarMaint")
            s.Probe("set ToolBarMaint.ListView1.Items(" & (before - 1) & ").Selected True")
            s.Click("ToolBarMaint.cmdChange")
            s.WaitForForm("ToolbarMaintOfOneItem")
            s.Click("ToolbarMaintOfOneItem.rbIcon")
            s.WaitForForm("IconViewer")
            s.Click("IconViewer.cmdSelect")
            ClientSession.WaitFor(Function() Not s.FormOpen("IconViewer"), "the icon viewer to close")
            s.Click("ToolbarMaintOfOneItem.cmdOk")
            ClientSession.WaitFor(Function() Not s.FormOpen("ToolbarMaintOfOneItem"), "the item window to close")
            s.Click("ToolBarMaint.cmdOk")
            ClientSession.WaitFor(Function() s.Query(button & ".ImageIndex") = "0", "the button's icon")

            ' BYE ends the program.
            s.TypeCommand("BYE")
            Assert.True(s.ClientEnded(30000))

            s.StartClient(ClientSession.SignOnArguments())
            s.WaitSignedOn()
            Assert.Equal(CStr(before + 1), s.Query("mdiMain.tsUserDefined.Items.Count"))
            Assert.Equal("0", s.Query(button & ".ImageIndex"))
            Assert.Equal("Aged Trial Balance", s.Query(button & ".ToolTipText"))
            ' The last session's run is in the start menu's Recent History and runs again from there.
            Assert.Equal("Aged Trial Balance", s.Query("mdiMain.StatusBarMdiMain1.SM.ctxHistory.Items(0).Text"))
            s.Click("mdiMain.StatusBarMdiMain1.SM.ctxHistory.Items(0)")
            ClientSession.WaitFor(Function() s.ServerLogCount("menu option AR.AGING starts") = 2, "the history's option")

            ' Deleted, the toolbar is as it was.
            s.Click("mdiMain.tsmiOptionsMaintainUserDefinedToolbar")
            s.WaitForForm("ToolBarMaint")
            s.Probe("set ToolBarMaint.ListView1.Items(" & (before - 1) & ").Selected True")
            s.Click("ToolBarMaint.cmdDelete")
            ClientSession.WaitFor(Function() s.Query("ToolBarMaint.ListView1.Items.Count") = CStr(before), "the row to go")
            s.Click("ToolBarMaint.cmdOk")
            ClientSession.WaitFor(Function() s.Query("mdiMain.tsUserDefined.Items.Count") = CStr(before), "the button to go")
            Assert.DoesNotContain("Client Error", s.ClientLog())
        End Using
    End Sub

End Class

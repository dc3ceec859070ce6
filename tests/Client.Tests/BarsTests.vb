' The client's bars, used as a user would with the server stand-in: the command box, the
' status bar's Start menu, the user-defined toolbar and its maintenance windows, and the
' server's agent requests during a session with the AgentTester window.
Public Class BarsTests
    Implements IClassFixture(Of SignedOnClient)

    Private Const StartMenu As String = "mdiMain.StatusBarMdiMain1.SM."
    Private ReadOnly m_Session As ClientSession

    Public Sub New(ByVal client As SignedOnClient)
        m_Session = client.Session
    End Sub

    ''' <summary>Waits for the option's request and its screen, the active tab.</summary>
    Private Sub WaitForOption(ByVal menuOption As String)
        ClientSession.WaitFor(Function() m_Session.ServerLogged("menu option " & menuOption & " starts"), "the request for " & menuOption)
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.ActiveMdiChild.Text") = menuOption, "the tab of " & menuOption)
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
        m_Session.CloseCommandMessage("Command Line Help")
        m_Session.TypeCommand("?")
        m_Session.CloseCommandMessage("Command Line Help")
        m_Session.TypeCommand("DEBUGHELP")
        m_Session.CloseCommandMessage("Debug Help")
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
        ' A name of more than 16 characters is refused before it reaches the server.
        m_Session.TypeCommand("AR.CUSTOMERMAINTAIN")
        m_Session.CloseCommandMessage("")
        Assert.False(m_Session.ServerLogged("AR.CUSTOMERMAINTAIN"))
    End Sub

    <Fact>
    Public Sub AsCommandCollapsesTheMenuTree()
        m_Session.Probe("call mdiMain.tvMenu.ExpandAll")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.tvMenu.Nodes(0).IsExpanded") = "True", "the tree to expand")
        m_Session.TypeCommand("AS")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.tvMenu.Nodes(0).IsExpanded") = "False", "the tree to collapse")
    End Sub

    <Fact>
    Public Sub SessionTimeoutCommandSetsTheLimitsButNotALockAfterTheLogoff()
        m_Session.TypeCommand("SESSIONTIMEOUT 100 200")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.mMaxSecondsInactiveTillLogoff") = "200", "the new limits")
        Assert.Equal("100", m_Session.Query("mdiMain.mMaxSecondsInactiveTillLockSession"))
        m_Session.TypeCommand("SESSIONTIMEOUT 50 20")
        m_Session.CloseCommandMessage("Wrong values")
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
    Public Sub StartMenuRecentDeliveryShowsItsPreviewWhileThePointerRestsOnIt()
        ' Chosen, the delivery is brought into the inbox and opened.
        Dim inbox = m_Session.Query("mdiMain.oConn.InboxPath").Replace("\"c, "/"c)
        File.Delete(Path.Combine(inbox, "SALES01.ARF"))
        m_Session.Click(StartMenu & "ctxDelivs.Items(1)")
        m_Session.WaitForForm("ReportViewerForm")
        Assert.Equal("DRADEREX Report Viewer - SALES01.ARF", m_Session.Query("ReportViewerForm.Text"))
        ' The inbox copy holds a report of several pages for the preview, then its own again.
        Dim delivered = File.ReadAllBytes(Path.Combine(inbox, "SALES01.ARF"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.arf"), Path.Combine(inbox, "SALES01.ARF"), True)
        Try
            PreviewPagesAndCloses()
        Finally
            File.WriteAllBytes(Path.Combine(inbox, "SALES01.ARF"), delivered)
        End Try
    End Sub

    Private Sub PreviewPagesAndCloses()
        ' The real pointer (the menus follow it) leaves the window, then rests on the items.
        ClientSession.Pointer("mousemove 0 0")
        m_Session.Click("mdiMain.StatusBarMdiMain1.cmdStart")
        ClientSession.WaitFor(Function() m_Session.Query(StartMenu & "ctxStartMenu.Visible") = "True", "the start menu")
        PointAt("mTsmiRecentDelivs")
        ClientSession.WaitFor(Function() m_Session.Query(StartMenu & "ctxDelivs.Visible") = "True", "the recent deliveries")
        PointAt("ctxDelivs.Items(1)")
        m_Session.WaitForForm("ReportViewerThumbnail")
        Dim pages = m_Session.Query("ReportViewerThumbnail.mTotalPages")
        Assert.Equal("Report Page 1 of " & pages, m_Session.Query("ReportViewerThumbnail.Text"))
        ' The next page, kept when the preview is resized.
        m_Session.Probe("key ReportViewerThumbnail Next")
        ClientSession.WaitFor(Function() m_Session.Query("ReportViewerThumbnail.Text") = "Report Page 2 of " & pages, "the second page")
        m_Session.Probe("set ReportViewerThumbnail.Width " & (CInt(m_Session.Query("ReportViewerThumbnail.Width")) + 40))
        Assert.Equal("Report Page 2 of " & pages, m_Session.Query("ReportViewerThumbnail.Text"))

        ' Escape closes the preview and leaves the list open on the item.
        m_Session.Probe("key ReportViewerThumbnail Escape")
        ClientSession.WaitFor(Function() Not m_Session.FormOpen("ReportViewerThumbnail"), "the preview to close")
        Assert.Equal("True", m_Session.Query(StartMenu & "ctxDelivs.Items(1).Selected"))
        Assert.False(m_Session.FormOpen("GarreFenFrm"), "An error dialog is open.")
        m_Session.Probe("call " & StartMenu & "ctxStartMenu.Close")
    End Sub

    ''' <summary>Moves the X pointer onto a start menu item, as a user's mouse would.</summary>
    Private Sub PointAt(ByVal item As String)
        Dim at = Function(value As String) CInt(m_Session.Query(StartMenu & item & value))
        ClientSession.Pointer("mousemove " & (at(".Owner.Bounds.X") + at(".Bounds.X") + 40) & " " & (at(".Owner.Bounds.Y") + at(".Bounds.Y") + at(".Bounds.Height") \ 2))
    End Sub

    <Fact>
    Public Sub StartMenuRecentHistoryRunsItsOption()
        ' The option (run before, so perhaps still open) is brought forward or asked of the server.
        Dim item = StartMenu & "ctxHistory.Items(0)"
        Dim taken = "IsMenuOptionLoaded_BringItForward - " & m_Session.Query(item & ".UserData.MenuOption")
        Dim before = Split(m_Session.ClientLog(), taken).Length
        m_Session.Click(item)
        ClientSession.WaitFor(Function() Split(m_Session.ClientLog(), taken).Length > before, "the main window to take up the option")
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

' The command box's built-ins that act on the main window, the current screen and the logs, on a
' client of their own: the screens and windows the other bars tests leave open would stand in their way.
Public Class BarsCommandTests
    Implements IClassFixture(Of SignedOnClient)

    Private ReadOnly m_Session As ClientSession

    Public Sub New(ByVal client As SignedOnClient)
        m_Session = client.Session
    End Sub

    Private Const Screen As String = "mdiMain.CrntClientForServerProcess.DraderexFormPropertyExtention.Form"

    ''' <summary>The sample screen of AR.CUSTMNT from the command box (opened, or brought forward) as the current one.</summary>
    Private Sub OpenScreen()
        m_Session.TypeCommand("ar.custmnt")
        ClientSession.WaitFor(Function() m_Session.Query(Screen & ".Text").StartsWith("AR.CUSTMNT") AndAlso m_Session.Query("mdiMain.ActiveMdiChild.Text") = "AR.CUSTMNT", "the screen to be the current one")
    End Sub

    <Fact>
    Public Sub FullScreenCommandsToggleTheMainWindowAndTheScreen()
        ' MEMAX: the main window without its border over the whole screen, and back.
        Dim bounds = m_Session.Query("mdiMain.Bounds")
        m_Session.TypeCommand("MEMAX")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.FormBorderStyle") = "None", "the main window to go full screen")
        Assert.Equal("True", m_Session.Query("mdiMain.tsbFullScreen.Checked"))
        m_Session.TypeCommand("MEMAX")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.FormBorderStyle") = "Sizable", "the main window to come back")
        Assert.Equal(bounds, m_Session.Query("mdiMain.Bounds"))

        ' AUTOFULLSCREEN: the active screen leaves its tab for the whole screen, and goes back.
        OpenScreen()
        Dim floating = Function() m_Session.Query("mdiMain.TabView.FloatDocuments.Count")
        Assert.Equal("0", floating())
        m_Session.TypeCommand("AUTOFULLSCREEN")
        Try
            ClientSession.WaitFor(Function() floating() = "1", "the screen to go full screen")
            Assert.Equal("None", m_Session.Query("mdiMain.TabView.FloatDocuments(0).Form.FormBorderStyle"))
        Finally
            m_Session.TypeCommand("AUTOFULLSCREEN")
        End Try
        ClientSession.WaitFor(Function() floating() = "0", "the screen to go back into its tab")
        Assert.False(m_Session.FormOpen("GarreFenFrm"))
    End Sub

    <Fact>
    Public Sub ScreenCommandsLockTheFieldsShowTheFormInfoAndBrowse()
        OpenScreen()
        ' The first field of the sample screen's panel is the customer number.
        Dim customerNumber = Screen & ".PanelCtl.Controls(1)"
        Assert.Equal("CUSTNO", m_Session.Query(customerNumber & ".Name"))
        m_Session.TypeCommand("LOCKSCREEN")
        ClientSession.WaitFor(Function() m_Session.Query(customerNumber & ".Enabled") = "False", "the fields to lock")
        Assert.Equal("True", m_Session.Query("mdiMain.CrntClientForServerProcess.DraderexFormPropertyExtention.ScreenIsLocked"))
        m_Session.TypeCommand("UNLOCKSCREEN")
        ClientSession.WaitFor(Function() m_Session.Query(customerNumber & ".Enabled") = "True", "the fields to unlock")

        ' FORMINFO lists the screen's buffer fields, or all its panel's controls.
        m_Session.TypeCommand("FORMINFO")
        m_Session.WaitForForm("FormInfo")
        Assert.Equal("AR.CUSTMNT; CUSTINQ; CUSTSCRN", m_Session.Query("FormInfo.Text"))
        Dim first = CInt(m_Session.Query("FormInfo.grd.Rows.Count")) - 1
        m_Session.Probe("set FormInfo.CheckBufferCtlsOnly.Checked " & (m_Session.Query("FormInfo.CheckBufferCtlsOnly.Checked") = "False"))
        Dim second = CInt(m_Session.Query("FormInfo.grd.Rows.Count")) - 1
        Assert.Equal(CInt(m_Session.Query(Screen & ".PanelCtl.Controls.Count")), Math.Max(first, second))
        Assert.InRange(Math.Min(first, second), 1, Math.Max(first, second) - 1)
        m_Session.Probe("call FormInfo.Close")

        ' BROWSE answers the screen's server with BrowseRet (no file).
        m_Session.TypeCommand("BROWSE")
        ClientSession.WaitFor(Function() m_Session.ServerLogged("received BrowseRet||"), "the BrowseRet")
        Assert.False(m_Session.FormOpen("GarreFenFrm"))
    End Sub

    <Fact>
    Public Sub SendLogsCopiesTheLogsOfTheLastDaysIntoUnSentLogs()
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        Dim unsent = Path.Combine(bin, "UnSentLogs")
        Dim current = Path.GetFileName(m_Session.Probe("log").Replace("\"c, "/"c))
        Dim old = Path.Combine(bin, "BarsTestsOld.log")
        File.WriteAllText(old, "a session log of three days ago")
        File.SetLastWriteTime(old, Date.Now.AddDays(-3))
        File.Delete(Path.Combine(unsent, current))
        File.Delete(Path.Combine(unsent, "BarsTestsOld.log"))
        Try
            m_Session.TypeCommand("SENDLOGS")
            m_Session.CloseCommandMessage("Log files sent")
            Assert.True(File.Exists(Path.Combine(unsent, current)))
            Assert.False(File.Exists(Path.Combine(unsent, "BarsTestsOld.log")))
            ' With the days to go back.
            m_Session.TypeCommand("SENDLOGS 5")
            m_Session.CloseCommandMessage("Log files sent")
            Assert.True(File.Exists(Path.Combine(unsent, "BarsTestsOld.log")))
        Finally
            File.Delete(old)
            File.Delete(Path.Combine(unsent, "BarsTestsOld.log"))
        End Try
    End Sub

    <Fact>
    Public Sub ShowSessionLogCommandOpensExplorer()
        m_Session.TypeCommand("SHOWSL")
        ' No session folder of this user is on the server's drive here, so Explorer opens on its own.
        Dim explorer As Integer = 0
        ClientSession.WaitFor(Function()
                                  explorer = ExplorerOfTheClient()
                                  Return explorer <> 0
                              End Function, "Explorer to start")
        Process.GetProcessById(explorer).Kill()
        Assert.False(m_Session.FormOpen("GarreFenFrm"))
        Assert.DoesNotContain("Client Error in mdiMain:StatusBarMdiMain1:Command", m_Session.ClientLog())
    End Sub

    <Fact>
    Public Sub DebugCommandsListTheWindowsAndShutTheScreen()
        OpenScreen()
        m_Session.TypeCommand("FINDFORMS")
        m_Session.WaitForForm("MessageBoxForm")
        Assert.Contains("MDI Child=AR.CUSTMNT", m_Session.Query("MessageBoxForm.msgbox_text"))
        m_Session.CloseCommandMessage("MdiChildren Info")
        ' As DEBUGHELP spells it; the command box hands it on in upper case.
        m_Session.TypeCommand("KILLClientForServerProcess")
        ClientSession.WaitFor(Function() Not m_Session.FormOpen("draderexFormBase") AndAlso m_Session.ServerLogged("received ExitRet"), "the screen to shut down")
    End Sub

    ''' <summary>The id of an Explorer.EXE started by a client this test process started, or 0.</summary>
    Private Shared Function ExplorerOfTheClient() As Integer
        Dim parentOf = Function(pid As String) File.ReadAllText("/proc/" & pid & "/stat").Split(")"c).Last().Trim().Split(" "c)(1)
        Dim self = CStr(Process.GetCurrentProcess().Id)
        For Each folder In Directory.GetDirectories("/proc")
            Dim pid = Path.GetFileName(folder)
            Try
                If pid.All(AddressOf Char.IsDigit) AndAlso File.ReadAllText(folder & "/cmdline").Contains("Explorer.EXE") AndAlso parentOf(parentOf(pid)) = self Then Return CInt(pid)
            Catch ex As IOException
                ' Ended meanwhile.
            End Try
        Next
        Return 0
    End Function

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
            ' The item window's answer is in the list once its dialog has returned (a click sent
            ' sooner may run before the list takes it).
            ClientSession.WaitFor(Function() s.Query("ToolBarMaint.ListView1.Items(" & before & ").Text").Trim() = "Aging", "the new row")
            ' The new last row moves up one, before the last of the earlier buttons.
            s.Click("ToolBarMaint.cmdUp")
            ClientSession.WaitFor(Function() s.Query("ToolBarMaint.ListView1.Items(" & (before - 1) & ").Text").Trim() = "Aging", "the row to move up")
            s.Click("ToolBarMaint.cmdOk")
            ClientSession.WaitFor(Function() s.Query("mdiMain.tsUserDefined.Items.Count") = CStr(before + 1), "the new button")
            Dim button = "mdiMain.tsUserDefined.Items(" & (before - 1) & ")"
            Assert.Equal("Aging", s.Query(button & ".Text"))
            s.Click(button)
            ClientSession.WaitFor(Function() s.Query("mdiMain.ActiveMdiChild.Text") = "AR.AGING", "the button's screen")

            ' An icon from amsicons.dll, the third, in place of the text.
            s.Click("mdiMain.tsmiOptionsMaintainUserDefinedToolbar")
            s.WaitForForm("ToolBarMaint")
            s.Probe("set ToolBarMaint.ListView1.Items(" & (before - 1) & ").Selected True")
            s.Click("ToolBarMaint.cmdChange")
            s.WaitForForm("ToolbarMaintOfOneItem")
            s.Click("ToolbarMaintOfOneItem.rbIcon")
            s.WaitForForm("IconViewer")
            s.Probe("set IconViewer.lvIcons.Items(2).Selected True")
            s.Click("IconViewer.cmdSelect")
            ClientSession.WaitFor(Function() Not s.FormOpen("IconViewer"), "the icon viewer to close")
            ' OK is enabled once the choice of the icon has come back.
            ClientSession.WaitFor(Function() s.Query("ToolbarMaintOfOneItem.cmdOk.Enabled") = "True", "the icon to be taken")
            s.Click("ToolbarMaintOfOneItem.cmdOk")
            ClientSession.WaitFor(Function() s.Query("ToolBarMaint.ListView1.Items(" & (before - 1) & ").ImageIndex") = "2", "the row's icon")
            s.Click("ToolBarMaint.cmdOk")
            ClientSession.WaitFor(Function() s.Query(button & ".ImageIndex") = "2", "the button's icon")
            ' The toolbar is saved once the dialog's loop has ended; BYE typed sooner may end the program first.
            ClientSession.WaitFor(Function() Not s.FormOpen("ToolBarMaint"), "the toolbar to be saved")

            ' BYE ends the program.
            s.TypeCommand("BYE")
            Assert.True(s.ClientEnded(30000))

            s.StartClient(ClientSession.SignOnArguments())
            s.WaitSignedOn()
            Assert.Equal(CStr(before + 1), s.Query("mdiMain.tsUserDefined.Items.Count"))
            Assert.Equal("2", s.Query(button & ".ImageIndex"))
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
            ClientSession.WaitFor(Function() Not s.FormOpen("ToolBarMaint"), "the toolbar to be saved")
            Assert.DoesNotContain("Client Error", s.ClientLog())
        End Using
    End Sub

    <Fact>
    Public Sub RestrictedMenuRunsAnotherInstanceOfAnOptionOnIt()
        Using s As New ClientSession("RestrictToMenu=Y")
            s.SignOn()
            ' "+" asks for another instance; the option is on the user's menu, so it is allowed.
            s.TypeCommand("+ar.custmnt")
            ClientSession.WaitFor(Function() s.ServerLogged("menu option AR.CUSTMNT starts"), "the request for AR.CUSTMNT")
        End Using
    End Sub

    <Fact>
    Public Sub OffCommandEndsTheSessionHelloOffersToConnectAndExitEnds()
        Using s As New ClientSession()
            s.SignOn()
            s.TypeCommand("OFF")
            ClientSession.WaitFor(Function() s.ServerLogged("received ExitRet"), "the session to end")
            s.WaitForForm("Connect")
            Assert.Equal("False", s.Query("mdiMain.UserSignedIn"))
            Assert.Equal("0", s.Query("mdiMain.tvMenu.Nodes.Count"))
            s.Click("Connect.cmdCancel")
            ClientSession.WaitFor(Function() Not s.FormOpen("Connect"), "the connection dialog to close")
            s.TypeCommand("HELLO")
            s.WaitForForm("Connect")
            s.Click("Connect.cmdCancel")
            ClientSession.WaitFor(Function() Not s.FormOpen("Connect"), "the connection dialog to close")
            Assert.DoesNotContain("Client Error", s.ClientLog())
            s.TypeCommand("EXIT")
            Assert.True(s.ClientEnded(30000))
        End Using
    End Sub

End Class

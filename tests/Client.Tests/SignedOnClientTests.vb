' The client started with key=value arguments and signed on, one for each test class that
' takes it as its fixture, then used as a user would:
' the main window (its menu tree), the menu search, lock and unlock, About, the server's
' keep-alive and status requests, and an error from the server. One client serves these tests.
Public NotInheritable Class SignedOnClient
    Implements IDisposable

    Public ReadOnly Session As New ClientSession()

    Public Sub New()
        Session.SignOn()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Session.Dispose()
    End Sub

End Class

Public Class SignedOnClientTests
    Implements IClassFixture(Of SignedOnClient)

    Private ReadOnly m_Session As ClientSession

    Public Sub New(ByVal client As SignedOnClient)
        m_Session = client.Session
    End Sub

    <Fact>
    Public Sub MainWindowShowsTheMenuTreeToolbarAndStatusBar()
        Dim tree = m_Session.Probe("nodes mdiMain.tvMenu")
        ' Menu.csv: level, description, menu option (a line each).
        For Each row In File.ReadAllLines(Path.Combine(m_Session.DataFolder, "Menu.csv")).Where(Function(l) l.Contains(",")).Select(Function(l) l.Split(","c))
            Dim depth = New String("/"c, CInt(row(0)) - 1)
            Assert.Contains(tree.Split(New String() {" | "}, StringSplitOptions.None), Function(node) node.StartsWith(depth) AndAlso Not node.StartsWith(depth & "/") AndAlso node.EndsWith(row(1)))
        Next
        Assert.Equal("True", m_Session.Query("mdiMain.tsMain.Visible"))
        Assert.NotEqual("0", m_Session.Query("mdiMain.tsMain.Items.Count"))
        Assert.Equal(ClientSession.Company, m_Session.Query("mdiMain.StatusBarMdiMain1.AmsCompany"))
        Assert.Equal(ClientSession.User, m_Session.Query("mdiMain.StatusBarMdiMain1.AmsUser"))
        Assert.Equal("mdiMain:" & ClientSession.Company, m_Session.Forms())
        Assert.True(m_Session.ServerLogged("is ready"))
    End Sub

    <Fact>
    Public Sub MenuTreeSearchFindsAnOption()
        m_Session.Probe("key mdiMain Control+H")
        m_Session.SetText("mdiMain.txtTreeViewSearch", "invoice")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.mStrTreeViewNodeFoundMenuOpt") = "AR.INVENT", "the search to find AR.INVENT")
        Assert.Equal("1", m_Session.Query("mdiMain.mNumTreeViewNodesFound"))
        m_Session.SetText("mdiMain.txtTreeViewSearch", "")
    End Sub

    <Fact>
    Public Sub LockedSessionUnlocksOnlyWithThePassword()
        m_Session.Click("mdiMain.tsmiOptionsLockSession")
        m_Session.WaitForForm("SessionTimeOut")
        m_Session.Click("SessionTimeOut.cmdResume")
        m_Session.WaitForForm("Password")
        m_Session.SetText("Password.txtPassword", "wrong")
        m_Session.Click("Password.cmdOk")
        Thread.Sleep(1000)
        Assert.Equal("True", m_Session.Query("mdiMain.mSessionLocked"))
        m_Session.WaitForForm("Password")
        m_Session.SetText("Password.txtPassword", ClientSession.Password)
        m_Session.Click("Password.cmdOk")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.mSessionLocked") = "False", "the session to unlock")
        Assert.Equal("NotLocked", m_Session.Query("mdiMain.SessionLockState"))
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramAndItsVersion()
        m_Session.Click("mdiMain.tsmiHelpAbout")
        m_Session.WaitForForm("About")
        Dim version = Reflection.AssemblyName.GetAssemblyName(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZalsaVio.exe")).Version
        Assert.Equal("Version " & version.ToString(), m_Session.Query("About.VersionInfo"))
        Assert.Equal("ZalsaVio", m_Session.Query("About.ApplicationInfo"))
        m_Session.Click("About.cmdOK")
        ClientSession.WaitFor(Function() Not m_Session.FormOpen("About"), "About to close")
    End Sub

    <Fact>
    Public Sub KeepAliveAndStatusRequestsAreAnswered()
        m_Session.ServerCommand("keepalive")
        m_Session.ServerCommand("status")
        ClientSession.WaitFor(Function() m_Session.ServerLogged("received KEEPALIVERET") AndAlso m_Session.ServerLogged("received StatusRet"), "the client's answers")
    End Sub

    <Fact>
    Public Sub ServerErrorShowsTheErrorDialogAndIsLogged()
        m_Session.ServerCommand("error BOGUS The nightly job could not finish")
        m_Session.WaitForForm("GarreFenFrm")
        Assert.Contains("Unknown Error", m_Session.Query("GarreFenFrm.txtErrMsg.Text"))
        ClientSession.WaitFor(Function() m_Session.ClientLog().Contains("The nightly job could not finish"), "the error in the client's log")
        ' Close & Send writes the error's log into UnSentLogs (at most ten wait there) and tells the server.
        Dim unsent = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UnSentLogs")
        If Directory.Exists(unsent) Then Directory.Delete(unsent, True)
        m_Session.Click("GarreFenFrm.cmdCloseAndSend")
        ClientSession.WaitFor(Function() Not m_Session.FormOpen("GarreFenFrm"), "the error dialog to close")
        ClientSession.WaitFor(Function() m_Session.ServerLogged("received GetError"), "the server to be told")
        Assert.Contains("The nightly job could not finish", File.ReadAllText(Directory.GetFiles(unsent, "*.log").Single()))
    End Sub

End Class

' Starting the client and its sessions with the server (an option's run, the
' auto log-off), each with a server and a client of its own.
Public Class SessionTests

    <Fact>
    Public Sub MissingPasswordBringsTheLoginDialog()
        Using s As New ClientSession()
            s.StartClient(ClientSession.SignOnArguments(pw:=""))
            s.WaitForForm("Login")
            Assert.Equal(ClientSession.Company, s.Query("Login.txtCompany.Text"))
            Assert.Equal(ClientSession.User, s.Query("Login.txtName.Text"))
            s.SetText("Login.txtPassword", ClientSession.Password)
            s.Click("Login.CmdLogin")
            s.WaitSignedOn()
        End Using
    End Sub

    <Fact>
    Public Sub LoginWaitsForTheNewPasswordWhileItIsChanged()
        Using s As New ClientSession()
            s.StartClient(ClientSession.SignOnArguments(pw:=""))
            s.WaitForForm("Login")
            s.SetText("Login.txtPassword", ClientSession.Password)
            s.Click("Login.cmdChangePW")
            ClientSession.WaitFor(Function() s.Query("Login.CmdLogin.Enabled") = "False", "Login to wait for the new password")
            ' Cancelling the change gives it back.
            s.Click("Login.cmdChangePW")
            ClientSession.WaitFor(Function() s.Query("Login.CmdLogin.Enabled") = "True", "Login to be enabled again")
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedWithTheServersMessage()
        Using s As New ClientSession()
            s.StartClient(ClientSession.SignOnArguments(pw:="wrong1"))
            s.WaitForForm("DraderexMessage")
            Assert.Equal("Invalid user ID or password.", s.Query("DraderexMessage.lblMessage.Text"))
            Assert.Equal("False", s.Query("mdiMain.UserSignedIn"))
            s.Click("DraderexMessage.Button1")
            ' The sign-on is tried again: the Login dialog asks for the password.
            s.WaitForForm("Login")
            Assert.Equal("", s.Query("Login.txtPassword.Text"))
        End Using
    End Sub

    <Fact>
    Public Sub ExpiredPasswordIsChangedAtSignOn()
        Using s As New ClientSession()
            s.ServerCommand("expire " & ClientSession.Company & " " & ClientSession.User)
            s.StartClient(ClientSession.SignOnArguments())
            s.WaitForForm("Login")
            Assert.Equal("True", s.Query("Login.txtNewPW.Visible"))
            s.SetText("Login.txtNewPW", "admin22")
            s.SetText("Login.txtRetypePW", "admin22")
            s.Click("Login.CmdLogin")
            s.WaitSignedOn()
            Assert.Contains(ClientSession.Company & "," & ClientSession.User & ",admin22", File.ReadAllLines(Path.Combine(s.DataFolder, "users.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub SecondSignOnEndsThePriorSessionWhenTheUserAgrees()
        Using s As New ClientSession()
            s.SignOn()
            s.StartClient(ClientSession.SignOnArguments())
            s.WaitForForm("MessageBoxForm")
            Assert.Contains("Already Signed In!", s.Forms())
            s.AnswerMessageBox(0)
            s.WaitSignedOn()
            ClientSession.WaitFor(Function() s.ServerLogged("is abandoned"), "the prior session to be abandoned")
        End Using
    End Sub

    ''' <summary>Connections > Manage, Add New Connection, and this server, company and user filled in.</summary>
    Private Shared Sub AddConnection(ByVal s As ClientSession)
        s.Click("mdiMain.tsmiConnectionsManage")
        s.WaitForForm("Connect")
        s.Click("Connect.cmdAddNew")
        s.WaitForForm("ConnectOptions")
        s.SetText("ConnectOptions.txtIPAddress", ClientSession.Address)
        s.SetText("ConnectOptions.txtCompany", ClientSession.Company)
        s.SetText("ConnectOptions.txtUserID", ClientSession.User)
    End Sub

    <Fact>
    Public Sub ConnectionManagerProfileReconnectsAndStartsTheClient()
        Dim profile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users", "Default.DraderexCNF")
        File.Delete(profile)
        Using s As New ClientSession()
            s.SignOn()
            AddConnection(s)
            s.Click("ConnectOptions.cmdSaveAsDefault")
            ClientSession.WaitFor(Function() File.Exists(profile) AndAlso Not s.FormOpen("ConnectOptions"), "the profile to be saved")
            s.Click("Connect.cmdOK")
            ClientSession.WaitFor(Function() Not s.FormOpen("Connect"), "the connection manager to close")

            ' Disconnect, then connect again from the profile; it keeps no password.
            s.Click("mdiMain.tsmiConnectionsDisconnect")
            s.AnswerMessageBox(0)
            ClientSession.WaitFor(Function() s.ServerLogged("received ExitRet"), "the session to end")
            s.WaitForForm("Connect")
            Assert.Equal("False", s.Query("mdiMain.UserSignedIn"))
            Assert.Equal("Default", s.Query("Connect.cboConnections.Text"))
            s.Click("Connect.cmdOK")
            s.WaitForForm("Login")
            s.SetText("Login.txtPassword", ClientSession.Password)
            s.Click("Login.CmdLogin")
            s.WaitSignedOn()
            Assert.Equal(2, s.ServerLogCount("signed on to company"))
            s.Click("mdiMain.tsmiFileExit")
            Assert.True(s.ClientEnded(30000))

            ' The profile as the program's argument.
            s.StartClient(profile)
            s.WaitForForm("Login")
            Assert.Equal(ClientSession.Address, s.Query("Login.txtIPAddress.Text"))
            s.SetText("Login.txtPassword", ClientSession.Password)
            s.Click("Login.CmdLogin")
            s.WaitSignedOn()
        End Using
        File.Delete(profile)
    End Sub

    <Fact>
    Public Sub ConnectionManagerKeepsTheProfilesPasswordWhenItIsSavedAgain()
        Dim profile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users", "Default.DraderexCNF")
        ' A profile that keeps its password (NPP: no prompt), admin1 as the file holds it: encrypted,
        ' with characters over 127.
        Dim stored = "PW=$d" & ChrW(168) & ChrW(205) & "S" & ChrW(241)
        Using w As New BinaryWriter(File.Create(profile))
            For Each entry In {"IP=" & ClientSession.Address, "Port=50001", "Company=" & ClientSession.Company, "UserID=" & ClientSession.User, stored, "NPP="}
                w.Write(entry)
            Next
        End Using
        Try
            Using s As New ClientSession()
                s.SignOn()
                s.Click("mdiMain.tsmiConnectionsManage")
                s.WaitForForm("Connect")
                s.Click("Connect.cmdEdit")
                s.WaitForForm("ConnectOptions")
                Assert.Equal("admin1", s.Query("ConnectOptions.txtPassword.Text"))
                s.Click("ConnectOptions.cmdSave")
                ClientSession.WaitFor(Function() Not s.FormOpen("ConnectOptions"), "the profile to be saved")
                Assert.False(s.FormOpen("GarreFenFrm"), "An error dialog is open.")
            End Using
            Dim saved As New List(Of String)
            Using r As New BinaryReader(File.OpenRead(profile))
                While r.PeekChar() <> -1
                    saved.Add(r.ReadString())
                End While
            End Using
            Assert.Contains(stored, saved)
        Finally
            File.Delete(profile)
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionManagerAsksForAnotherNameWhenTheUserWillNotReplaceAProfile()
        Dim profile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users", "Plant.DraderexCNF")
        Try
            Using s As New ClientSession()
                Using w As New BinaryWriter(File.Create(profile))
                    For Each entry In {"IP=" & ClientSession.Address, "Port=50001", "Company=PLANT", "UserID=" & ClientSession.User, "PW="}
                        w.Write(entry)
                    Next
                End Using
                Dim before = File.ReadAllBytes(profile)
                s.SignOn()
                AddConnection(s)
                s.Click("ConnectOptions.cmdSaveAs")
                ' Save As: the existing name, and No to replacing it.
                ClientSession.WaitFor(Function() s.Forms().Contains("Form:Save As"), "the name prompt")
                s.SetText("Form.Controls(0)", "Plant")
                s.Click("Form.AcceptButton")
                s.AnswerMessageBox(1)
                ClientSession.WaitFor(Function() s.Forms().Contains("Form:Save As") OrElse Not s.FormOpen("ConnectOptions"), "the name prompt again")
                Assert.Equal(before, File.ReadAllBytes(profile))
                Assert.True(s.FormOpen("ConnectOptions"), "The dialog closed.")
            End Using
        Finally
            File.Delete(profile)
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionManagerCreatesADesktopIconForTheProfile()
        Dim profile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users", "Default.DraderexCNF")
        Dim icon = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "Default.lnk")
        File.Delete(icon)
        Try
            Using s As New ClientSession()
                s.SignOn()
                AddConnection(s)
                s.Probe("set ConnectOptions.chkCreateIcon.Checked True")
                s.Click("ConnectOptions.cmdSaveAsDefault")
                ClientSession.WaitFor(Function() Not s.FormOpen("ConnectOptions") OrElse s.FormOpen("GarreFenFrm"), "the profile to be saved")
                Assert.False(s.FormOpen("GarreFenFrm"), "An error dialog is open.")
                Assert.True(File.Exists(profile))
                ' A shell link whose target is the profile.
                Dim link = File.ReadAllBytes(icon)
                Assert.Equal(&H4C, link(0))
                Assert.Contains("\Users\Default.DraderexCNF" & vbNullChar, Text.Encoding.Default.GetString(link))
            End Using
        Finally
            File.Delete(icon)
            File.Delete(profile)
        End Try
    End Sub

    <Fact>
    Public Sub MenuTreeOptionRunsOnDoubleClick()
        Using s As New ClientSession()
            s.SignOn()
            s.Probe("open mdiMain.tvMenu Invoice Entry")

            ClientSession.WaitFor(Function() s.ServerLogged("menu option AR.INVENT starts"), "the option's request to the server")
            ' The server starts the option's screen module; its screen opens in the window.
            s.WaitForForm("draderexFormBase")
        End Using
    End Sub

    <Fact>
    Public Sub DroppedTunnelIsReconnected()
        Using s As New ClientSession()
            s.SignOn()
            s.ServerCommand("drop")
            ClientSession.WaitFor(Function() s.ServerLogged("Reconnect, session"), "the client to reconnect")
            ClientSession.WaitFor(Function() s.Query("mdiMain.ReEnableControlsWhenConnectionComesBack") = "False", "the window to be usable again")
            Assert.Equal("True", s.Query("mdiMain.UserSignedIn"))
            ' The session goes on over the new connection.
            s.ServerCommand("status")
            ClientSession.WaitFor(Function() s.ServerLogged("received StatusRet"), "the client's status")
        End Using
    End Sub

    <Fact>
    Public Sub FileExitSendsExitRetAndEndsTheProgram()
        Using s As New ClientSession()
            s.SignOn()
            s.Click("mdiMain.tsmiFileExit")
            Assert.True(s.ClientEnded(30000))
            Assert.True(s.ServerLogged("received ExitRet"))
            Assert.True(s.ServerLogged("received SignoffRet"))
        End Using
    End Sub

    <Fact>
    Public Sub ForcedUpdateIsHandedOverToTheLauncherUnlessBlocked()
        Dim updates = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Updates")
        Dim launcher = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Draderex.exe")
        Dim installed = File.GetLastWriteTime(launcher)
        Try
            Using s As New ClientSession("UpdateAvailable=Y")
                ' Updates\BlockUpdate: the server's update is not offered.
                File.WriteAllText(Path.Combine(updates, "BlockUpdate"), "")
                s.SignOn()
                s.Click("mdiMain.tsmiFileExit")
                Assert.True(s.ClientEnded(30000))
                File.Delete(Path.Combine(updates, "BlockUpdate"))

                ' A newer launcher waits; ForceUpdate.txt names a build above this one: NOW only.
                File.Copy(launcher, Path.Combine(updates, "Draderex.exe"))
                ' (A copy keeps the time in whole seconds here.)
                Dim newer = installed.AddTicks(-(installed.Ticks Mod TimeSpan.TicksPerSecond)).AddMinutes(1)
                File.SetLastWriteTime(Path.Combine(updates, "Draderex.exe"), newer)
                File.WriteAllText(Path.Combine(updates, "ForceUpdate.txt"), "999" & vbCrLf)
                s.StartClient(ClientSession.SignOnArguments())
                s.WaitForForm("DraderexMessage")
                Assert.Equal("False", s.Query("DraderexMessage.Button2.Enabled"))
                s.Click("DraderexMessage.Button1")
                Assert.True(s.ClientEnded(30000))
                Assert.Equal(newer, File.GetLastWriteTime(launcher))
            End Using
        Finally
            For Each name In {"BlockUpdate", "ForceUpdate.txt", "Draderex.exe"}
                File.Delete(Path.Combine(updates, name))
            Next
            File.SetLastWriteTime(launcher, installed)
        End Try
    End Sub

    <Fact>
    Public Sub ServerShutdownEndsTheSession()
        Using s As New ClientSession()
            s.SignOn()
            s.ServerCommand("shutdown")
            s.WaitForForm("DraderexMessage")
            Assert.Contains("server has shut down", s.Query("DraderexMessage.lblMessage.Text"))
            Assert.Equal("False", s.Query("mdiMain.UserSignedIn"))
            Assert.True(s.ServerLogged("received ExitRet"))
        End Using
    End Sub

    <Fact>
    Public Sub InactiveSessionLocksWarnsOfTheAutoLogoffEndsAtItAndFileExitThenEndsTheProgram()
        Using s As New ClientSession()
            s.SignOn()
            ' Locked after 3 seconds without input; the log-off, at 70, is counted down for 60 seconds.
            s.TypeCommand("SESSIONTIMEOUT 3 70")
            s.WaitForForm("SessionTimeOut")
            Assert.Contains("was locked for security reasons", s.Query("SessionTimeOut.Label1.Text"))
            ClientSession.WaitFor(Function() s.Query("SessionTimeOut.Label1.Text").Contains("your session will disconnect in"), "the log-off warning")
            ClientSession.WaitFor(Function() s.FormOpen("Connect"), "the log-off", 90000)
            Assert.True(s.ServerLogged("received ExitRet"))
            Assert.Equal("False", s.Query("mdiMain.UserSignedIn"))
            Assert.DoesNotContain("Client Error", s.ClientLog())
            s.Click("Connect.cmdCancel")
            ClientSession.WaitFor(Function() Not s.FormOpen("Connect"), "the connection manager to close")
            s.Click("mdiMain.tsmiFileExit")
            Assert.True(s.ClientEnded(30000))
        End Using
    End Sub

End Class

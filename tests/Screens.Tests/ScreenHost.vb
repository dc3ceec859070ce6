Imports IMainInterface

' Test fixture: plays the client's main window (028 mdiMain) for one menu option. It runs the
' server stand-in bin/DraderexServer.exe on the sample data folder (PostgreSQL running, as the
' README starts it), opens the tunnel, and, as mdiMain does on STARTMENUOPT, makes an MDI parent
' (a DalreLix form) and New ClientForServerProcess(...) on the sample screen's port, with the
' delegates and the type-ahead hook mdiMain gives it. Stops the server by its process id.
Friend NotInheritable Class ScreenHost
    Implements IDisposable

    Public Const ScreenPort As Integer = 50020

    Private ReadOnly m_Server As ServerProcess

    Public ReadOnly Tunnel As TunnelManager
    Public ReadOnly MenuChannel As ClientChannelManager
    Public ReadOnly MainWindow As DalreLix.DalreLix
    Public ReadOnly Session As ClientForServerProcess
    Public ReadOnly TypeAhead As KeyBoardHook
    ''' <summary>Set when the session asks the host to shut it down (EXIT, a dropped channel).</summary>
    Public ShutDownAsked As Boolean

    Public Sub New()
        Dim binFolder = AppDomain.CurrentDomain.BaseDirectory
        Directory.SetCurrentDirectory(binFolder)
        GarreFenDlg.StartErrorLogging()
        m_Server = New ServerProcess(Path.GetFullPath(Path.Combine(binFolder, "..", "stubs", "DraderexServer", "SampleData")), False)

        ' What mdiMain is before any option runs: the MDI parent, the fonts, the shared main window
        ' of the child forms and the full-screen, float and dock callbacks it gives them.
        MainWindow = New DalreLix.DalreLix With {.IsMdiContainer = True, .Text = "Main", .Size = New Size(1000, 760)}
        MainWindow.Show()
        cUtils.MdiMainForm = MainWindow
        TelvaRenMDIChildForm.MdiMainForm = MainWindow
        If Common.FontInfoList.Count = 0 Then Common.BuildFonts()
        Using g As Graphics = MainWindow.CreateGraphics()
            cUtils.DpiScaleUpFactor = g.DpiX / 96.0F
            cUtils.DpiScaleDownFactor = 96.0F / g.DpiX
        End Using
        TelvaRenMDIChildForm.mFullScreenTheForm = AddressOf FullScreen
        TelvaRenMDIChildForm.mUnFullScreenTheForm = AddressOf UnFullScreen
        TelvaRenMDIChildForm.mFloatTelvaRenMDIChildForm = Sub(f) f.MdiParent = Nothing
        TelvaRenMDIChildForm.mDockFloatingForm = Sub(f) f.MdiParent = MainWindow
        TelvaRenMDIChildForm.mToggleMdiParentFullScreen = Sub() MainWindow.WindowState = FormWindowState.Maximized

        Tunnel = New TunnelManager()
        Tunnel.BeginConnectToServer("127.0.0.1", 50100)
        If Not Pump(Function() Tunnel.TunnelConnectionState = TunnelManager.ConnectionState.Connected, 20000) Then
            Throw New TimeoutException("The tunnel did not connect: " & Tunnel.LastErrorMessage)
        End If

        ' The menu processor's channel, and the sign-on of the sample user (mdiMain SendSignOnRetToServer).
        MenuChannel = Tunnel.CreateAuthenticationChannel(50001)
        MenuChannel.ChannelMessageType = ClientChannelManager.MessageType.TwoByteLengthIncudesItsOwnLenth
        MenuChannel.ConnectToRemoteHost()
        If Not Pump(Function() HasLine("SIGNON sent")) Then Throw New TimeoutException("No SIGNON: " & ServerLog())
        Dim signOn = {"SignonRet", "ADMIN", "admin1", "DEMO", "001122AABBCC", Path.GetTempPath(), Path.GetTempPath(), "", "N", "", "", "unknown"}
        MenuChannel.SendBytesToChannel(New ByteConvOut().ProcessBytes(String.Join(Chr(255), signOn), "N"))
        If Not Pump(Function() HasLine("signed on")) Then Throw New TimeoutException("No sign-on: " & ServerLog())

        ' After LOADMENU: the company database through the tunnel, the grid layouts' cache, the user.
        cUtils.Connection = New Connection With {.UserID = "ADMIN"}
        cUtils.AcntDB = New DataPervasive(Nothing, "V1DEMO", "draderex", "draderex", 1583, Tunnel)
        modGridSettingsManager.Init()

        TypeAhead = New KeyBoardHook()
        Dim env As New cEnvironment
        Session = New ClientForServerProcess(MainWindow, ScreenPort, Tunnel, New MileVan.AgentProxyServer, Nothing, env, New VersionInterfaces)
        If Session.MainForm Is Nothing Then Pump(Function() False, 1000)
        If Session.MainForm Is Nothing Then Throw New InvalidOperationException("The session did not start: " & String.Join(Environment.NewLine, ErrorDialogs()))
        With Session
            .TypeAhead = TypeAhead
            .ShutDown = Sub(menuOpt, fromServer, port) ShutDownAsked = True
            .Parent = MainWindow
            .MenuOption = "SY.SAMPLE"
            .MenuOptFinishedLoading = Sub(process) Return
            .Password = Sub(params) Return
            .ToggleAutoFullScreen = Sub() Return
            .Environ = env
        End With
    End Sub

    Private Sub FullScreen(ByVal form As TelvaRenMDIChildForm)
        form.BoundsBeforeFullScreen = form.Bounds
        form.MdiParent = Nothing
        form.FormBorderStyle = FormBorderStyle.None
        form.Bounds = Screen.PrimaryScreen.Bounds
    End Sub

    Private Sub UnFullScreen(ByVal form As TelvaRenMDIChildForm)
        form.FormBorderStyle = FormBorderStyle.Sizable
        form.Bounds = form.BoundsBeforeFullScreen
    End Sub

    Public Function HasLine(ByVal text As String) As Boolean
        Return m_Server.HasLine(text)
    End Function

    Public Function ServerLog() As String
        Return m_Server.Log()
    End Function

    ''' <summary>Runs the window messages (the session's posted work included) until condition holds.</summary>
    Public Shared Function Pump(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 15000) As Boolean
        Dim watch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(10)
        Loop While watch.ElapsedMilliseconds < milliseconds
        Return condition()
    End Function

    ''' <summary>The screen's buffer control of that name.</summary>
    Public Function Field(ByVal name As String) As iDraderexBufferControl
        Return DirectCast(Session.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(name), iDraderexBufferControl)
    End Function

    Public Function Text(ByVal name As String) As String
        Return DirectCast(Field(name), Control).Text
    End Function

    Public ReadOnly Property Message As String
        Get
            Dim panel = Session.MainForm.PanelCtl
            If panel Is Nothing OrElse panel.MessageLabel Is Nothing Then Return ""
            Return panel.MessageLabel.draderexText
        End Get
    End Property

    Public ReadOnly Property Grid As draderexGrid
        Get
            Return DirectCast(Field("GRID_1"), draderexGrid)
        End Get
    End Property

    ''' <summary>Waits until the server's message line reads (contains) text.</summary>
    Public Sub WaitForMessage(ByVal text As String)
        If Not Pump(Function() Message.Contains(text)) Then
            Throw New TimeoutException("The message line shows """ & Message & """, not """ & text & """. Server log:" & Environment.NewLine & ServerLog())
        End If
    End Sub

    ''' <summary>Types a value into a field as the keyboard does.</summary>
    Public Sub TypeInto(ByVal name As String, ByVal value As String)
        Dim box = DirectCast(Field(name), Control)
        box.Focus()
        box.Text = value
        Pump(Function() False, 100)
    End Sub

    ''' <summary>Clicks a function-key button (FKEY0 is Enter).</summary>
    Public Sub Press(ByVal key As Integer)
        DirectCast(Field("FKEY" & key), draderexButton).PerformClick()
    End Sub

    ''' <summary>The texts of the error dialogs that are open (GarreFenFrm).</summary>
    Public Shared Function ErrorDialogs() As List(Of String)
        Dim found As New List(Of String)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "GarreFenFrm" Then found.Add(AllText(f))
        Next
        Return found
    End Function

    Private Shared Function AllText(ByVal c As Control) As String
        Return c.Text & " | " & String.Join(" | ", c.Controls.Cast(Of Control).Select(Function(child) AllText(child)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Session IsNot Nothing Then Session.Dispose()
            If Tunnel IsNot Nothing Then
                Tunnel.BeginDisconnectFromServer()
                Pump(Function() Tunnel.TunnelConnectionState = TunnelManager.ConnectionState.Disconnected, 8000)
            End If
            If TypeAhead IsNot Nothing Then TypeAhead.ShutDownQueuing()
            If cUtils.AcntDB IsNot Nothing Then cUtils.AcntDB.Dispose()
            cUtils.AcntDB = Nothing
            If MainWindow IsNot Nothing Then MainWindow.Dispose()
        Finally
            m_Server.Dispose()
        End Try
    End Sub

End Class

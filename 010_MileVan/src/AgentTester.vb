''' <summary>
''' The agent's test window (the command bar's AGENTTEST). It plays the server's part on the client
''' machine: it asks the agent, through the client's AgentProxyServer, to connect to it, then sends the
''' typed commands and lists the agent's answers. For commands that take data from the server (PUTFILE,
''' PRINT, PRINTEX) the text of the data box is sent: a line a data message for CRLF, else as one.
''' </summary>
Public Class AgentTester
    Inherits Form

    Private Const REPLY_TIMEOUT As Integer = 60000

    Private ReadOnly mAgentProxyServer As AgentProxyServer
    Private mListener As TcpListener
    Private mConnection As AMSTCPClient

    Friend WithEvents txtCommand As New TextBox
    Friend WithEvents btnSend As New Button
    Friend WithEvents txtData As New TextBox
    Friend WithEvents lstReplies As New ListBox
    Private ReadOnly lblCommand As New Label
    Private ReadOnly lblData As New Label

    Public Sub New(ByVal agentProxyServer As AgentProxyServer)
        mAgentProxyServer = agentProxyServer

        Text = "Agent Tester"
        ClientSize = New Size(560, 420)
        lblCommand.Text = "Command:"
        lblCommand.SetBounds(8, 12, 70, 20)
        txtCommand.SetBounds(80, 8, 390, 24)
        txtCommand.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        btnSend.Text = "Send"
        btnSend.SetBounds(478, 7, 74, 26)
        btnSend.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        btnSend.Enabled = False
        lblData.Text = "Data:"
        lblData.SetBounds(8, 42, 70, 20)
        txtData.Multiline = True
        txtData.ScrollBars = ScrollBars.Vertical
        txtData.SetBounds(80, 40, 472, 90)
        txtData.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        lstReplies.SetBounds(8, 140, 544, 272)
        lstReplies.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        lstReplies.HorizontalScrollbar = True
        Controls.AddRange(New Control() {lblCommand, txtCommand, btnSend, lblData, txtData, lstReplies})
        AcceptButton = btnSend
    End Sub

    ''' <summary>Asks the agent to connect to this window and waits for it in the background.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Try
            mListener = New TcpListener(IPAddress.Loopback, 0)
            mListener.Start()
            Dim intPort As Integer = CType(mListener.LocalEndpoint, IPEndPoint).Port
            Dim request As New AgentMsg(CByte(ProxyServer.AgentCommand.Connect_To), "AgentTester" & ControlChars.NullChar & intPort)
            Try
                mAgentProxyServer.SendAgentCommand(request)
            Finally
                request.Dispose()
            End Try
            AddReply("Waiting for the agent on port " & intPort & "...")
            mListener.BeginAcceptSocket(AddressOf OnAgentConnected, mListener)
        Catch ex As Exception
            AddReply("The agent cannot be reached: " & ex.Message)
        End Try
    End Sub

    Private Sub OnAgentConnected(ByVal ar As IAsyncResult)
        Try
            Dim connection As New AMSTCPClient(mListener.EndAcceptSocket(ar))
            connection.DataAvailableNotification = False
            connection.StartThread("AgentTester connection")
            mConnection = connection
            BeginInvoke(New MethodInvoker(Sub()
                                              btnSend.Enabled = True
                                              AddReply("The agent is connected.")
                                          End Sub))
        Catch ex As ObjectDisposedException
            ' The window was closed first.
        End Try
    End Sub

    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click
        Dim strCommand As String = txtCommand.Text.Trim()
        If strCommand.Length = 0 Then Return
        Dim strData As String = txtData.Text
        btnSend.Enabled = False
        AddReply("> " & strCommand)
        Dim worker As New Thread(Sub() Exchange(strCommand, strData))
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>Sends the command and reads the answers its type calls for (see CommandProcessor).</summary>
    Private Sub Exchange(ByVal strCommand As String, ByVal strData As String)
        Try
            Dim strWords() As String = strCommand.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim enmType As CommandProcessor.Type = CommandProcessor.Type.A
            Try
                Using cmd As Command = CommandFactory.CreateCommand(strWords(0))
                    enmType = cmd.CommandProcessorType
                End Using
            Catch ex As InvalidMnemonicException
                ' The agent answers an unknown mnemonic with an error status.
            End Try
            Send(AgentMsg.MT_COMMAND, strCommand)
            Dim reply As AgentMsg = Receive()
            Select Case enmType
                Case CommandProcessor.Type.C
                    While reply.Type = AgentMsg.MT_DATA
                        reply = Receive()
                    End While
                Case CommandProcessor.Type.D
                    If reply.Type = AgentMsg.MT_STATUS AndAlso reply.GoodStatus Then
                        If Array.IndexOf(strWords, "CRLF") > 0 Then
                            For Each strLine As String In strData.Replace(vbCr, "").Split(CChar(vbLf))
                                Send(AgentMsg.MT_DATA, strLine)
                            Next
                        ElseIf strData.Length > 0 Then
                            Send(AgentMsg.MT_DATA, strData)
                        End If
                        Send(AgentMsg.MT_DATA_END, String.Empty)
                        Receive()
                    End If
            End Select
        Catch ex As Exception
            AddReply("Error: " & ex.Message)
        Finally
            BeginInvoke(New MethodInvoker(Sub() btnSend.Enabled = True))
        End Try
    End Sub

    Private Sub Send(ByVal bytType As Byte, ByVal strText As String)
        Dim msg As AgentMsg
        If strText.Length = 0 Then
            msg = New AgentMsg(bytType)
        Else
            msg = New AgentMsg(bytType, strText)
        End If
        Try
            msg.Write(mConnection, REPLY_TIMEOUT)
        Finally
            msg.Dispose()
        End Try
    End Sub

    Private Function Receive() As AgentMsg
        Dim msg As New AgentMsg
        msg.Read(mConnection, REPLY_TIMEOUT)
        Dim strText As String = String.Empty
        If msg.Length > 1 Then strText = msg.StringData.Replace(ControlChars.NullChar, " | ")
        Select Case msg.Type
            Case AgentMsg.MT_STATUS
                AddReply(If(msg.GoodStatus, "S: OK", "S: " & strText))
            Case AgentMsg.MT_DATA_END
                AddReply("E" & If(strText.Length > 0, ": " & strText, ""))
            Case Else
                AddReply("D: " & strText)
        End Select
        Return msg
    End Function

    Private Sub AddReply(ByVal strText As String)
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() AddReply(strText)))
            Return
        End If
        lstReplies.Items.Add(strText)
        lstReplies.TopIndex = lstReplies.Items.Count - 1
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If mListener IsNot Nothing Then mListener.Stop()
        If mConnection IsNot Nothing Then mConnection.Dispose()
        MyBase.OnFormClosed(e)
    End Sub

End Class

''' <summary>
''' The client's side of the agent. It runs the agent in the client's process and is the host the
''' agent's task manager connects to: it listens on ServerIPAddress (a free port) and starts the agent
''' with that address and port. SendAgentCommand passes the client's requests to the agent over that
''' connection. The request the client sends when the server asked for the agent (Connect_To, or
''' CMD_USER_COMMAND) carries "handle id NUL port": the agent is told CONNECTTO that port, a local
''' socket channel of the tunnel, and the server then drives the agent through it.
''' </summary>
Public Class AgentProxyServer
    Inherits ProxyServer
    Implements IDisposable

    ''' <summary>How long a request waits for the agent to be connected, and for its answer (ms).</summary>
    Private Const AGENT_TIMEOUT As Integer = 30000

    Private ReadOnly mAgent As New Agent(New AgentConfiguration)
    Private ReadOnly mobjLock As New Object
    Private ReadOnly mobjSendLock As New Object
    Private ReadOnly mmreAgentConnected As New ManualResetEvent(False)
    Private mstrServerIPAddress As String
    Private mListener As TcpListener
    Private mAgentConnection As AMSTCPClient
    Private mblnDisposed As Boolean

    ''' <summary>
    ''' The address the agent connects to. Setting it (again) listens there and (re)starts the agent;
    ''' a value that is no IP address throws IPAddressException.
    ''' </summary>
    Public Property ServerIPAddress() As String
        Get
            Return mstrServerIPAddress
        End Get
        Set(ByVal value As String)
            SyncLock mobjLock
                Call New IPAddressValidator(value).Validate()
                StopListening()
                mListener = New TcpListener(IPAddress.Parse(value), 0)
                mListener.Start()
                mstrServerIPAddress = value
                mListener.BeginAcceptSocket(AddressOf OnAgentConnecting, mListener)
                mAgent.AgentConfiguration.IPAddressString = value
                mAgent.AgentConfiguration.Port = CType(mListener.LocalEndpoint, IPEndPoint).Port
                mAgent.Start()
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Passes a request to the agent and waits for its answer; an error answer, or none within the
    ''' time, throws.
    ''' </summary>
    Public Sub SendAgentCommand(ByVal msg As AgentMsg)
        Dim strCommand As String
        Select Case msg.Type
            Case AgentCommand.Connect_To
                ' "handle id NUL port": the agent needs only the port.
                Dim strFields() As String = msg.StringData.Split(ControlChars.NullChar)
                strCommand = "CONNECTTO " & strFields(strFields.Length - 1).Trim()
            Case Else
                Throw New CommandTypeException("AgentProxyServer.SendAgentCommand")
        End Select

        SyncLock mobjSendLock
            Dim connection As AMSTCPClient = Nothing
            If mmreAgentConnected.WaitOne(AGENT_TIMEOUT, False) Then connection = mAgentConnection
            If connection Is Nothing Then
                Throw New AgentCoreException("The agent is not connected.", "AgentProxyServer.SendAgentCommand")
            End If
            Dim cmdMsg As New AgentMsg(AgentMsg.MT_COMMAND, strCommand)
            Dim reply As New AgentMsg
            Try
                cmdMsg.Write(connection, 0)
                reply.Read(connection, AGENT_TIMEOUT)
                If reply.Type = AgentMsg.MT_STATUS AndAlso Not reply.GoodStatus Then
                    Throw New AgentCoreException(reply.StringData, "AgentProxyServer.SendAgentCommand")
                End If
            Finally
                cmdMsg.Dispose()
                reply.Dispose()
            End Try
        End SyncLock
    End Sub

    ''' <summary>The agent's task manager connected (again): its connection replaces the last one.</summary>
    Private Sub OnAgentConnecting(ByVal ar As IAsyncResult)
        Dim listener As TcpListener = CType(ar.AsyncState, TcpListener)
        Dim s As Socket
        Try
            s = listener.EndAcceptSocket(ar)
        Catch ex As ObjectDisposedException
            Return
        Catch ex As SocketException
            Return
        End Try
        Dim connection As New AMSTCPClient(s)
        connection.DataAvailableNotification = False
        ' Requests go through the writer thread, which starts once the connection's stream is open.
        connection.AsynchronousWrite = True
        connection.StartThread("AgentProxyServer connection")
        Dim oldConnection As AMSTCPClient
        SyncLock mobjLock
            If mblnDisposed OrElse listener IsNot mListener Then
                connection.Dispose()
                Return
            End If
            oldConnection = mAgentConnection
            mAgentConnection = connection
            mmreAgentConnected.Set()
            listener.BeginAcceptSocket(AddressOf OnAgentConnecting, listener)
        End SyncLock
        If oldConnection IsNot Nothing Then oldConnection.Dispose()
    End Sub

    Private Sub StopListening()
        mmreAgentConnected.Reset()
        If mListener IsNot Nothing Then
            mListener.Stop()
            mListener = Nothing
        End If
        If mAgentConnection IsNot Nothing Then
            mAgentConnection.Dispose()
            mAgentConnection = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock mobjLock
            If mblnDisposed Then Return
            mblnDisposed = True
        End SyncLock
        mAgent.Dispose()
        SyncLock mobjLock
            StopListening()
        End SyncLock
        GC.SuppressFinalize(Me)
    End Sub

End Class

''' <summary>The codes of the requests an AgentProxyServer takes (the type byte of the AgentMsg).</summary>
Public Class ProxyServer

    Public Enum AgentCommand As Byte
        ''' <summary>Connect to the server: "handle id NUL port".</summary>
        Connect_To = AgentMsg.MT_COMMAND
    End Enum

End Class

''' <summary>The code the client's main window uses for its agent request (the same as Connect_To).</summary>
Public Enum EnumCmds As Byte
    CMD_USER_COMMAND = ProxyServer.AgentCommand.Connect_To
End Enum

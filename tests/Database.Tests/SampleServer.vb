' Test fixture: bin/DraderexServer.exe (the server stand-in) run as a process on the sample data folder
' stubs/DraderexServer/SampleData, as the README starts it (PostgreSQL running, role draderex), with a
' client tunnel to it whose authentication channel (port 50001) is open. Stopped by its process id.
<CollectionDefinition(SampleServer.CollectionName)>
Public Class SampleServerCollection
    Implements ICollectionFixture(Of SampleServer)
End Class

Public NotInheritable Class SampleServer
    Implements IDisposable

    Public Const CollectionName As String = "Sample server"

    ''' <summary>The sample data folder's database role (settings.txt), company and database port.</summary>
    Public Const DbUser As String = "draderex"
    Public Const DbPassword As String = "draderex"
    Public Const CompanyDbName As String = "V1DEMO"
    Public Const DbPort As Integer = 1583

    Private ReadOnly m_Server As ServerProcess

    Public ReadOnly Property Tunnel As TunnelManager
    Public ReadOnly Property MenuChannel As ClientChannelManager
    Public ReadOnly Property DataFolder As String

    Public Sub New()
        DataFolder = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "DraderexServer", "SampleData"))
        m_Server = New ServerProcess(DataFolder, False)
        Try
            Tunnel = New TunnelManager()
            Tunnel.BeginConnectToServer("127.0.0.1", 50100)
            Dim tunnelUp = WaitUntil(Function() Tunnel.TunnelConnectionState = TunnelManager.ConnectionState.Connected)
            If Not tunnelUp Then Throw New TimeoutException("The tunnel did not connect: " & Tunnel.LastErrorMessage)
            MenuChannel = Tunnel.CreateAuthenticationChannel(50001)
            MenuChannel.ChannelMessageType = ClientChannelManager.MessageType.TwoByteLengthIncudesItsOwnLenth
            MenuChannel.ConnectToRemoteHost()
            If Not WaitUntil(Function() MenuChannel.ChannelConnectionState = ClientChannelManager.ConnectionState.Connected) Then
                Throw New TimeoutException("The authentication channel did not open.")
            End If
        Catch
            ' xunit does not dispose a fixture whose constructor failed.
            Dispose()
            Throw
        End Try
    End Sub

    Public Function HasLine(ByVal text As String) As Boolean
        Return m_Server.HasLine(text)
    End Function

    Public Shared Function WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 20000) As Boolean
        Return ServerProcess.WaitUntil(condition, milliseconds)
    End Function

    ''' <summary>The fields of the next record the server sends on the channel, read as the client's
    ''' ReadBytes does: the message's length taken off, then 007 ByteConv.</summary>
    Public Shared Function ReadRecord(ByVal channel As ClientChannelManager) As String()
        Dim message As Byte() = Nothing
        If Not WaitUntil(Function()
                             message = channel.GetMessageFromQueue()
                             Return message IsNot Nothing
                         End Function) Then Throw New TimeoutException("The server sent nothing on channel " & channel.ChannelNumber.ToString())
        Dim fields As String() = Nothing
        Dim converter As New ByteConv()
        AddHandler converter.ProcessCommands, Sub(received) fields = received
        converter.ProcessBytes(message.Skip(2).ToArray(), message.Length - 2)
        Return fields
    End Function

    ''' <summary>A company database of the sample data, opened through the tunnel as LOADMENU opens it.</summary>
    Public Function OpenCompanyDb(ByVal password As String) As DataPervasive
        Return New DataPervasive(Nothing, CompanyDbName, DbUser, password, DbPort, Tunnel)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Tunnel IsNot Nothing Then
            Tunnel.BeginDisconnectFromServer()
            WaitUntil(Function() Tunnel.TunnelConnectionState = TunnelManager.ConnectionState.Disconnected, 8000)
        End If
        If m_Server IsNot Nothing Then m_Server.Dispose()
    End Sub

End Class

Option Strict On
Option Explicit On
Option Compare Binary

Friend NotInheritable Class ConnectToCommand
    Inherits Command

#Region "Public Interface"
    Public Sub New()
        MyBase.New("CONNECTTO")
    End Sub

    Public Overrides Sub Execute()
        ' One argument is required, and it is the port. CInt throws on text that is not numeric,
        ' and that happens before any task is created.
        ValidateArgumentCount(1, True)
        StartClientTask(CInt(Me.mstrArguments(0)))
    End Sub
#End Region

#Region "Private Implementation"
    '****************************************************************************
    '* StartClientTask
    '****************************************************************************
    Private Sub StartClientTask(ByVal intPort As Integer)
        ' The new task shares this task's agent and takes the agent's configured IP address, so
        ' only the port differs from the current connection.
        Dim objClientTask As New ClientTask(Me.mClientTask.mAgent)
        objClientTask.IPAddressString = Me.mClientTask.mAgent.AgentConfiguration.IPAddressString
        objClientTask.Port = intPort
        ' The connection settings are 60000 ms (one minute) between retries and at most 2
        ' attempts. The server version is copied from the current task.
        objClientTask.RetryConnectionInterval = 60000
        objClientTask.MaxAttempts = 2
        objClientTask.mintServerVersion = Me.mClientTask.mintServerVersion
        objClientTask.StartThread(String.Empty)
    End Sub
#End Region

End Class

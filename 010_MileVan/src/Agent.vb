''' <summary>
''' The agent: the server's hands on the client machine. Its task manager keeps a connection to the
''' host that gives it commands (the client's AgentProxyServer, at the address and port of
''' AgentConfiguration) and opens a further connection, a ClientTask, for each CONNECTTO it is given;
''' the server's file, print and database commands arrive on those.
''' </summary>
Friend NotInheritable Class Agent
    Inherits Disposable

    Private ReadOnly mAgentConfiguration As AgentConfiguration
    Private ReadOnly mTaskManager As TaskManager

    Public Sub New(ByVal config As AgentConfiguration)
        mAgentConfiguration = config
        mTaskManager = New TaskManager(Me)
    End Sub

    Public ReadOnly Property AgentConfiguration() As AgentConfiguration
        Get
            Return mAgentConfiguration
        End Get
    End Property

    Public ReadOnly Property TaskManager() As TaskManager
        Get
            Return mTaskManager
        End Get
    End Property

    ''' <summary>Connects the task manager (again) to the configured address and port.</summary>
    Public Sub Start()
        mTaskManager.IPAddressString = mAgentConfiguration.IPAddressString
        mTaskManager.Port = mAgentConfiguration.Port
        mTaskManager.ReconfigureServer()
    End Sub

    ''' <summary>Reports an agent error the way the client reports its errors.</summary>
    Public Shared Sub ShowError(ByVal strMessage As String, ByVal ex As Exception)
        GarreFenDlg.ShowError(strMessage, ex)
    End Sub

    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        Try
            If Not HasBeenDisposed AndAlso blnDisposing Then
                mTaskManager.StopAllTasks()
                mTaskManager.Dispose()
            End If
        Finally
            MyBase.Dispose(blnDisposing)
        End Try
    End Sub

End Class

''' <summary>Where the agent's task manager connects; each value is checked as it is set.</summary>
Friend NotInheritable Class AgentConfiguration

    Private mstrIPAddressString As String
    Private mintPort As Integer

    ''' <summary>Throws IPAddressException for a value that is no IP address.</summary>
    Public Property IPAddressString() As String
        Get
            Return mstrIPAddressString
        End Get
        Set(ByVal value As String)
            Call New IPAddressValidator(value).Validate()
            mstrIPAddressString = value
        End Set
    End Property

    ''' <summary>Throws PortException for a value outside 0 to 65535.</summary>
    Public Property Port() As Integer
        Get
            Return mintPort
        End Get
        Set(ByVal value As Integer)
            Call New PortValidator(value).Validate()
            mintPort = value
        End Set
    End Property

End Class

''' <summary>
''' An error of the agent: the message is what goes back to the server in a status message, the source
''' names the place that raised it. The agent's particular errors (AgentCore.vb, exceptions.vb) derive
''' from it.
''' </summary>
Friend Class AgentCoreException
    Inherits AMSCoreException

    Public Sub New(ByVal strMessage As String, ByVal strSource As String)
        MyBase.New(strMessage, strSource)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New(strMessage, strSource, exInner)
    End Sub
End Class

''' <summary>A message was not read or written whole within its time limit (AgentMsg.Read/Write).</summary>
Friend Class MsgTimeoutException
    Inherits AgentCoreException

    Public Sub New(ByVal strSource As String)
        MyBase.New("Timed out waiting for an agent message.", strSource)
    End Sub
End Class

''' <summary>An IP address that cannot be parsed (IPAddressValidator).</summary>
Public Class IPAddressException
    Inherits AMSCoreException

    Public Sub New(ByVal strSource As String)
        MyBase.New("Invalid IP address.", strSource)
    End Sub

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Invalid IP address.", strSource, exInner)
    End Sub
End Class

''' <summary>A port that is no number from 0 to 65535 (PortValidator).</summary>
Public Class PortException
    Inherits AMSCoreException

    Public Sub New(ByVal strSource As String)
        MyBase.New("Invalid port.", strSource)
    End Sub

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Invalid port.", strSource, exInner)
    End Sub
End Class

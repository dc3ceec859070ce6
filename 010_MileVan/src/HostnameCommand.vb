Imports System.Net  'for Dns

''' <summary>
''' Answers with the local machine's host name: Execute looks it up once through Dns, and each
''' GetNextMsg call wraps that stored string in a new MT_DATA message.
''' </summary>
Friend NotInheritable Class HostnameCommand
    Inherits Command

    Private strHostName As String

    Public Sub New()
        MyBase.New("HOSTNAME")
    End Sub

    Public Overrides ReadOnly Property CommandProcessorType() As CommandProcessor.Type
        Get
            Return CommandProcessor.Type.B
        End Get
    End Property

    Public Overrides Sub Execute()
        strHostName = Dns.GetHostName()
    End Sub

    Public Overrides Function GetNextMsg() As AgentMsg
        Return New AgentMsg(AgentMsg.MT_DATA, strHostName)
    End Function


End Class

''' <summary>
''' Stores the server's version number on the client task and replies with this agent's assembly
''' version.
''' </summary>
Friend NotInheritable Class VersionCommand
    Inherits Command

    Public Sub New()
        MyBase.New("VERSION")
    End Sub

    Public Overrides ReadOnly Property CommandProcessorType() As CommandProcessor.Type
        Get
            Return CommandProcessor.Type.B
        End Get
    End Property

    Public Overrides Sub Execute()
        ' Exactly one argument is expected. A non-numeric argument makes the conversion below
        ' throw InvalidCastException.
        ValidateArgumentCount(1, True)
        Dim intVersion As Integer = _
            CType(mstrArguments(0), Integer)
        ' Raw direct access to the "parent" object....
        ' Yes yes yes, I know - access the private data through get/set
        ' properties.  I know, I know I know.  But you know something -
        ' it doesn't always cost that much to be 100% correct....
        mClientTask.mintServerVersion = intVersion
    End Sub

    Public Overrides Function GetNextMsg() As AgentMsg
        ' Return a dummy message, just to "force"
        ' a DATA message to be sent back to the
        ' server indicating this agent command has completed.
        Return New AgentMsg(AgentMsg.MT_DATA, Me.GetType.Assembly.GetName.Version.ToString)
    End Function
End Class

''' <summary>
''' Runs one command on its connection and carries its messages to and from the server. Which
''' processor runs a command is set by the command's CommandProcessorType:
'''   A: Execute, then a status - empty when it went well, else the error's text.
'''   B: Execute, then the one data message GetNextMsg gives (a status with the error's text instead
'''      when Execute failed).
'''   C: Execute, then the data messages GetNextMsg gives until it gives Nothing (the last one is a
'''      data-end message); a status with the error's text as soon as something fails.
'''   D: as A, and after a good status the server's data and data-end messages go to PutNextMsg, and a
'''      last status says how they were taken (TypeDCommandProcessor).
''' </summary>
Friend MustInherit Class CommandProcessor

    Public Enum Type
        A
        B
        C
        D
    End Enum

    Protected mCommand As Command
    Protected mAMSTCPClient As AMSTCPClient

    Protected Sub New(ByVal command As Command, ByVal amsTCPClient As AMSTCPClient)
        mCommand = command
        mAMSTCPClient = amsTCPClient
    End Sub

    Public MustOverride Sub ProcessCommand()

    ''' <summary>The processor of the command's type.</summary>
    Public Shared Function Create(ByVal command As Command, ByVal amsTCPClient As AMSTCPClient) As CommandProcessor
        Select Case command.CommandProcessorType
            Case Type.B
                Return New TypeBCommandProcessor(command, amsTCPClient)
            Case Type.C
                Return New TypeCCommandProcessor(command, amsTCPClient)
            Case Type.D
                Return New TypeDCommandProcessor(command, amsTCPClient)
            Case Else
                Return New TypeACommandProcessor(command, amsTCPClient)
        End Select
    End Function

    ''' <summary>Sends a status message: good when strError is empty, else carrying the error.</summary>
    Public Shared Sub WriteStatus(ByVal amsTCPClient As AMSTCPClient, ByVal strError As String)
        Dim msg As AgentMsg
        If String.IsNullOrEmpty(strError) Then
            msg = New AgentMsg(AgentMsg.MT_STATUS)
        Else
            msg = New AgentMsg(AgentMsg.MT_STATUS, strError)
        End If
        Try
            WriteMsg(amsTCPClient, msg)
        Finally
            msg.Dispose()
        End Try
    End Sub

    Protected Shared Sub WriteMsg(ByVal amsTCPClient As AMSTCPClient, ByVal msg As AgentMsg)
        Try
            msg.Write(amsTCPClient, System.Threading.Timeout.Infinite)
            amsTCPClient.FlushBufferedData(System.Threading.Timeout.Infinite)
        Catch ex As Exception
            amsTCPClient.ResetBufferedData()
            Throw
        End Try
    End Sub

    ''' <summary>True for the errors that end the connection's work rather than the command's.</summary>
    Protected Shared Function EndsConnection(ByVal ex As Exception) As Boolean
        Return TypeOf ex Is AMSCoreTerminateThreadException OrElse TypeOf ex Is MsgTimeoutException
    End Function

End Class

''' <summary>Type A: Execute and answer a status. A failure is answered and thrown on.</summary>
Friend Class TypeACommandProcessor
    Inherits CommandProcessor

    Public Sub New(ByVal command As Command, ByVal amsTCPClient As AMSTCPClient)
        MyBase.New(command, amsTCPClient)
    End Sub

    Public Overrides Sub ProcessCommand()
        Try
            mCommand.Execute()
        Catch ex As Exception When Not EndsConnection(ex)
            WriteStatus(mAMSTCPClient, ex.Message)
            Throw
        End Try
        WriteStatus(mAMSTCPClient, String.Empty)
    End Sub
End Class

''' <summary>Type B: Execute and answer the one message GetNextMsg gives.</summary>
Friend NotInheritable Class TypeBCommandProcessor
    Inherits CommandProcessor

    Public Sub New(ByVal command As Command, ByVal amsTCPClient As AMSTCPClient)
        MyBase.New(command, amsTCPClient)
    End Sub

    Public Overrides Sub ProcessCommand()
        Dim msg As AgentMsg = Nothing
        Try
            mCommand.Execute()
            msg = mCommand.GetNextMsg()
        Catch ex As Exception When Not EndsConnection(ex)
            WriteStatus(mAMSTCPClient, ex.Message)
            Throw
        End Try
        Try
            WriteMsg(mAMSTCPClient, msg)
        Finally
            msg.Dispose()
        End Try
    End Sub
End Class

''' <summary>Type C: Execute and send GetNextMsg's messages until it gives Nothing.</summary>
Friend NotInheritable Class TypeCCommandProcessor
    Inherits CommandProcessor

    Public Sub New(ByVal command As Command, ByVal amsTCPClient As AMSTCPClient)
        MyBase.New(command, amsTCPClient)
    End Sub

    Public Overrides Sub ProcessCommand()
        Try
            mCommand.Execute()
            Do
                Dim msg As AgentMsg = mCommand.GetNextMsg()
                If msg Is Nothing Then Exit Do
                Try
                    WriteMsg(mAMSTCPClient, msg)
                Finally
                    msg.Dispose()
                End Try
            Loop
        Catch ex As Exception When Not EndsConnection(ex)
            WriteStatus(mAMSTCPClient, ex.Message)
            Throw
        End Try
    End Sub
End Class

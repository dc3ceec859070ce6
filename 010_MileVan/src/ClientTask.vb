''' <summary>
''' One connection of the agent to the host that gives it commands. Once connected it runs the
''' commands that arrive on the connection one after another, each through the processor of its type
''' (CommandProcessor), on the connection's event thread. It tells the agent's task manager when its
''' thread starts and ends; the task manager disposes it once it has ended.
''' </summary>
Friend Class ClientTask
    Inherits AMSTCPClient

    Friend mAgent As Agent
    ''' <summary>The server's version, as its VERSION command gave it.</summary>
    Friend mintServerVersion As Integer
    ''' <summary>What the connection's commands keep open between commands (the database of OPENDB).</summary>
    Friend mDisposablesList As New List(Of Disposable)

    Public Sub New(ByVal agt As Agent)
        MyBase.New()
        mAgent = agt
    End Sub

    ''' <summary>Whether this connection runs the command; a refused command is answered with an error status.</summary>
    Protected Overridable Function AcceptableCommand(ByVal c As Command) As Boolean
        Return True
    End Function

    Protected Overrides Sub OnThreadStarting()
        mAgent.TaskManager.OnClientTaskStarting(Me, mThread)
    End Sub

    Protected Overrides Sub OnThreadExiting()
        mAgent.TaskManager.OnClientTaskExiting(Me, mThread)
    End Sub

    Protected Overrides Sub OnDataAvailable()
        MyBase.OnDataAvailable()
        Try
            While BytesAvailable > 0
                ProcessNextCommand()
            End While
        Catch ex As AMSCoreTerminateThreadException
            ' The connection has ended.
        Catch ex As Exception
            GarreFenDlg.LogMessage("ClientTask.OnDataAvailable (Port = " & Port & "): " & ex.ToString())
        End Try
    End Sub

    ''' <summary>Reads the next command message and runs the command.</summary>
    Private Sub ProcessNextCommand()
        Dim cmd As Command = Nothing
        Dim msg As New AgentMsg
        Try
            msg.Read(Me, System.Threading.Timeout.Infinite)
            If msg.Type <> AgentMsg.MT_COMMAND Then Throw New MsgTypeException("ClientTask.ProcessNextCommand")
            cmd = Command.Create(msg.StringData, Me)
            If Not AcceptableCommand(cmd) Then Throw New CommandTypeException("ClientTask.ProcessNextCommand")
        Catch ex As AMSCoreTerminateThreadException
            Throw
        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose()
            GarreFenDlg.LogMessage("ClientTask: command refused: " & ex.Message)
            CommandProcessor.WriteStatus(Me, ex.Message)
            Return
        Finally
            msg.Dispose()
        End Try

        Dim blnOK As Boolean = False
        Try
            GarreFenDlg.LogMessage("ClientTask (Port = " & Port & "): " & cmd.CommandType)
            CommandProcessor.Create(cmd, Me).ProcessCommand()
            blnOK = True
        Catch ex As Exception When Not TypeOf ex Is AMSCoreTerminateThreadException
            GarreFenDlg.LogMessage("ClientTask: " & cmd.CommandType & " failed: " & ex.Message)
        Finally
            cmd.OnProcessingComplete(blnOK)
            cmd.Dispose()
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        Try
            If Not HasBeenDisposed AndAlso blnDisposing Then
                For Each d As Disposable In mDisposablesList
                    d.Dispose()
                Next
                mDisposablesList.Clear()
            End If
        Finally
            MyBase.Dispose(blnDisposing)
        End Try
    End Sub

End Class

Option Strict On
Option Explicit On
Option Compare Binary

''' <summary>
''' After the base processing, reads DATA messages and passes each to the command until a DATA_END
''' or STATUS message arrives. It then replies with one STATUS message.
''' </summary>
Friend NotInheritable Class TypeDCommandProcessor
    Inherits TypeACommandProcessor

#Region "Private Member Variables"
    ''' <summary>
    ''' Tracks how far the current iteration got, so the general Catch block can decide whether an
    ''' error is deferred, sent as the final status, or rethrown.
    ''' </summary>
    Private Enum ReadState
        UNDEFINED = 0
        READING_MESSAGE
        PROCESSING_DATA_MESSAGE
        PROCESSING_DATA_END_OR_STATUS_MESSAGE
        WRITING_STATUS_MESSAGE
        SENT_STATUS_MESSAGE
    End Enum
#End Region

#Region "Public Interface"
    Public Sub New(ByVal command As Command, ByVal amsTCPClient As AMSTCPClient)
        MyBase.New(command, amsTCPClient)
    End Sub

    Public Overrides Sub ProcessCommand()
        Dim blnDone As Boolean
        Dim eReadState As ReadState
        Dim objDataException As Exception
        Dim objAgentMsg As AgentMsg
        eReadState = ReadState.UNDEFINED
        Try
            ' If base processing fails, the method returns quietly and reads no messages.
            MyBase.ProcessCommand()
        Catch e As Exception
            Exit Sub
        End Try
        Do Until blnDone
            Try
                eReadState = ReadState.READING_MESSAGE
                objAgentMsg = New AgentMsg
                ' Waits with no timeout for the next message.
                objAgentMsg.Read(mAMSTCPClient, System.Threading.Timeout.Infinite)
                Select Case objAgentMsg.Type
                    Case MsgType.DATA
                        eReadState = ReadState.PROCESSING_DATA_MESSAGE
                        mCommand.PutNextMsg(objAgentMsg)
                    Case MsgType.DATA_END, MsgType.STATUS
                        eReadState = ReadState.PROCESSING_DATA_END_OR_STATUS_MESSAGE
                        mCommand.PutNextMsg(objAgentMsg)
                        ' A bad server status skips the normal reply. The BadServerStatusException
                        ' handler sends an empty STATUS instead.
                        If objAgentMsg.Type = MsgType.STATUS Then
                            If Not objAgentMsg.GoodStatus Then
                                Throw New BadServerStatusException("TypeDCommandProcessor.ProcessCommand")
                            End If
                        End If
                        objAgentMsg.Dispose()
                        ' The reply carries the message of the first deferred data error, if any.
                        ' Errors seen during DATA are therefore reported only once the end
                        ' arrives.
                        If objDataException Is Nothing Then
                            objAgentMsg = New AgentMsg(MsgType.STATUS)
                        Else
                            objAgentMsg = New AgentMsg(MsgType.STATUS, objDataException.Message)
                        End If
                        eReadState = ReadState.WRITING_STATUS_MESSAGE
                        ' A failed write discards the buffered data and still ends the loop as
                        ' sent.
                        Try
                            objAgentMsg.Write(mAMSTCPClient, System.Threading.Timeout.Infinite)
                            mAMSTCPClient.FlushBufferedData(System.Threading.Timeout.Infinite)
                        Catch e As Exception
                            mAMSTCPClient.ResetBufferedData()
                            Exit Try
                        End Try
                        eReadState = ReadState.SENT_STATUS_MESSAGE
                        blnDone = True
                    Case Else
                        Throw New MsgTypeException("TypeDCommandProcessor.ProcessCommand")
                End Select
            Catch objMsgTimeoutException As MsgTimeoutException
                Throw objMsgTimeoutException
            Catch objAMSCoreTerminateThreadException As AMSCoreTerminateThreadException
                Throw objAMSCoreTerminateThreadException
            Catch objBadServerStatusException As BadServerStatusException
                WriteFinalStatus(String.Empty)
                blnDone = True
                Exit Try
            Catch objException As Exception
                ' The message is disposed and cleared here so the Finally block does not dispose
                ' it again.
                If Not objAgentMsg Is Nothing Then
                    objAgentMsg.Dispose()
                    objAgentMsg = Nothing
                End If
                Select Case eReadState
                    ' Failures while reading or handling DATA keep only the first exception, and
                    ' the loop continues so the remaining messages are still consumed.
                    Case ReadState.UNDEFINED, ReadState.READING_MESSAGE, ReadState.PROCESSING_DATA_MESSAGE
                        If objDataException Is Nothing Then
                            objDataException = objException
                        End If
                    ' A failure while handing over DATA_END or STATUS is sent at once as the final
                    ' status, and the loop ends.
                    Case ReadState.PROCESSING_DATA_END_OR_STATUS_MESSAGE
                        WriteFinalStatus(objException.Message)
                        blnDone = True
                    Case ReadState.WRITING_STATUS_MESSAGE, ReadState.SENT_STATUS_MESSAGE
                        Throw objException
                End Select
                Exit Try
            Finally
                ' Disposes each iteration's message. On the end path this is the reply, because
                ' the received message was already disposed and replaced.
                If Not objAgentMsg Is Nothing Then
                    objAgentMsg.Dispose()
                End If
            End Try
        Loop
    End Sub
#End Region

#Region "Private Implementation"
    ''' <summary>
    ''' An empty string sends a plain STATUS, and any other text is sent as its message. Write
    ''' failures reset the buffer and are swallowed, and the message is always disposed.
    ''' </summary>
    Private Sub WriteFinalStatus(ByVal strStatus As String)
        Dim objAgentMsg As AgentMsg
        Try
            If strStatus.Equals(String.Empty) Then
                objAgentMsg = New AgentMsg(MsgType.STATUS)
            Else
                objAgentMsg = New AgentMsg(MsgType.STATUS, strStatus)
            End If
            Try
                objAgentMsg.Write(mAMSTCPClient, System.Threading.Timeout.Infinite)
                mAMSTCPClient.FlushBufferedData(System.Threading.Timeout.Infinite)
            Catch objException As Exception
                mAMSTCPClient.ResetBufferedData()
            End Try
        Finally
            If Not objAgentMsg Is Nothing Then
                objAgentMsg.Dispose()
            End If
        End Try
    End Sub
#End Region

End Class

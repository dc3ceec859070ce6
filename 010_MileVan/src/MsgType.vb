''' <summary>
''' The agent message types by the names the command processors use; the values are AgentMsg's type
''' bytes (ASCII "D", "E", "S").
''' </summary>
Friend Enum MsgType As Byte
    DATA = AgentMsg.MT_DATA
    DATA_END = AgentMsg.MT_DATA_END
    STATUS = AgentMsg.MT_STATUS
End Enum

Partial Public Class AgentMsg

    ''' <summary>
    ''' The type bytes as PRINTEX reads them: data, the last message (which may still carry data), and
    ''' the status.
    ''' </summary>
    Public Enum MsgType As Byte
        DATA = MT_DATA
        END_WITH_DATA = MT_DATA_END
        SUCCESS_WITH_DATA = MT_STATUS
    End Enum

    ''' <summary>The type bytes of the messages the agent sends with its results.</summary>
    Public Enum Leader As Byte
        DataFromClient = MT_DATA
        DataEnd = MT_DATA_END
    End Enum

End Class

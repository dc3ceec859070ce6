' Frames agent messages as a two-byte length, one type byte and optional data, where the length
' counts the type byte plus the data. A message is either built from a type and data and
' serialized whole by ToBytes, or moved over an AMSTCPClient in three steps by Write and Read.
' Both directions share one state field that moves from length to type to data. BytesToRead or
' BytesToWrite give the size of the current step, and OnBytesRead or OnBytesWritten advance it.
' The state is set only by the constructors and only ever moves forward, so a Read or Write starts
' from wherever the previous one left it.
Imports Draderex.Utils
Imports Microsoft.VisualBasic.Strings

Public NotInheritable Class AgentMsg

    Inherits Disposable

#Region " AgentMsg and AgentRptMsg Attributes "
    ''' <summary>
    ''' Marks a message whose type has not been read yet; the parameterless constructor sets it
    ''' directly without going through the Type check.
    ''' </summary>
    Protected Const MT_UNDEFINED As Byte = &H0
    Public Const MT_COMMAND As Byte = &H43
    Public Const MT_STATUS As Byte = &H53
    Public Const MT_DATA As Byte = &H44
    Public Const MT_DATA_END As Byte = &H45

    ''' <summary>
    ''' Number of bytes after the length field: 1 for the type byte plus the data length, so a
    ''' message with no data has length 1.
    ''' </summary>
    Protected mshtLength As Short
    Protected mbytMsgType As Byte
    Protected mBytes() As Byte

#End Region 'AgentMsg and AgentRptMsg Attributes

#Region " AgentMsg Attributes "

    ''' <summary>
    ''' Holds the public MT_ constants.
    ''' MT_UNDEFINED is left out, so the Type setter rejects it.
    ''' </summary>
    Private Shared mbytMsgTypes() As Byte = {MT_COMMAND, MT_STATUS, MT_DATA, MT_DATA_END}
#End Region 'AgentMsg Attributes

#Region " AgentMsg Constructors "
    ''' <summary>
    ''' Leaves length 0 and an undefined type so that Read can fill both from the stream.
    ''' </summary>
    Public Sub New()

        mshtLength = 0
        mbytMsgType = MT_UNDEFINED
        menmState = enmState.LENGTH_STATE

    End Sub 'New

    Public Sub New(ByVal bytMsgType As Byte)

        Type = bytMsgType
        ' Len of a Byte is 1, so the message carries only its type byte and no data.
        mshtLength = Len(mbytMsgType)
        menmState = enmState.LENGTH_STATE

    End Sub 'New

    ''' <summary>
    ''' ASCII encoding gives one byte per character, so the character count plus the type byte
    ''' matches the data actually stored.
    ''' </summary>
    Public Sub New(ByVal bytMsgType As Byte, ByVal strData As String)
        Type = bytMsgType
        Data = System.Text.Encoding.ASCII.GetBytes(strData)
        Length = strData.Length + 1
        menmState = enmState.LENGTH_STATE
    End Sub 'New

    ''' <summary>
    ''' Data goes through CopyData, so later changes to bytData do not alter the message.
    ''' </summary>
    Public Sub New(ByVal bytMsgType As Byte, ByVal bytData() As Byte)

        Type = bytMsgType
        Data = bytData
        Length = bytData.Length + 1
        menmState = enmState.LENGTH_STATE

    End Sub 'New

    ''' <summary>
    ''' Sets the fields directly, bypassing the Type check, and takes its own copy of the data.
    ''' </summary>
    Public Sub New(ByVal agentMsg As AgentMsg)

        mshtLength = agentMsg.Length
        mbytMsgType = agentMsg.Type
        CopyData(agentMsg.mBytes)
        menmState = enmState.LENGTH_STATE

    End Sub 'New

#End Region 'AgentMsg Constructors

#Region " AgentMsg Methods "

    Public Function ToBytes() As Byte()

        ' The array holds the two length bytes plus mshtLength bytes, and Length must equal
        ' Data.Length + 1 for the data to fill it exactly. Example: MT_COMMAND with data "AB" has
        ' length 3 and gives 5 bytes, 03 00 43 41 42 on a little-endian platform.
        Dim bytAllBytes(Len(mshtLength) + mshtLength - 1) As Byte

        ' Copy lenght in two bytes
        System.BitConverter.GetBytes(mshtLength).CopyTo(bytAllBytes, 0)

        ' Copy type
        bytAllBytes(2) = mbytMsgType

        ' Copy data
        If mshtLength > 1 Then

            ' This is skipped when the length is 1, because a type-only message may have no data
            ' array.
            Data.CopyTo(bytAllBytes, 3)

        End If

        Return bytAllBytes

    End Function 'ToBytes

    ''' <summary>
    ''' Replaces the buffer with a private copy. An empty input instead zero-fills the existing
    ''' buffer and keeps its old size. Errors are reported through Agent.ShowError rather than
    ''' thrown to the caller.
    ''' </summary>
    Private Sub CopyData(ByVal bytes() As Byte)

        Try

            If bytes.Length > 0 Then

                ReDim mBytes(bytes.Length - 1)
                bytes.CopyTo(mBytes, 0)

            ElseIf mBytes IsNot Nothing Then

                Array.Clear(mBytes, 0, mBytes.Length)

            End If

        Catch exception As Exception

            Agent.ShowError("An error has occurred in AgentMsg.CopyData.", exception)

        End Try

    End Sub 'CopyData

    ''' <summary>
    ''' Zeroes the data before dropping it. The base Dispose still runs in the Finally even if this
    ''' cleanup fails.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)

        Try

            If Not Me.HasBeenDisposed Then

                If blnDisposing Then

                    If mBytes IsNot Nothing Then

                        Array.Clear(mBytes, 0, mBytes.Length)
                        mBytes = Nothing

                    End If

                End If

            End If

        Catch exception As Exception

            Agent.ShowError("An error has occurred in AgentMsg.Dispose.", exception)

        Finally

            Try

                ' If this is the base class then do not call MyBase.Dispose.
                ' That will happen when the inherited class calls it's Finally.
                MyBase.Dispose(blnDisposing)

            Catch exception As Exception

                Agent.ShowError("An error has occurred in Finally of AgentMsg.Dispose.", exception)

            End Try

        End Try

    End Sub 'Dispose

#End Region

#Region " AgentMsg Properties "

    ' Length
    Public Property Length() As Short

        Get

            Return mshtLength

        End Get

        Set(ByVal shtValue As Short)

            mshtLength = shtValue

        End Set

    End Property 'Length

    ' MsgType
    Public Property Type() As Byte

        Get

            Return mbytMsgType

        End Get

        Set(ByVal bytValue As Byte)

            ' Throws MsgTypeException for anything outside the four public MT_ values, including
            ' MT_UNDEFINED. Read uses this setter too, so an unknown type byte arriving from the
            ' stream stops the read.
            If Not ValidMsgType(bytValue) Then

                Throw New MsgTypeException("AgentMsg.Type")

            End If

            mbytMsgType = bytValue

        End Set

    End Property 'Type

    ' Data
    Public Property Data() As Byte()

        Get

            Return mBytes

        End Get

        Set(ByVal bytData() As Byte)

            CopyData(bytData)

        End Set

    End Property 'Data

    Public Property StringData() As String

        Get

            Return System.Text.Encoding.ASCII.GetString(mBytes)

        End Get

        Set(ByVal value As String)

            CopyData(System.Text.Encoding.ASCII.GetBytes(value))

        End Set

    End Property 'StringData

#End Region 'AgentMsg Properties

    ''' <summary>
    ''' Records which field the next Read or Write step handles; every constructor starts it at
    ''' LENGTH_STATE.
    ''' </summary>
    Private menmState As enmState

    Private Enum enmState

        LENGTH_STATE = 1
        TYPE_STATE = 2
        DATA_STATE = 3

    End Enum

#Region " Read "
#Region " BytesToRead "
    ''' <summary>
    ''' Sizes per state are 2 for the length, 1 for the type, then length minus 1 for the data. A
    ''' type-only message therefore needs 0 data bytes, and Read treats that as complete.
    ''' </summary>
    Public Function BytesToRead() As Int32

        Select Case menmState

            Case enmState.LENGTH_STATE

                Return Len(mshtLength)

            Case enmState.TYPE_STATE

                Return Len(mbytMsgType)

            Case enmState.DATA_STATE

                Return mshtLength - 1

        End Select

    End Function 'BytesToRead
#End Region 'BytesToRead

#Region " OnBytesRead "
    ''' <summary>
    ''' Parses the bytes for the current state, then advances. It returns False once the data step
    ''' is done, which tells Read the message is complete.
    ''' </summary>
    Public Function OnBytesRead(ByVal bytes() As Byte) As Boolean

        FromBytesByState(bytes)

        Select Case menmState

            Case enmState.LENGTH_STATE

                menmState = enmState.TYPE_STATE

                Return True

            Case enmState.TYPE_STATE

                menmState = enmState.DATA_STATE

                Return True

            Case enmState.DATA_STATE

                Return False

        End Select

    End Function 'OnBytesRead
#End Region 'OnBytesRead

#Region " FromBytesByState "
    Protected Sub FromBytesByState(ByVal bytes() As Byte)

        Select Case menmState

            Case enmState.LENGTH_STATE

                ' Decoded in the platform byte order, matching the BitConverter.GetBytes call used
                ' on the writing side.
                Dim shtLength As Short = BitConverter.ToInt16(bytes, 0)

                ' A length below 1 cannot even cover the type byte, so the incoming stream is
                ' rejected.
                If shtLength < 1 Then
                    Throw New Exception("AgentMsg.FromBytesByState - invalid message length!")
                End If

                mshtLength = shtLength

            Case enmState.TYPE_STATE

                Type = bytes(0)

            Case enmState.DATA_STATE

                Data = bytes

        End Select

    End Sub 'FromBytesByState
#End Region 'FromBytesByState

#End Region ' Read

#Region " Write "

#Region " BytesToWrite "
    Public Function BytesToWrite() As Int32

        Select Case menmState

            Case enmState.LENGTH_STATE

                Return Len(mshtLength)

            Case enmState.TYPE_STATE

                Return Len(mbytMsgType)

            Case enmState.DATA_STATE

                Return mshtLength - 1

        End Select

    End Function 'BytesToWrite
#End Region 'BytesToWrite

#Region " OnBytesWritten "

    ''' <summary>
    ''' Mirrors OnBytesRead but does no parsing; the bytes argument is not used.
    ''' </summary>
    Public Function OnBytesWritten(ByVal bytes() As Byte) As Boolean

        Select Case menmState

            Case enmState.LENGTH_STATE

                menmState = enmState.TYPE_STATE

                Return True

            Case enmState.TYPE_STATE

                menmState = enmState.DATA_STATE

                Return True

            Case enmState.DATA_STATE

                Return False

        End Select

    End Function 'OnBytesWritten
#End Region 'OnBytesWritten

#Region " ToBytesByState "

    ''' <summary>
    ''' Returns what the current state must send: the length bytes, a one-byte array holding the
    ''' type, or the data array, which is Nothing when no data was ever set.
    ''' </summary>
    Protected Function ToBytesByState() As Byte()

        Dim bytByte(0) As Byte

        Select Case menmState

            Case enmState.LENGTH_STATE

                Return BitConverter.GetBytes(mshtLength)

            Case enmState.TYPE_STATE

                bytByte(0) = mbytMsgType
                Return bytByte

            Case enmState.DATA_STATE

                Return Data

            Case Else

                Return bytByte

        End Select

    End Function 'ToBytesByState

#End Region 'ToBytesByState

#End Region 'Write

    Private Function ValidMsgType(ByVal bytMsgType As Byte) As Boolean

        Dim bytMsg As Byte

        For Each bytMsg In mbytMsgTypes

            If bytMsg = bytMsgType Then Return True

        Next

        Return False

    End Function 'ValidMsgType

#Region " GoodStatus "

    ''' <summary>
    ''' A status message signals success by carrying no data, meaning length 1, and any payload
    ''' counts as failure. Calling this on any other message type throws.
    ''' </summary>
    Public Function GoodStatus() As Boolean

        If mbytMsgType <> MT_STATUS Then

            Throw New MsgTypeException("AgentMsg.GoodStatus")

        End If

        If mshtLength = 1 Then

            Return True

        Else

            Return False

        End If

    End Function 'GoodStatus

#End Region 'GoodStatus

    ''' <summary>
    ''' Fills one buffer per state and loops until the requested count arrives, because ReadData may
    ''' return fewer bytes than asked. Example: length bytes decoding to 5 are followed by one type
    ''' byte and then 4 data bytes. With a length of 1, the loop ends after the type byte.
    ''' </summary>
    Public Sub Read(ByVal amsTCPClient As AMSTCPClient, ByVal intTimeout As Integer)

        Dim intPos As Integer = 0
        Dim bytTempBytes() As Byte

        If BytesToRead() <= 0 Then

            Return

        End If

        Dim bytMsgBytes(BytesToRead() - 1) As Byte

        Do

            Try

                ' Both the wait and the read ask only for the bytes still missing, so a segment
                ' never spills into the next field.
                If amsTCPClient.WaitForData(bytMsgBytes.Length - intPos, intTimeout) Then

                    bytTempBytes = amsTCPClient.ReadData(bytMsgBytes.Length - intPos)

                    bytTempBytes.CopyTo(bytMsgBytes, intPos)
                    intPos = intPos + bytTempBytes.Length

                Else

                    ' A timeout surfaces as MsgTimeoutException, and the partly read message is
                    ' abandoned.
                    Throw New MsgTimeoutException("AgentMsg.Read")

                End If

            Catch amsctte As AMSCoreTerminateThreadException

                ' Rethrown so that a thread termination request passes straight to the caller.
                Throw amsctte

            End Try

            If intPos < BytesToRead() Then

                ' Not all bytes have been read.
                ' Wait for the next segment.
                Continue Do

            End If

            If OnBytesRead(bytMsgBytes) Then

                If BytesToRead() > 0 Then

                    ' Not all bytes have been read.
                    ' Wait for the next segment.
                    intPos = 0
                    ' Allocates a new buffer sized for the next field, with intPos already back at
                    ' zero.
                    ReDim bytMsgBytes(BytesToRead() - 1)
                    Continue Do

                Else

                    Exit Do

                End If

            Else

                Exit Do

            End If

        Loop

    End Sub 'Read

    ''' <summary>
    ''' Sends the current state's bytes, advances, and repeats until the data is sent. A message of
    ''' length 1 stops after the type byte, because BytesToWrite then returns 0.
    ''' </summary>
    Public Sub Write(ByVal amsTCPClient As AMSTCPClient, ByVal intTimeout As Integer)

        ' Only the data state can produce Nothing here, which happens when no data was set.
        If ToBytesByState() Is Nothing Then
            Throw New Exception("AgentMsg.Write - ToBytesByState is Nothing!")
        End If

        Dim bytMsgBytes() As Byte = ToBytesByState()

        ' An empty data array ends the write before anything is sent.
        If bytMsgBytes.Length <= 0 Then
            Return
        End If

        Do

            Try

                Dim dtWriteBytecheckTimestamp As Date = Draderex.Utils.cUtils.GetDateTime

                While (amsTCPClient Is Nothing) AndAlso (Draderex.Utils.cUtils.GetDateTime.Subtract(dtWriteBytecheckTimestamp).TotalSeconds <= 3)
                    System.Threading.Thread.Sleep(100)
                End While

                If amsTCPClient Is Nothing Then
                    Throw New Exception("AgentMsg.Write - amsTCPClient is Nothing!")
                End If

                amsTCPClient.WriteData(bytMsgBytes, intTimeout)

            Catch timeoutException As AMSCoreTimeoutException

                ' Converted so callers see the same MsgTimeoutException that Read raises.
                Throw New MsgTimeoutException("AgentMsg.Write")

            Catch exc As Exception

                Throw exc

            End Try

            If OnBytesWritten(bytMsgBytes) Then

                ' The state has already advanced, so the next segment is fetched only when it
                ' still has bytes to send.
                If BytesToWrite() > 0 Then

                    ' Not all bytes have been written.
                    ' Wait for the next segment.
                    bytMsgBytes = ToBytesByState()
                    Continue Do

                Else

                    Exit Do

                End If

            Else

                Exit Do

            End If

        Loop

    End Sub 'Write

End Class 'AgentMsg

Option Explicit On
Option Strict On


Namespace DraderexMessageManager
    ''' <summary>
    ''' A message that can contain up to (MessageLengthInBytes - messageSerialOverhead) bytes of data. Other formated messages uses this message.
    ''' </summary>
    Public Class Message
#Region "Message Protocol Properties"
        ''' <summary>
        ''' Gets or sets the channel number. Read from / Written to the byte at location 2 in the stream
        ''' </summary>
        ''' <value>A value between 0 and 255 that indicates the channel number. (Channel Zero is reserved for the Multiplexer processes.</value>
        ''' <returns>Returns a value betwen 0 and 255 that indicates the channel number. (Channel Zero is reserved for the Multiplexer processes.)</returns>
        Public Property Channel() As Byte
            Get
                ' Layout: bytes 0-1 hold the length, byte 2 the channel, byte 3 the command, and
                ' data starts at index 7 (ProtocalLengthOfOverhead).
                Return Me.FullMessage(2)
            End Get
            Set(ByVal Value As Byte)
                Me.FullMessage(2) = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the command the message is meant to invoke. Read from / Written to the byte at location 3 in the stream
        ''' </summary>
        ''' <value>A value from the Command enum that indicated the command that is requested to be used.</value>
        ''' <returns>A value from the Command enum indicating the command the message requests association.</returns>
        Public Property Command() As Command
            Get
                ' Any byte value converts, including ones with no Command name. Callers must
                ' handle unknown commands.
                Return CType(Me.FullMessage(3), Command)
            End Get
            Set(ByVal Value As Command)
                Me.FullMessage(3) = CType(Value, Byte)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the serial number of the message. Read from / Written to the 4 bytes at location 4-6 in the stream
        ''' </summary>
        ''' <value>A non negative integer between 0 and oneByteMore than the SolvoVia class intended number of connections.</value>
        ''' <returns>Returns a non negative integer. Each channel counter starts at 0 and increases by one for each message send on the channel to the remote client. When the connected clients connection is transfered to a tunnel, all serial numbers values are used again to prevent running out of serial numbers. Not that if the value does indeed reach thousands of gigaticks in the connect short timespan, then a floating counter will be used to increase the number AND THEREBY COMMUNICATING THAT SOMETHING IS VERY VERY WRONG THAT CANNOT BE FIXED.</returns>
        Public Property MessageSequenceNumber() As Integer
            Get
                Dim buffer(3) As Byte
                Array.Copy(Me.FullMessage, 4, buffer, 0, 3)
                Return BitConverter.ToInt32(buffer, 0)
            End Get
            Set(ByVal value As Integer)
                Dim tempByte(3) As Byte
                tempByte = BitConverter.GetBytes(value)
                Array.Copy(tempByte, 0, Me.FullMessage, 4, 3)
            End Set
        End Property

#End Region

#Region "Properties"

        Public ReadOnly Property FreeByteCount() As Integer
            Get
                ' For example, after EraseMessageData the index is 7, so 8000 - 7 = 7993 bytes are
                ' free.
                Return Me.FullMessage.Length - Me.DisplacementIndex
            End Get
        End Property

        ''' <summary>
        ''' Gets the length of the message. This includes all bytes from the first byte which is used to store the length of the message and continue to the last byte of the full message, even if it does not contain any data. Read from the 2 bytes stored in memory from location 0 to 1.
        ''' </summary>
        ''' <value>Returns the length in bytes that is used to calculate the end of the data - to be more precisely, this value is read from the stream </value>
        ''' <returns>The length of the total message emmitted on the stream in Bytes.</returns>
        ''' <remarks>This value is deterimned by the value stored in the stream, and should not be confused with the value of the total message length. (in which case the data length will always be maximum.) </remarks>
        Public ReadOnly Property MessageLength() As Integer
            Get
                ' Signed Int16 in machine byte order. The largest stored value, 8000 - 2 = 7998,
                ' fits.
                Return BitConverter.ToInt16(Me.FullMessage, 0)
            End Get
        End Property

        ''' <summary>
        ''' Always DisplacementIndex minus 7, never below 0. It is updated only by
        ''' IncrementDisplacementIndex and Initialize.
        ''' </summary>
        Private m_MessageDataLength As Integer
        ''' <summary>
        ''' Gets the size in Byte of the data - beginning counting from the seventh byte. Not that the messageLength includes 2 of this byte.
        ''' </summary>
        ''' <value>The length in Byte is calculated based on the DispalecmentIndex</value>
        ''' <returns>A non negative integer that is the length of the message data.</returns>
        ''' <remarks>This is determined by the setter of the bytes last recived count.</remarks>
        Public Property MessageDataLength() As Integer
            Get
                Return m_MessageDataLength
            End Get
            Private Set(ByVal value As Integer)
                m_MessageDataLength = value
            End Set
        End Property

        Private doNotAccessBytesLastReadCount As Integer
        ''' <summary>
        ''' Gets or Sets the length of a new message that have been added to the message. The proc also invoke a call to increment the diaplacement index. 
        ''' </summary>
        ''' <value>The number of bytes added.</value>
        ''' <returns>The number of bytes that was added during adding new data to the message.</returns>
        ''' <remarks>As the buffer can contain many message, a displacement index tells how many bytes have already been buffered to the buffer. 
        ''' This index is maintained by changing the value of the number of bytes last read. As a side affect, before leaving the setter,all data with index [lengthRecived to max(indexOfLastReadByte,indexOfFirstByteAfterTenthousand)] is deleted. 
        ''' If this was not done, streams woud be unable to send or receive data at the same time, and the display index would imidietly reach the end of the buffer - literally.</remarks>
        Public Property BytesLastReadCount() As Integer
            Get
                Return Me.doNotAccessBytesLastReadCount
            End Get
            Set(ByVal value As Integer)
                Me.doNotAccessBytesLastReadCount = value
                ' Each set adds value to the index; it does not replace it. For example, index 7
                ' plus a read of 100 gives index 107 and a data length of 100.
                Me.IncrementDisplacementIndex(value)
            End Set
        End Property

        ''' <summary>
        ''' This property represents the last free byte in the message. The next message written to the buffer will be with buffer(DisplacementIndex+1).
        ''' Since the DisplacementIndex is incremended in the BytesSentCount, only this value be accessed outside this class.
        ''' </summary>
        ''' <returns>An INT32 integer indicating the last free byte in the message.</returns>
        ''' <remarks>Works like a pointer, ponite to the last free byte in the message.</remarks>
        Private m_DisplacementIndex As Integer
        ''' <summary>
        ''' The next byte is written at this index. It is changed only by Initialize,
        ''' EraseMessageData and IncrementDisplacementIndex.
        ''' </summary>
        Public Property DisplacementIndex() As Integer
            Get
                Return Me.m_DisplacementIndex
            End Get
            Private Set(ByVal value As Integer)
                Me.m_DisplacementIndex = value
            End Set
        End Property

        ''' <summary>
        ''' The last array that was used to store this message.
        ''' </summary>
        ''' <remarks>2 bytes is used to store the length of the message as an unsigned integer, and every bytes until the max length of the message. In addition to the Max MessageLength bytes and 2 bytes, 5 peaces of protocol information bytes are written as part of the message.</remarks>
        Private m_FullMessage() As Byte
        ''' <summary>
        ''' The same array is kept for the life of the object and reused through the pool.
        ''' </summary>
        Public Property FullMessage() As Byte()
            Get
                Return Me.m_FullMessage
            End Get
            Private Set(ByVal value() As Byte)
                Me.m_FullMessage = value
            End Set
        End Property

#End Region

#Region "New and Dispose"

        Public Sub New()
            MyBase.New()
            Me.Initialize()
        End Sub

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Returns the data of this message, not including information about command and message protocol length.
        ''' </summary>
        ''' <value>Not using value</value>
        ''' <returns>The data contained in the message.</returns>
        ''' <remarks>Returnes an NEW byte array with oinly the message data.</remarks>
        Public ReadOnly Property MessageData() As Byte()
            Get
                ' With no data this returns Nothing, not an empty array. Otherwise it returns a
                ' new array that later writes do not affect.
                If Me.MessageDataLength = 0 Then Return Nothing
                Dim returnAblebyteArray(Me.MessageDataLength - 1) As Byte
                Array.Copy(Me.FullMessage, MessageManager.ProtocalLengthOfOverhead, returnAblebyteArray, 0, Me.MessageDataLength)
                Return returnAblebyteArray
            End Get

        End Property


        ''' <summary>
        ''' The index is not checked against the buffer size. Staying within 8000 is up to the
        ''' caller.
        ''' </summary>
        Public Sub IncrementDisplacementIndex(ByVal incrementBy As Integer)
            Me.DisplacementIndex = Me.DisplacementIndex + incrementBy
            ' While the index is still inside the header, for example 0 after Initialize, the
            ' difference is negative and is clamped to 0.
            Me.MessageDataLength = Me.DisplacementIndex - MessageManager.ProtocalLengthOfOverhead
            'Ensure that the message data length is not corrupted
            If Me.MessageDataLength < 0 Then Me.MessageDataLength = 0
        End Sub

        Public Sub StoreNewMessageLength()
            ' The 2 length bytes do not count themselves. Index 11 stores a length of 9.
            Dim obtainedMessageLength As Int16 = CShort(Me.DisplacementIndex - MessageManager.ProtocolLengthOfMessageLength)
            Dim bytesToWrite() As Byte = BitConverter.GetBytes(obtainedMessageLength)
            Array.Copy(bytesToWrite, 0, Me.FullMessage, 0, bytesToWrite.Length)
        End Sub

        Public Sub EraseMessageData()
            Me.DisplacementIndex = 0
            ' Resets to an empty message with only the header: index 7, data length 0, stored
            ' length 5. The old data bytes are not zeroed.
            Me.IncrementDisplacementIndex(MessageManager.ProtocalLengthOfOverhead)
            Me.StoreNewMessageLength()
        End Sub

        Public Sub Initialize()
            'Initilizes the message to store new data, prepare it to be sent if it contains data.
            If Me.FullMessage Is Nothing Then Me.FullMessage = New Byte(MessageManager.MessageLengthInBytes - 1) {}
            ' Because this setter adds 0, it leaves the index unchanged. The two lines below then
            ' reset the index and the data length.
            Me.BytesLastReadCount = 0
            Me.DisplacementIndex = 0
            Me.MessageDataLength = 0
        End Sub

        Public Sub WriteToData(ByVal bytesToWrite() As Byte, ByVal numberOfBytes As Integer)
            ' Writes at the current index. Array.Copy throws ArgumentException if the data would
            ' run past the 8000-byte buffer.
            Array.Copy(bytesToWrite, 0, Me.FullMessage, Me.DisplacementIndex, numberOfBytes)
            Me.IncrementDisplacementIndex(numberOfBytes)
            Me.StoreNewMessageLength()
        End Sub
        ''' <summary>
        ''' Writes the provided byte array to the buffer.
        ''' </summary>
        ''' <param name="bytesToWrite">The bytes to be written</param>
        ''' <remarks>Can only be used if ALL the bytes in the array should be written to the array. Any bytes in the array after
        ''' the end of the provided data MUST be set to 0, unless the provided numberOfBytes variable is set to the ACTUAL numberOfBytes in the array.</remarks>
        Public Sub WriteToData(ByVal bytesToWrite() As Byte)
            ' The whole array is written. The index and the stored length grow by its length, for
            ' example 4 bytes for an Int32 port.
            Array.Copy(bytesToWrite, 0, Me.FullMessage, Me.DisplacementIndex, bytesToWrite.Length)
            Me.IncrementDisplacementIndex(bytesToWrite.Length)
            Me.StoreNewMessageLength()
        End Sub

#End Region
    End Class
End Namespace

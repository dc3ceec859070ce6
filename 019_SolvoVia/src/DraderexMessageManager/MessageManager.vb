Namespace DraderexMessageManager
    ''' <summary>
    ''' A process-wide pool of Message objects. Each Message keeps its 8000-byte buffer, so reuse
    ''' avoids allocating a new array for every read.
    ''' </summary>
    Public NotInheritable Class MessageManager
        'Maintains a pool of message objects that can be used by allocating
        ''' <summary>
        ''' Maintains a pool of message object that can be used by this program.
        ''' </summary>
        ''' <remarks>A non inheritable class used to mointain a pool of message objects that can be reused once they are no longer used.</remarks>
        Private Sub New() : End Sub

#Region "Globals"
        ''' <summary>
        ''' Created when the class is initialized.
        ''' </summary>
        Private Shared m_messagePool As New List(Of Message)

        ''' <summary>
        ''' Intializes a list that will contain the instances of message objects not in use by the program.
        ''' </summary>
        ''' <value>All objects will be rereated on application launch, and shortly after all the threads and classes have been created.</value>
        ''' <returns>A reference to a list of messages</returns>
        ''' <remarks>This is used to store a pool of message objects that can be reused by the messasge manager class.</remarks>
        Friend Shared ReadOnly Property MessagePool() As List(Of Message)
            Get
                If m_messagePool Is Nothing Then
                    m_messagePool = New List(Of Message)
                End If
                Return m_messagePool
            End Get
        End Property


#End Region


#Region "Variables and Constants"

        '---------- Maximum Message Length Variables ------
        ''' <summary>
        ''' The length of the message length bytes at the beginning of every message
        ''' </summary>
        ''' <remarks>The message lenght is used to ensure the que is protocol serialized and that a complete message exists.</remarks>
        Public Const ProtocolLengthOfMessageLength As Integer = 2

        '4 bytes to store sequence number
        '1 byte to store command code and channel number
        '2 bytes to store message length in the beginning the message - A constant is defined above!!!
        Public Const ProtocalLengthOfOverhead As Integer = 4 + 1 + ProtocolLengthOfMessageLength
        ''' <summary>
        ''' Each buffer holds 8000 bytes, 7 of them overhead, leaving 7993 data bytes.
        ''' </summary>
        Public Const MessageLengthInBytes As Integer = 8000

#End Region

        ''' <summary>
        ''' Retrieves a message from the message manager for use.
        ''' </summary>
        ''' <returns>A reference to a message object that can be used.</returns>
        ''' <remarks>Retrieves any available message object from the message pool, or if none are available, a new instance is created.</remarks>
        Public Shared Function GetAvailableMessage() As Message
            ' The list is created when the class is initialized, so m_messagePool below
            ' is never Nothing.
            SyncLock MessagePool
                ' An empty pool yields a new Message, so the pool has no upper size and grows to
                ' the peak number in use.
                If m_messagePool.Count = 0 Then
                    Return New Message
                Else
                    ' Taking from the end makes removal cheap. Initialize keeps the old buffer
                    ' bytes, so callers must call EraseMessageData before writing.
                    Dim messageToUse = m_messagePool(m_messagePool.Count - 1)
                    messageToUse.Initialize()
                    m_messagePool.RemoveAt(m_messagePool.Count - 1)
                    Return messageToUse
                End If
            End SyncLock
        End Function

        ''' <summary>
        ''' Returns a message to the message pool.
        ''' </summary>
        ''' <param name="messageToReturn">The message that should be returned to the pool.</param>
        ''' <remarks>After returing the message to the pool, the value of the parameter messageToReturn is set to nothing to prevent it from being used unless the message is reallocated from the pool.</remarks>
        Public Shared Sub ReturnMessageToPool(ByRef messageToReturn As Message)
            ' Each message must be returned exactly once. The pool does not check for duplicates,
            ' and a duplicate entry would be handed to two users.
            SyncLock MessagePool
                Dim tempMessage = messageToReturn
                'Releaes the referenc of the message in all scopes outside this method, the actual reference contained in the function is still 
                'existing and will be deleted immedietly when this method ends. The referenced object is kept by making the message pool hold a reference to the object.
                messageToReturn = Nothing
                ' After this the pool owns the message, and the caller's variable has been cleared
                ' through ByRef.
                m_messagePool.Add(tempMessage)
            End SyncLock
        End Sub

    End Class
End Namespace

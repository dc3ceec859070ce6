Imports System.ComponentModel
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports Draderex.Utils
Imports System.IO
Public Class AMSTCPClient
    Inherits AMSThread

#Region "Private Class Members"
    Private mDisposed As Boolean

    ' The number of errors Connecting to the Server.
    Private mErrorCount As Integer

#Region "Connection Members"
    Private mAMSPrivateTCPClient As AMSPrivateTCPClient

    Private mipeServer As IPEndPoint

    ' The network stream is used to read and write data to the TCP socket.
    Private mNetworkStream As NetworkStream

    ' The IP address of the remote server.
    Private mstrIPAddress As String

    ' The port on which the trigger server is listening.
    Private mintPort As Integer

    ' The interval (ms) between connection attempts
    Private mintRetryConnectionInterval As Integer

    ' The maximum number of connection attempts
    Private mintMaxAttempts As Integer

    ' The actual number of connection attempts
    Private mintActualAttempts As Integer
#End Region
#Region "Socket Option Variables"
    Private mConnectedSocket As Socket
    Private mblnDataAvailableNotification As Boolean = True
#End Region


    ''' <summary>
    ''' -1 means no socket error code was available.
    ''' </summary>
    Private mintNetworkFailureErrorCode As Integer = -1

#Region "Byte Queue Reader Members"
    Private WithEvents mInputByteQueue As New AMSByteQueue
#End Region

    Private mWriterThread As AMSTCPWriterThread
    Private mblnAsynchronousWrite As Boolean = False
    Private mareWaitingForData As New AutoResetEvent(False)
    ''' <summary>
    ''' This starts signalled so WaitForData throws AMSCoreTerminateThreadException at once, rather
    ''' than blocking, when the reader thread is not running. RunThread resets it on start and sets
    ''' it again on exit.
    ''' </summary>
    Private mareThreadTerminated As New ManualResetEvent(True)

    'initialise EventQueueManagerThread - used for events generated in this class
    Private mEventQueueManagerThread As New EventQueueManagerThread

    'consolidate data before write to preserve packets
    Private mOutputBuffer As OutputBuffer
    Private mblnBufferOutputData As Boolean = False
    Private mblnFlushingData As Boolean = False

    Private mintFailureReconnectionPort As Integer = -1

    Private mCancel As Boolean

#Region "Stats"
    'Total bytes sent and recieved. Alerts used to monitor bandwidth.
    Private mTotalBytesSent As Long
    Private mBytesSent As Long

    Private mBytesRead As Integer

#End Region

#End Region

#Region "Constants"
    Public Const WAIT_FOR_DATA_ANY As Integer = 1
    ''' <summary>
    ''' These are array positions in WaitForData's handle array and must match how that array is
    ''' filled.
    ''' </summary>
    Private Const WAITING_FOR_DATA_INDEX As Integer = 0
    Private Const THREAD_TERMINATED_INDEX As Integer = 1

    Public Const DEFAULT_RETRY_INTERVAL As Integer = 60000
    Public Const MAX_ATTEMPTS_INFINITE As Integer = -1

    ''' <summary>
    ''' One size is shared by the read chunk, the socket send and receive buffers, and the
    ''' OutputBuffer block. Changing it changes all three.
    ''' </summary>
    Private Const BYTE_BUFFER_SIZE As Integer = 1300

#End Region

#Region "Public Class Events"

#Region "Delegates"
    Public Delegate Sub BeforeConnectEventHandler()
    Public Delegate Sub WaitingToRetryConnectionEventHandler()
    Public Delegate Sub ConnectedToServerEventHandler()
    Public Delegate Sub MaximumConnectionAttemptsEventHandler()
    Public Delegate Sub PeerDisconnectedEventHandler()
    Public Delegate Sub NetworkFailureEventHandler()
    Public Delegate Sub DataAvailableEventHandler()
    Public Delegate Sub DataSentEventHandler(intNoOfBytesSent As Integer)
#End Region

#Region "Events"
    Public Event BeforeConnect As BeforeConnectEventHandler
    Public Event WaitingToRetryConnection As WaitingToRetryConnectionEventHandler

    Public Event ConnectedToServer As ConnectedToServerEventHandler

    Public Event MaximumConnectionAttempts As MaximumConnectionAttemptsEventHandler
    Public Event PeerDisconnected As PeerDisconnectedEventHandler
    Public Event NetworkFailure As NetworkFailureEventHandler
    Public Event DataAvailable As DataAvailableEventHandler
    Public Event DataSent As DataSentEventHandler
#End Region

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Creates a new TCP/IP network client.  
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Try
            ' The event queue thread is started here so events can be queued as soon as RunThread
            ' begins.
            mEventQueueManagerThread.StartThread("")

            mWriterThread = New AMSTCPWriterThread(Me)

            mintRetryConnectionInterval = DEFAULT_RETRY_INTERVAL
            mintMaxAttempts = MAX_ATTEMPTS_INFINITE
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.New.", ex)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Initialise a TCP client object.
    ''' </summary>
    ''' <param name="s">Socket.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal s As Socket)
        Try
            ' This socket is used in place of ConnectToServer when RunThread starts.
            mConnectedSocket = s

            mEventQueueManagerThread.StartThread("")

            mWriterThread = New AMSTCPWriterThread(Me)

            mintRetryConnectionInterval = DEFAULT_RETRY_INTERVAL
            mintMaxAttempts = MAX_ATTEMPTS_INFINITE
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.New.", ex)
            Throw ex
        End Try
    End Sub
#End Region

#Region "Public Class Methods"

#Region "Stats"

    Public Property Cancel() As Boolean
        Get
            Return mCancel
        End Get
        Set(ByVal Value As Boolean)
            mCancel = Value
        End Set
    End Property


    ''' <summary>
    '''  Total bytes sent since AMS Client instantiated.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TotalBytesSent() As Long
        Get
            Return mTotalBytesSent
        End Get
        Set(ByVal value As Long)
            mTotalBytesSent = value
        End Set
    End Property


#End Region


#Region "Socket Options"

    ''' <summary>
    ''' Disable Nagle's Algorythm on this socket. The Socket.NoDelay option improves overall performance but may slightly increase CPU utilization.
    ''' When the NoDelay option is set to False (default), the data is first buffered until a maximum segment size (MSS) or full-sized frame is ready to send.
    ''' When the NoDelay option is set to True, the socket implementation sends buffers on the send call.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend Property NoDelay() As Boolean
        Get
            Return mAMSPrivateTCPClient.NoDelay
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' The setter logs and ignores the value when there is no client, for example
                ' before connecting or after FreeResources.
                If mAMSPrivateTCPClient Is Nothing Then
                    GarreFenDlg.LogMessage("An exception has occurred in AMSTCPClient.NoDelay.")
                    Exit Property
                End If

                mAMSPrivateTCPClient.NoDelay = Value
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.NoDelay.", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Enable asynchronous writes on socket. If this is true then all writes add data to an  output queue and do not block. If this is false then writes block until data is written to the underlying stream.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <DefaultValue(False), Description("Enable asynchronous writes on socket."), Browsable(True)> _
    Public Property AsynchronousWrite() As Boolean
        Get
            Return mblnAsynchronousWrite
        End Get
        Set(ByVal Value As Boolean)
            Try
                mblnAsynchronousWrite = Value
                ' Without a connected client only the flag is stored. RunThread starts the writer
                ' thread later if the flag is set.
                If mAMSPrivateTCPClient Is Nothing Then Exit Property
                If mAMSPrivateTCPClient.Connected Then
                    If Not mWriterThread Is Nothing Then
                        If mblnAsynchronousWrite Then
                            mWriterThread.StartThread("")
                        Else
                            mWriterThread.StopThread(5000)
                        End If
                    End If
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.AsynchronousWrite.", ex)
            End Try
        End Set
    End Property

#End Region


#Region "Connection"

    ''' <summary>
    ''' Connection status of the socket.
    ''' </summary>
    ''' <value>TrueFalse</value>
    ''' <remarks></remarks>
    <Browsable(False), Description("Connection status of the socket.")> _
    Public ReadOnly Property Connected() As Boolean
        Get
            Try
                ' False before the first connection and after FreeResources.
                If mAMSPrivateTCPClient Is Nothing Then
                    Return False
                End If

                Return mAMSPrivateTCPClient.Connected
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.Connected.", ex)
                Return False
            End Try
        End Get
    End Property

    <Browsable(True), Description("The server's IP Address to which to connect.")> _
    Public Property IPAddressString() As String
        Get
            Return mstrIPAddress
        End Get

        Set(ByVal Value As String)
            mstrIPAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' The server's port on which to connect.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(True), DefaultValue(0), Description("The server's port on which to connect.")> _
    Public Property Port() As Integer
        Get
            Return mintPort
        End Get

        Set(ByVal Value As Integer)
            mintPort = Value
        End Set
    End Property


    ''' <summary>
    ''' Added due to a premature socket closing issue. If an open connection fails then try opening a Socket on this port
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property FailureReconnectionPort() As Integer
        Get
            Return mintFailureReconnectionPort
        End Get
        Set(ByVal Value As Integer)
            mintFailureReconnectionPort = Value
        End Set
    End Property


    ''' <summary>
    ''' The interval between connection attempts. This is used when the connection is closed. The TCP client constantly attempts to rconnect to the server. Opening a new connection on close is required for trigger sockets.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(True), DefaultValue(DEFAULT_RETRY_INTERVAL), _
    Description("The interval (ms) between connection attempts.")> _
    Public Property RetryConnectionInterval() As Integer
        Get
            Return mintRetryConnectionInterval
        End Get
        Set(ByVal Value As Integer)
            mintRetryConnectionInterval = Value
        End Set
    End Property

    ''' <summary>
    ''' Maximum number of connection attempts.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(True), DefaultValue(AMSTCPClient.MAX_ATTEMPTS_INFINITE), _
    Description("The maximum number of connection attempts at the specifed interval.")> _
    Public Property MaxAttempts() As Integer
        Get
            Return mintMaxAttempts
        End Get
        Set(ByVal Value As Integer)
            mintMaxAttempts = Value
        End Set
    End Property

    ''' <summary>
    ''' The actual number of connection attempts.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False), Description("The actual number of connection attempts.")> _
    Public ReadOnly Property ActualAttempts() As Integer
        Get
            Return mintActualAttempts
        End Get
    End Property


    ''' <summary>
    '''This property returns the number of bytes available for reading from the queue.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False), Description("The number of bytes available for reading from the queue.")> _
    Public ReadOnly Property BytesAvailable() As Integer
        Get
            Try
                ' Returns 0 after FreeResources has released the queue.
                If IsNothing(mInputByteQueue) Then Return 0
                Return mInputByteQueue.Count
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.BytesAvailable.", ex)
            End Try
        End Get
    End Property

    ''' <summary>
    '''  Total bytes sent since AMS Client instantiated.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False), Description("The number of bytes sent.")> _
    Property BytesSent() As Long
        Get
            Return mBytesSent
        End Get
        Set(ByVal value As Long)
            mBytesSent = value
        End Set
    End Property

    ''' <summary>
    ''' Notification that  data is available in the byte queue. OnDataAvailable method is called when data is available in the byte queue.
    ''' If the DataAvailableNotification flag is invoked then the DataAvailable event is raised.
    ''' If using the OnDataAvailable method is not  used then the OLReaderQueue.WaitForReadData method can be called to wait until the required number of bytes are in the queue.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(True), Browsable(True), Description("OnDataAvailable method is called when data is available in the byte queue.")> _
    Public Property DataAvailableNotification() As Boolean
        Get
            Return mblnDataAvailableNotification
        End Get
        Set(ByVal Value As Boolean)
            mblnDataAvailableNotification = Value
        End Set
    End Property

    ''' <summary>
    ''' Specify a Network failure code and whether the local client or server exits. This can be viewd intthe NetworkFailure event handler.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NetworkFailureErrorCode() As Integer
        Get
            Return mintNetworkFailureErrorCode
        End Get
    End Property


#End Region
    ''' <summary>
    ''' This method waits for the required number of bytes to be in the queue. If the method is called with no parameters then it waits for any number of bytes to be in the queue. This method returns the number of bytes in the queue.
    ''' </summary>
    ''' <param name="intNoOfBytes">Number of bytes for which to wait, default 1</param>
    ''' <param name="intTimeout">Max msec to wait for data, default -1</param>
    ''' <returns></returns>
    ''' <remarks>Can return false if there was not enough data before the TimeOut. Throws AmsCoreTerminateThreadException or AMSException</remarks>
    Public Function WaitForData(Optional ByVal intNoOfBytes As Integer = 1, Optional ByVal intTimeout As Integer = System.Threading.Timeout.Infinite) As Boolean
        Dim blnReady As Boolean = False
        Try
            ' A timeout of 0 only polls the queue and never blocks. A byte count of 0 or less is
            ' always satisfied.
            If intNoOfBytes <= 0 Then Return True
            If mInputByteQueue Is Nothing Then Throw New AMSCoreTerminateThreadException("AMSTCPClient.WaitForData")
            If intTimeout = 0 Then
                If (intNoOfBytes <= mInputByteQueue.Count) Then Return True
                Return False
            End If

            If intNoOfBytes <= mInputByteQueue.Count Then Return True

            Dim dtmLastCheck = cUtils.GetDateTime
            Dim waitHandleArray(0 To 1) As WaitHandle
            waitHandleArray(WAITING_FOR_DATA_INDEX) = mareWaitingForData
            waitHandleArray(THREAD_TERMINATED_INDEX) = mareThreadTerminated

            Dim intLocalIndex As Integer

            ' A timeout of -1 waits forever. A positive timeout is a budget that shrinks by the
            ' time spent in each wake-up. For example, 1000 ms with a wake after 300 ms and too
            ' few bytes leaves 700 ms for the next wait.
            While (intTimeout > 0) Or (intTimeout = System.Threading.Timeout.Infinite)
                ' WaitAny reports the lowest signalled index, so queued data is checked before
                ' termination when both are set.
                intLocalIndex = WaitHandle.WaitAny(waitHandleArray, intTimeout, False)
                Select Case intLocalIndex
                    Case WaitHandle.WaitTimeout
                        Return False

                    Case WAITING_FOR_DATA_INDEX
                        'we'll check for data below

                    Case THREAD_TERMINATED_INDEX
                        Throw New AMSCoreTerminateThreadException("AMSTCPClient.WaitForData")
                End Select
                If intNoOfBytes <= mInputByteQueue.Count Then Return True

                If intTimeout <> System.Threading.Timeout.Infinite Then
                    'if a timeout was specified then see if we need to wait any longer
                    'otherwise "loop"
                    Dim dtmNow = cUtils.GetDateTime
                    intTimeout -= CInt(dtmNow.Subtract(dtmLastCheck).TotalMilliseconds)
                    dtmLastCheck = dtmNow

                    If intTimeout <= 0 Then Return False
                End If

            End While
        Catch ex As AMSCoreTerminateThreadException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' This method reads the data returned from the server.
    ''' </summary>
    ''' <param name="intNoOfBytes">Number of bytes, default 2147483647</param>
    ''' <remarks>Throws exception of type AMSException</remarks>
    Public Function ReadData(Optional ByVal intNoOfBytes As Integer = Int32.MaxValue) As Byte()
        Try
            ' Returns Nothing when nothing is requested or queued. A request larger than the queue
            ' returns everything queued.
            If intNoOfBytes <= 0 Then Exit Function
            If mInputByteQueue Is Nothing OrElse mInputByteQueue.Count <= 0 Then Exit Function

            If intNoOfBytes > mInputByteQueue.Count Then
                Return mInputByteQueue.DequeueAll
            Else
                Return mInputByteQueue.Dequeue(intNoOfBytes)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.ReadData.", ex)
            Throw ex
        End Try
    End Function

#Region "Buffer Output Data"

    ''' <summary>
    ''' When True the output data is buffered and (if possible) written when the first packet is sent by OpenLink
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(True), DefaultValue(False), Description("The output data is buffered.")> _
    Public Property BufferOutputData() As Boolean
        Get
            Return mblnBufferOutputData
        End Get
        Set(ByVal Value As Boolean)
            Try
                mblnBufferOutputData = Value
                If mblnBufferOutputData Then
                    If IsNothing(mOutputBuffer) Then
                        mOutputBuffer = New OutputBuffer(Me)
                    End If
                Else
                    ' Turning buffering off discards any bytes still in the buffer without sending
                    ' them.
                    mOutputBuffer = Nothing
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.BufferOutputData.", ex)
            End Try
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Flush  the data in the BufferOutputData buffer, used with the BufferOutPutData property.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FlushBufferedData(Optional ByVal intTimeout As Integer = 0)
        Try

            If Not IsNothing(mOutputBuffer) Then
                mOutputBuffer.Flush(intTimeout)
            End If
        Catch ex As IOException
            ' IO errors from the flush are reported and not rethrown. Other errors are rethrown.
            GarreFenDlg.ShowError("An IO exception has occurred in AMSTCPClient.FlushBufferedData.", ex)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.FlushBufferedData.", ex)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Resets the data in the BufferOutputData buffer, used with the BufferOutPutData property.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetBufferedData()
        Try

            If Not IsNothing(mOutputBuffer) Then
                mOutputBuffer.Reset()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.ResetBufferedData.", ex)
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This method is used to send data to the server.
    ''' </summary>
    ''' <param name="bytes">Data to write</param>
    ''' <param name="intTimeout"></param>
    ''' <remarks>Throws AmsException</remarks>
    Public Sub WriteData(ByVal bytes() As Byte, Optional ByVal intTimeout As Integer = 0)
        Try
            '*******************************************************
            'Do not continue if no data 
            If IsNothing(bytes) Then Exit Sub
            If bytes.Length = 0 Then Exit Sub
            '*******************************************************

            '*******************
            'LONG INTEGER
            If mBytesSent + bytes.Length > Int64.MaxValue Then
                mBytesSent = 0
            End If
            If Not mblnFlushingData Then mBytesSent += bytes.Length
            '*******************


            'To preserve data packet integrity we can buffer output data until required for a read. Then if supported all written data can be sent first.
            'NB - only do this if explicitly stated or required by connected object (e.g. Serial Port)

            If mblnBufferOutputData Then
                ' mblnFlushingData is True only while OutputBuffer.Flush calls back into
                ' WriteData. That lets the flushed bytes reach the socket instead of going back
                ' into the buffer.
                If Not mblnFlushingData Then
                    mOutputBuffer.Write(bytes, intTimeout)
                    Exit Sub
                End If
            End If

            ' A timeout of 0 means hand the data to the writer thread and return at once. With
            ' AsynchronousWrite off there is no blocking fallback, so the call throws.
            If intTimeout = 0 Then
                If mblnAsynchronousWrite Then
                    mWriterThread.WriteData(bytes)
                    Exit Sub
                Else
                    Throw New AMSCoreException("Asynchronous writes are not enabled.", "AMSTCPClient.WriteData")
                End If
            End If

            ' With no stream, for example before connecting or after FreeResources, the bytes are
            ' dropped without an exception, but mBytesSent has already counted them.
            If Not mNetworkStream Is Nothing Then
                Dim iasyncResult As IAsyncResult = mNetworkStream.BeginWrite(bytes, 0, bytes.Length, AddressOf AsyncWriteCallback, Nothing)
                ' The write keeps running after the timeout. The caller gets
                ' AMSCoreTimeoutException, and EndWrite is never called for it.
                If Not iasyncResult.AsyncWaitHandle.WaitOne(intTimeout, False) Then
                    Throw New AMSCoreTimeoutException("AMSTCPClient.WriteData")
                End If
                ' EndWrite rethrows any I/O error from the write, so the total below is only
                ' updated for writes that completed.
                mNetworkStream.EndWrite(iasyncResult)

                'Only add to the TotalBytesSent if not raising an AMS exception
                ' This is handled by the ACF, but makes it too difficult to unit test or re-use the
                ' MileVan.
                '*****************************************
                If mTotalBytesSent + bytes.Length <= Int64.MaxValue Then
                    mTotalBytesSent += bytes.Length
                Else
                    mTotalBytesSent = 0
                End If
                '*****************************************
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Byte Queue Reader Event Procedures"
    Private Sub mInputByteQueue_DataAvailable() Handles mInputByteQueue.DataAvailable
        Try

            ' Signalled before the event is queued so a blocked WaitForData wakes even when
            ' DataAvailableNotification is False.
            mareWaitingForData.Set()

            If mblnDataAvailableNotification Then
                ' Queued on the event thread so handlers never run on the socket reader thread.
                mEventQueueManagerThread.AddEvent(AddressOf OnDataAvailableWaitCallback, Me)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.mInputByteQueue_DataAvailable.", ex)
        End Try
    End Sub
#End Region

#Region "Disposal"
    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        Try
            ' mDisposed is set first so a connection retry loop still running stops at its next
            ' attempt.
            If HasBeenDisposed Then Exit Sub
            If blnDisposing Then
                mDisposed = True

                GarreFenDlg.LogMessage("AMSTCPClient.Disposed (AMSThreadID = " & AMSThreadID & "; Port = " & mintPort & "): start disposing")
                ' The reader thread is stopped before the writer thread, event queue and wait
                ' handles are released, because it still uses them.
                StopThread(5000)
                FreeResources()

                If Not mWriterThread Is Nothing Then
                    mWriterThread.Dispose()
                    mWriterThread = Nothing
                End If

                mEventQueueManagerThread.Dispose()
                mEventQueueManagerThread = Nothing

                mInputByteQueue = Nothing

                mareWaitingForData.Close()
                mareWaitingForData = Nothing

                mareThreadTerminated.Close()
                mareThreadTerminated = Nothing

                mConnectedSocket = Nothing
                GarreFenDlg.LogMessage("AMSTCPClient.Disposed (AMSThreadID = " & AMSThreadID & "; Port = " & mintPort & "): finished disposing")
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.Dispose.", ex)
        Finally
            Call MyBase.Dispose(blnDisposing)
        End Try
    End Sub
#End Region

#Region "AMSThread Methods"
    Protected Overrides Sub RunThread()
        Try

            ' Reset here so WaitForData callers block for data while this thread runs.
            mareThreadTerminated.Reset()
            'The TCP/IP socket connection to the remote server has
            'already been made.
            If Not mConnectedSocket Is Nothing Then
                If mAMSPrivateTCPClient Is Nothing Then
                    mAMSPrivateTCPClient = New AMSPrivateTCPClient(mConnectedSocket)
                    mNetworkStream = mAMSPrivateTCPClient.GetStream
                End If
            Else
                'Not using an already connected socket, so create a new connection and connect to the remote server.
                ConnectToServer()
            End If

            ' AMS Writer Thread.
            If mblnAsynchronousWrite Then
                mWriterThread.StartThread("")
            End If

            ' Start reading from the TCP Socket synchronously. If asynchronous
            ' reading is preferred, then direct calls to BeginRead can be made.
            ' This approach allows a single thread to block with the WaitHandle
            ' returned BeginRead.
            AsynchronousRead()
        Catch ex As AMSCoreTerminateThreadException
            'Just exit the loop. 
        Catch ex As AMSCoreMaxConnectionAttemptsException
            ' Raised directly on this thread rather than through the event queue.
            OnMaximumConnectionAttempts()
        Catch ex As System.NullReferenceException
            'Ignore exception when an existing connection has been destroyed.  
        Finally
            Try
                FreeResources()
                ' Setting this makes any blocked WaitForData throw
                ' AMSCoreTerminateThreadException.
                mareThreadTerminated.Set()
            Catch ex As System.NullReferenceException
                'Ignore exception when an existing connection has been destroyed.  
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.RunThread.", ex)
            End Try
        End Try
    End Sub

#Region "Event Callbacks"
    ''' <summary>
    ''' Every event goes through the event queue as a shared callback that takes the client as its
    ''' state.
    ''' </summary>
    Private Shared Sub OnBeforeConnectWaitCallback(ByVal state As Object)
        Try
            CType(state, AMSTCPClient).OnBeforeConnect()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnBeforeConnectWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnBeforeConnect()
        Try
            RaiseEvent BeforeConnect()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnBeforeConnect.", ex)
        End Try
    End Sub

    Private Shared Sub OnWaitingToRetryConnectionWaitCallback(ByVal state As Object)
        Try
            CType(state, AMSTCPClient).OnWaitingToRetryConnection()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnWaitingToRetryConnectionWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnWaitingToRetryConnection()
        Try
            RaiseEvent WaitingToRetryConnection()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnWaitingToRetryConnection.", ex)
        End Try
    End Sub

    Private Shared Sub OnConnectedToServerWaitCallback(ByVal state As Object)
        Try
            CType(state, AMSTCPClient).OnConnectedToServer()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnConnectedToServerWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnConnectedToServer()
        Try
            RaiseEvent ConnectedToServer()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnConnectedToServer.", ex)
        End Try
    End Sub

    Private Shared Sub OnMaximumConnectionAttemptsWaitCallback(ByVal state As Object)
        Try
            CType(state, AMSTCPClient).OnMaximumConnectionAttempts()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnMaximumConnectionAttemptsWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnMaximumConnectionAttempts()
        Try
            RaiseEvent MaximumConnectionAttempts()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnMaximumConnectionAttempts.", ex)
        End Try
    End Sub

    Private Shared Sub OnPeerDisconnectedWaitCallback(ByVal state As Object)
        Try
            CType(state, AMSTCPClient).OnPeerDisconnected()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnPeerDisconnectedWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnPeerDisconnected()
        Try
            RaiseEvent PeerDisconnected()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnPeerDisconnected.", ex)
        End Try
    End Sub

    Private Shared Sub OnNetworkFailureWaitCallback(ByVal state As Object)
        Try
            CType(state, AMSTCPClient).OnNetworkFailure()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnNetworkFailureWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnNetworkFailure()
        Try
            RaiseEvent NetworkFailure()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnNetworkFailure.", ex)
        End Try
    End Sub

    Private Shared Sub OnDataAvailableWaitCallback(ByVal state As Object)
        Try
            CType(state, AMSTCPClient).OnDataAvailable()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnDataAvailableWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnDataAvailable()
        Try
            RaiseEvent DataAvailable()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnDataAvailable.", ex)
        End Try
    End Sub

    Private Shared Sub OnDataSentWaitCallback(ByVal state As Object)
        Try
            Dim eventData As DataSentEventData = CType(state, DataSentEventData)
            eventData.mAMSTCPClient.OnDataSent(eventData.mintNoOfBytesSent)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnDataSentWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnDataSent(ByVal intNoOfBytesSent As Integer)
        Try
            RaiseEvent DataSent(intNoOfBytesSent)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.OnDataSent.", ex)
        End Try
    End Sub
#End Region
#End Region

#Region "Private Class Methods"

#Region "Connection"
    Protected Sub ConnectToServer()


        ' IPEndPoint(0, 0) binds to any local address on a system-chosen port before connecting.
        If mAMSPrivateTCPClient Is Nothing Then mAMSPrivateTCPClient = New AMSPrivateTCPClient(New IPEndPoint(0, 0))
        ' This is built once per run and cleared in FreeResources, so changes to IPAddressString
        ' or Port take effect on the next run. IPAddress.Parse is outside the retry Try, so a
        ' malformed address is not retried.
        If mipeServer Is Nothing Then mipeServer = New IPEndPoint(IPAddress.Parse(mstrIPAddress), mintPort)
        If mInputByteQueue Is Nothing Then mInputByteQueue = New AMSByteQueue

        ' The attempt count restarts each time the thread connects, so ActualAttempts describes
        ' only the current run.
        mintActualAttempts = 0

        ' And binds tighter than Or, so this loops while attempts remain or while MaxAttempts is
        ' MAX_ATTEMPTS_INFINITE. A MaxAttempts of 0 makes no attempt and goes straight to
        ' AMSCoreMaxConnectionAttemptsException.
        While (mintActualAttempts < mintMaxAttempts) And (mintMaxAttempts <> MAX_ATTEMPTS_INFINITE) Or (mintMaxAttempts = MAX_ATTEMPTS_INFINITE)
            Try
                ' Returning here leaves no stream. AsynchronousRead then hits a
                ' NullReferenceException, which RunThread ignores.
                If mCancel Or mDisposed Then Exit Sub
                ' BeforeConnect is queued on every attempt, not only the first.
                mEventQueueManagerThread.AddEvent(AddressOf OnBeforeConnectWaitCallback, Me)

                mAMSPrivateTCPClient.Connect(mipeServer)

                ' Buffer sizes are set after Connect, on the connected socket.
                mAMSPrivateTCPClient.SendBufferSize = BYTE_BUFFER_SIZE
                mAMSPrivateTCPClient.ReceiveBufferSize = BYTE_BUFFER_SIZE

                mNetworkStream = mAMSPrivateTCPClient.GetStream()

                mEventQueueManagerThread.AddEvent(AddressOf OnConnectedToServerWaitCallback, Me)


                GarreFenDlg.LogMessage("AMSTCPClient.ConnectToServer - Port: " & mintPort)
                Exit Sub
            Catch ex As Exception
                If Not mipeServer Is Nothing Then
                    If mErrorCount = 0 Then
                        mErrorCount += 1
                    End If
                    GarreFenDlg.LogMessage("AMSTCPClient.ConnectToServer - An exception occurred Connecting to the Server. IP Address: " & _
                                      mipeServer.Address.ToString & ", Port: " & mipeServer.Port & ", AddressFamiliy: " & mipeServer.AddressFamily.ToString() & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                Else
                    GarreFenDlg.LogMessage("AMSTCPClient.ConnectToServer - An exception occurred Connecting to the Server." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                End If

                mintActualAttempts += 1

                ' Exits before the retry wait, so the last failed attempt is not followed by a
                ' pause. For example, MaxAttempts 3 with a 60000 ms interval gives three attempts
                ' and two waits, then the exception.
                If mintActualAttempts >= mintMaxAttempts And Not mintMaxAttempts = MAX_ATTEMPTS_INFINITE Then Exit While

                mEventQueueManagerThread.AddEvent(AddressOf OnWaitingToRetryConnectionWaitCallback, Me)

                ' The result is not acted on. The wait only spaces out the attempts.
                If WaitForEvent(Nothing, mintRetryConnectionInterval) = WaitHandle.WaitTimeout Then

                End If
            End Try
        End While

        'if we get to here then we broke from the loop 'cos mintMaxAttempts was hit
        Throw New AMSCoreMaxConnectionAttemptsException("ZalsaVio.ConnectToServer")
    End Sub
#End Region

#Region "Routines for detecting that a remote disconnection from the TCP/IP server occurred"
    Protected Sub AsynchronousRead()
        While True
            Try
                ' A new array is allocated for each read, so every enqueued chunk has its own
                ' array.
                Dim bytes(BYTE_BUFFER_SIZE - 1) As Byte
                Dim iasyncResult As IAsyncResult = mNetworkStream.BeginRead(bytes, 0, bytes.Length, AddressOf AsyncReadCallback, Nothing)

                ' The WaitForEvent result is not acted on. EndRead below blocks until the read has
                ' completed either way.
                If WaitForEvent(iasyncResult.AsyncWaitHandle, System.Threading.Timeout.Infinite) = THREAD_TERMINATED_INDEX Then
                End If

                Dim intNoOfBytesRead As Integer = mNetworkStream.EndRead(iasyncResult)

                ' A zero-byte read means the peer closed the connection. The loop ends and
                ' RunThread releases the resources.
                If intNoOfBytesRead = 0 Then
                    mEventQueueManagerThread.AddEvent(AddressOf OnPeerDisconnectedWaitCallback, Me)
                    Exit While
                Else
                    ' Trims the 1300-byte buffer to what arrived. For example, 200 bytes read
                    ' gives a 200-element array.
                    ReDim Preserve bytes(intNoOfBytesRead - 1)
                    mInputByteQueue.Enqueue(bytes)
                End If
            Catch ex As IOException
                GarreFenDlg.LogMessage("AMSTCPClient.AsynchronousRead(AMSThreadID = " & AMSThreadID & "; Port = " & mintPort & "): IOException  - " & ex.ToString)
                If Not IsNothing(ex.InnerException) Then
                    If TypeOf ex.InnerException Is SocketException Then
                        ' Stored before NetworkFailure is queued so its handlers can read
                        ' NetworkFailureErrorCode. The value is -1 when there is no socket error
                        ' code.
                        mintNetworkFailureErrorCode = CType(ex.InnerException, SocketException).ErrorCode
                    Else
                        mintNetworkFailureErrorCode = -1
                    End If
                Else
                    mintNetworkFailureErrorCode = -1
                End If

                mEventQueueManagerThread.AddEvent(AddressOf OnNetworkFailureWaitCallback, Me)
                ' RunThread does not catch IOException. It leaves the thread after FreeResources
                ' and the terminated signal run in the Finally.
                Throw ex
            Catch ex As Exception
                If Not TypeOf ex Is AMSCoreTerminateThreadException Then
                    GarreFenDlg.LogMessage("AMSTCPClient.AsynchronousRead(AMSThreadID = " & AMSThreadID & "; Port = " & mintPort & "): Exception  - " & ex.ToString)
                End If
                Throw ex
            End Try
        End While
    End Sub

    Private Sub AsyncReadCallback(ByVal ar As IAsyncResult)

    End Sub

    Protected Sub zzAsynchronousRead()
        Try
            Try
                If mNetworkStream.CanRead Then
                    Dim bytes(BYTE_BUFFER_SIZE - 1) As Byte
                    'do an asynchronous read on the stream
                    Dim iasyncResult As IAsyncResult = mNetworkStream.BeginRead(bytes, 0, bytes.Length, AddressOf AsyncRead2CallBack, mNetworkStream)

                    If WaitForEvent(iasyncResult.AsyncWaitHandle, System.Threading.Timeout.Infinite) = THREAD_TERMINATED_INDEX Then

                    End If

                    If mBytesRead > 0 Then
                        ReDim Preserve bytes(mBytesRead - 1)
                        mInputByteQueue.Enqueue(bytes)
                    Else
                        mEventQueueManagerThread.AddEvent(AddressOf OnPeerDisconnectedWaitCallback, Me)
                    End If
                Else
                    GarreFenDlg.LogMessage("Failed to read from NetworkStream! AmsTCPClient.AsynchronousRead2")
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in AsynchronousRead2.", ex)
            End Try
        Finally

        End Try
    End Sub

    Private Sub AsyncRead2CallBack(ByVal ar As IAsyncResult)
        Try

            Dim stream As NetworkStream = CType(ar.AsyncState, NetworkStream)

            Dim bytes As Byte()

            ' This string is never filled before it is logged.
            Dim strBytesRead As String = ""

            mBytesRead = stream.EndRead(ar)


            'in case we lost bytes read while the stream was open
            While stream.DataAvailable

                stream.BeginRead(bytes, 0, bytes.Length, AddressOf AsyncRead2CallBack, stream)
            End While

            GarreFenDlg.LogMessage("Bytes Read: " & strBytesRead)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AsyncRead2CallBack.", ex)
        Finally

        End Try
    End Sub


#End Region

#Region "Free Resources"
    Private Sub FreeResources()
        Try
            ' Clears any stale data signal so it cannot wake a WaitForData after the connection is
            ' gone.
            If Not mareWaitingForData Is Nothing Then
                mareWaitingForData.Reset()
            End If

            ' The writer thread is stopped before the socket closes because it sends on that
            ' socket.
            If Not mWriterThread Is Nothing Then
                mWriterThread.StopThread(5000)
            End If


            If Not mAMSPrivateTCPClient Is Nothing Then
                mAMSPrivateTCPClient.Shutdown()
                mAMSPrivateTCPClient.Close()
                GarreFenDlg.LogMessage("AmsPrivateTCPClient.Close (AMSThreadID = " & AMSThreadID & "; Port = " & mintPort & ")")
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.FreeResources.", ex)
        Finally
            Try
                mAMSPrivateTCPClient = Nothing

                If Not IsNothing(mNetworkStream) Then mNetworkStream = Nothing

                mipeServer = Nothing

                ' Unread input is discarded. ConnectToServer creates a new queue on the next run,
                ' and BytesAvailable reports 0 until then.
                mInputByteQueue = Nothing
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPClient.FreeResources.", ex)
            End Try
        End Try
    End Sub
#End Region

    Private Sub AsyncWriteCallback(ByVal ar As IAsyncResult)

    End Sub

#Region "AMSPrivateTCPClient Class"
    Private NotInheritable Class AMSPrivateTCPClient
        Inherits TcpClient

        Public Sub New(ByVal ipEndPoint As IPEndPoint)
            MyBase.New(ipEndPoint)
            GarreFenDlg.LogMessage("AMSPrivateTCPClient.New: LocalEndPoint = " & Me.Client.LocalEndPoint.ToString)
            ' KeepAlive lets a silent broken connection surface as a read error.
            Me.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, 1)
        End Sub

        Public Sub New(ByVal s As Socket)
            MyBase.New()
            Me.Client = s
            Me.Active = True
            Me.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, 1)
        End Sub

#Region "Public Class Methods"
        ''' <summary>
        ''' Returns the connection status.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Connected() As Boolean
            Get
                ' Active is set by TcpClient when it connects.
                Return MyBase.Active
            End Get
        End Property

        Public ReadOnly Property Socket() As Socket
            Get
                Return MyBase.Client
            End Get
        End Property

#End Region

#Region "Public Class Methods"
        Public Sub Shutdown()
            Try
                ' KeepAlive is turned off before the shutdown.
                Me.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, 0)

                ' Shutdown(Both) is called only while the client is active.
                If (Connected) Then
                    GarreFenDlg.LogMessage("AMSPrivateTCPClient.Shutdown: Connected. Calling Shutdown on " & Me.Client.LocalEndPoint.ToString)
                    Me.Client.Shutdown(SocketShutdown.Both)

                End If
            Catch ex As ObjectDisposedException
                'OK - this happens when the underlying TCP connection has already been disposed
                'which can happen before the higher level disposed method has le the underlying connection
            Catch ex As Exception
                If ex.Message.StartsWith("An existing connection was forcibly closed by the remote host") Then
                    GarreFenDlg.LogMessage("AmsTcpClient.AmsPrivateTcpClient.ShutDown - An existing connection was forcibly closed by the remote host")

                ElseIf ex.Message.Contains("An invalid argument was supplied") Then


                    GarreFenDlg.LogMessage("AmsPrivateTcpClient.Shutdown - invalid argument? " & vbCrLf & ex.Message)
                Else
                    GarreFenDlg.ShowError("An error has occurred in AMSPrivateTCPClient.Shutdown.", ex)
                End If
            End Try
        End Sub

#End Region
    End Class
#End Region

#Region "AmsTCPWriterThread Class"
    Private NotInheritable Class AMSTCPWriterThread
        Inherits AMSThread

        Private mAMSTCPClient As AMSTCPClient
        Private mareDataToSend As New AutoResetEvent(False)
        Private mOutputByteQueue As New AMSByteQueue

        Public Sub New(ByVal amsTCPClient As AMSTCPClient)

            mAMSTCPClient = amsTCPClient
        End Sub

#Region "Public Class Methods"
        Public Sub WriteData(ByVal bytes() As Byte)
            If bytes Is Nothing Then
                Exit Sub

            ElseIf bytes.Length = 0 Then
                Exit Sub
            End If

            ' mareDataToSend is an AutoResetEvent, so several Sets before the thread wakes produce
            ' one wake, which drains the whole queue.
            mOutputByteQueue.Enqueue(bytes)
            'start writing data
            mareDataToSend.Set()
        End Sub
#End Region

#Region "Disposal"
        Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
            Try
                If HasBeenDisposed Then Exit Sub
                If blnDisposing Then
                    GarreFenDlg.LogMessage("AmsTCPWriterThread.Dispose")

                    StopThread(5000)

                    mareDataToSend.Close()
                    mareDataToSend = Nothing
                    mOutputByteQueue = Nothing

                    mAMSTCPClient = Nothing
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPWriterThread.Dispose.", ex)
            Finally
                MyBase.Dispose(blnDisposing)
            End Try
        End Sub
#End Region

#Region "AMSThread Methods"
        Protected Overrides Sub RunThread()
            Dim blnTerminateThread As Boolean = False

            While Not blnTerminateThread
                Try
                    ' Only a WAIT_FOR_DATA_ANY result leads to a send.
                    If WaitForEvent(mareDataToSend, System.Threading.Timeout.Infinite) = WAIT_FOR_DATA_ANY Then
                        Dim bytes() As Byte

                        ' Takes everything queued, so several WriteData calls made during one send
                        ' go out together in the next send.
                        bytes = mOutputByteQueue.DequeueAll

                        Dim iasyncResult As IAsyncResult
                        Try
                            ' BeginSend returns without waiting. The sent count is reported from
                            ' AsyncSendCallback.
                            iasyncResult = mAMSTCPClient.mAMSPrivateTCPClient.Socket.BeginSend(bytes, 0, bytes.Length, SocketFlags.None, AddressOf AsyncSendCallback, Nothing)
                        Catch ex As System.IO.IOException
                            mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf AMSTCPClient.OnNetworkFailureWaitCallback, mAMSTCPClient)
                        Catch ex As SocketException
                            mAMSTCPClient.mintNetworkFailureErrorCode = ex.ErrorCode
                            mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf AMSTCPClient.OnNetworkFailureWaitCallback, mAMSTCPClient)
                        End Try
                    End If

                Catch ex As AMSCoreTerminateThreadException
                    'Just exit the loop. 
                    blnTerminateThread = True
                Catch ex As Exception
                    GarreFenDlg.LogMessage(AMSThreadID & ":AMSTCPWriterThread.RunThread: " & ex.ToString)
                End Try
            End While

        End Sub

#End Region

#Region "Socket Write Callbacks"
        Private Sub AsyncSendCallback(ByVal ar As IAsyncResult)
            Dim intNoOfBytesSent As Integer

            Try
                ' Exits when the callback completes after this thread has been disposed.
                If mAMSTCPClient Is Nothing Then Exit Sub
                intNoOfBytesSent = mAMSTCPClient.mAMSPrivateTCPClient.Socket.EndSend(ar)
                mAMSTCPClient.mTotalBytesSent += intNoOfBytesSent
                Dim dataSentEventState As New AMSTCPClient.DataSentEventData
                dataSentEventState.mintNoOfBytesSent = intNoOfBytesSent
                dataSentEventState.mAMSTCPClient = mAMSTCPClient

                mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf AMSTCPClient.OnDataSentWaitCallback, dataSentEventState)
            Catch ex As SocketException
                Try

                    ' A failed send on a client that is still active is reported as
                    ' NetworkFailure. Otherwise it is reported as PeerDisconnected.
                    If mAMSTCPClient.mAMSPrivateTCPClient.Connected Then
                        mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf AMSTCPClient.OnNetworkFailureWaitCallback, mAMSTCPClient)

                    Else
                        mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf AMSTCPClient.OnPeerDisconnectedWaitCallback, mAMSTCPClient)
                    End If

                Catch ex1 As Exception
                    GarreFenDlg.ShowError("An error has occurred in AMSTCPWriterThread.AsyncSendCallback after receiving a SocketException.", ex1)

                End Try

            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in AMSTCPWriterThread.AsyncSendCallback.", ex)
            End Try

        End Sub

#End Region
    End Class
#End Region

#Region "OutputBuffer Class"


    Private Class OutputBuffer


        Private mAMSTCPClient As AMSTCPClient
        Private mBytes(BYTE_BUFFER_SIZE - 1) As Byte
        Private mintBufferOutputPointer As Integer = 0


        Public Sub New(ByVal amsTCPClient As AMSTCPClient)

            mAMSTCPClient = amsTCPClient

        End Sub

        Public Sub Write(ByVal bytes() As Byte, ByVal intTimeout As Integer)

            Dim intLocalPtr As Integer
            If IsNothing(bytes) Then Exit Sub

            Dim intExtraBytes As Integer = bytes.Length
            Dim intBytesWritten As Integer = 0

            While intExtraBytes > 0

                'if adding the new bytes to the buffer exceeds the buffer size then flush the buffer with the first few bytes required to fill it
                If intExtraBytes + mintBufferOutputPointer >= BYTE_BUFFER_SIZE Then


                    intLocalPtr = BYTE_BUFFER_SIZE - mintBufferOutputPointer

                    Array.Copy(bytes, intBytesWritten, mBytes, mintBufferOutputPointer, intLocalPtr)
                    mintBufferOutputPointer += intLocalPtr
                    intBytesWritten += intLocalPtr

                    ' The same timeout goes to WriteData. A timeout of 0 therefore sends through
                    ' the writer thread and needs AsynchronousWrite.
                    Flush(intTimeout)

                    intExtraBytes -= intLocalPtr

                    'otherwise we can add it all to the buffer and not worry for now (though we should exit the loop) 
                Else

                    ' bytes.Length - intExtraBytes equals intBytesWritten, the offset of the first
                    ' byte not yet copied.
                    Array.Copy(bytes, bytes.Length - intExtraBytes, mBytes, mintBufferOutputPointer, intExtraBytes)
                    mintBufferOutputPointer += intExtraBytes
                    intExtraBytes = 0

                End If
            End While

        End Sub


        Public Sub Flush(ByVal intTimeout As Integer)

            If mintBufferOutputPointer = 0 Then Exit Sub

            With mAMSTCPClient

                Try

                    ' Copied into an array of exactly the used length so only the filled part of
                    ' mBytes is sent.
                    Dim bytes(mintBufferOutputPointer - 1) As Byte

                    Array.Copy(mBytes, 0, bytes, 0, mintBufferOutputPointer)

                    ' NoDelay is turned on so the consolidated block goes out as soon as it is
                    ' written. Reset turns it off again.
                    .NoDelay = True

                    .mblnFlushingData = True

                    .WriteData(bytes, intTimeout)

                Finally

                    ' This runs even if the write throws. The buffered bytes are then discarded,
                    ' not kept for a retry.
                    Try

                        .mblnFlushingData = False
                        Reset()
                    Catch ex As Exception
                        GarreFenDlg.ShowError("An error has occurred in OutputBuffer.Flush.", ex)
                    End Try

                End Try


            End With


        End Sub


        Public Sub Reset()

            mAMSTCPClient.NoDelay = False
            mintBufferOutputPointer = 0

        End Sub


    End Class


#End Region

#Region "DataSentEventData Structure"
    ''' <summary>
    ''' Carries both values because the shared callback gets a single state object.
    ''' </summary>
    Friend Structure DataSentEventData
        Public mintNoOfBytesSent As Integer
        Public mAMSTCPClient As AMSTCPClient
    End Structure
#End Region


#End Region

End Class

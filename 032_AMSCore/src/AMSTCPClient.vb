' Wraps a TCP connection in a background thread. The thread either adopts a socket that is already
' connected or connects to a configured IP address and port with retries. It then reads the stream
' in chunks of up to 1300 bytes into an input byte queue until the peer closes or the stream
' fails. Callers block on that queue with WaitForData and take bytes with ReadData, while outgoing
' bytes go through WriteData, optionally gathered first in an OutputBuffer, and are sent either
' synchronously with a timeout or by a private writer thread. Connection, failure and send
' notifications are queued on an EventQueueManagerThread, and when RunThread ends its Finally
' frees the socket and signals the handle that blocked waiters watch.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports GarreFen.GarreFenDlg

''' <summary>
''' Instance state is shared by the caller's thread, the reading thread running RunThread, the
''' writer thread and the event queue thread; the nested writer and output buffer classes reach into
''' its private fields directly.
''' </summary>
Public Class AMSTCPClient
    Inherits AMSThread

    ''' <summary>
    ''' Set at the start of Dispose so a retry loop still running in ConnectToServer stops before
    ''' its next attempt.
    ''' </summary>
    Private mDisposed As Boolean
    Private mErrorCount As Integer

    '   WaitForData defines
    Public Const WAIT_FOR_DATA_ANY As Integer = 1

    ''' <summary>
    ''' Positions in the handle array passed to WaitHandle.WaitAny in WaitForData; WaitAny returns
    ''' the index of the signalled handle, so these values pick the branch taken.
    ''' </summary>
    Private Const WAITING_FOR_DATA_INDEX As Integer = 0
    Private Const THREAD_TERMINATED_INDEX As Integer = 1

    '   Network connection defines
    Public Const DEFAULT_RETRY_INTERVAL As Integer = 60000
    ''' <summary>
    ''' A MaxAttempts of -1 makes ConnectToServer retry without limit.
    ''' </summary>
    Public Const MAX_ATTEMPTS_INFINITE As Integer = -1
    ''' <summary>
    ''' Size of each read buffer, of the socket send and receive buffers set after connecting, and
    ''' of the OutputBuffer block, so a single read enqueues at most 1300 bytes.
    ''' </summary>
    Private Const BYTE_BUFFER_SIZE As Integer = 1300

    Public Event BeforeConnect()
    Public Event WaitingToRetryConnection()
    Public Event ConnectedToServer()
    Public Event MaximumConnectionAttempts()
    Public Event PeerDisconnected()
    Public Event NetworkFailure()
    Public Event DataAvailable()
    Public Event DataSent(ByVal intNoOfBytesSent As Integer)

    ''' <summary>
    ''' Created by RunThread for an adopted socket or by ConnectToServer, and set to Nothing by
    ''' FreeResources; most members treat Nothing as not connected.
    ''' </summary>
    Private mAMSPrivateTCPClient As AMSPrivateTCPClient
    ''' <summary>
    ''' Built from IPAddressString and Port only when Nothing, so changes to those properties take
    ''' effect after FreeResources has cleared it.
    ''' </summary>
    Private mipeServer As IPEndPoint
    ''' <summary>
    ''' Used for reads and for synchronous writes; the writer thread sends on the socket directly
    ''' instead.
    ''' </summary>
    Private mNetworkStream As NetworkStream

    '   User supplied data
    Private mstrIPAddress As String

    ''' <summary>
    ''' Only used when building mipeServer and in log messages.
    ''' </summary>
    Private mintPort As Integer
    Private mintRetryConnectionInterval As Integer
    Private mintMaxAttempts As Integer
    ''' <summary>
    ''' Reset to zero at the start of each ConnectToServer call and incremented once per failed
    ''' attempt.
    ''' </summary>
    Private mintActualAttempts As Integer

    '   The ConnectedSocket allows for constructors that pass a socket that is
    '   connected to the remote client.
    Private mConnectedSocket As Socket
    ''' <summary>
    ''' Controls only the queued DataAvailable event; WaitForData wake-ups are signalled regardless.
    ''' </summary>
    Private mblnDataAvailableNotification As Boolean = True
    ''' <summary>
    ''' Holds the SocketException error code from the last read failure or failed writer-thread
    ''' send, or -1 when a read failure carried no socket error.
    ''' </summary>
    Private mintNetworkFailureErrorCode As Integer = -1

    ''' <summary>
    ''' WithEvents wires its DataAvailable event to mInputByteQueue_DataAvailable; assigning a new
    ''' queue reattaches the handler and assigning Nothing detaches it.
    ''' </summary>
    Private WithEvents mInputByteQueue As AMSByteQueue = New AMSByteQueue

    Private mWriterThread As AMSTCPWriterThread
    ''' <summary>
    ''' Writes with a timeout of zero need this to be true, otherwise WriteData throws.
    ''' </summary>
    Private mblnAsynchronousWrite As Boolean = False

    ''' <summary>
    ''' Auto-reset, so each signal releases one WaitForData wake-up, which then rechecks the queue
    ''' count itself.
    ''' </summary>
    Private mareWaitingForData As AutoResetEvent = New AutoResetEvent(False)
    ''' <summary>
    ''' Starts signalled and is reset only while RunThread runs, so WaitForData called before the
    ''' thread starts or after it ends throws a terminate exception unless enough data is already
    ''' queued.
    ''' </summary>
    Private mareThreadTerminated As ManualResetEvent = New ManualResetEvent(True)

    ''' <summary>
    ''' Started in both constructors; every public event is raised on this thread through the shared
    ''' WaitCallback routines.
    ''' </summary>
    Private mEventQueueManagerThread As EventQueueManagerThread = New EventQueueManagerThread
    ''' <summary>
    ''' Exists only while BufferOutputData is true.
    ''' </summary>
    Private mOutputBuffer As OutputBuffer

    Private mblnBufferOutputData As Boolean = False
    ''' <summary>
    ''' True only while OutputBuffer.Flush pushes its block through WriteData, so those bytes skip
    ''' the buffer and are not counted a second time in BytesSent.
    ''' </summary>
    Private mblnFlushingData As Boolean = False
    ''' <summary>
    ''' Only stored and returned by FailureReconnectionPort in the code here.
    ''' </summary>
    Private mintFailureReconnectionPort As Integer = -1
    ''' <summary>
    ''' Checked before each connection attempt in ConnectToServer; setting it stops further retries
    ''' but does not interrupt a read already running.
    ''' </summary>
    Private mCancel As Boolean

    ''' <summary>
    ''' Counts bytes actually handed to the socket, by synchronous writes and completed
    ''' writer-thread sends, whereas mBytesSent counts bytes accepted by WriteData, including bytes
    ''' still held in the OutputBuffer.
    ''' </summary>
    Private mTotalBytesSent As Long
    Private mBytesSent As Long
    ''' <summary>
    ''' Written by AsyncRead2CallBack and read by zzAsynchronousRead after its wait.
    ''' </summary>
    Private mBytesRead As Integer

    ''' <summary>
    ''' Connects to IPAddressString and Port when the thread runs, retrying every 60 seconds with no
    ''' attempt limit unless the properties are changed first; the event queue thread starts here
    ''' because every event is dispatched through it.
    ''' </summary>
    Public Sub New()
        Try
            mEventQueueManagerThread.StartThread("")

            mWriterThread = New AMSTCPWriterThread(Me)

            mintRetryConnectionInterval = DEFAULT_RETRY_INTERVAL
            mintMaxAttempts = MAX_ATTEMPTS_INFINITE
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.New.", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adopts a socket already connected to the remote end; RunThread wraps it instead of
    ''' connecting, so the address, port and retry settings are not used.
    ''' </summary>
    Public Sub New(s As Socket)
        Try
            mConnectedSocket = s

            mEventQueueManagerThread.StartThread("")

            mWriterThread = New AMSTCPWriterThread(Me)

            mintRetryConnectionInterval = DEFAULT_RETRY_INTERVAL
            mintMaxAttempts = MAX_ATTEMPTS_INFINITE
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.New.", ex)
            Throw
        End Try
    End Sub

    Public Property Cancel() As Boolean
        Get
            Return mCancel
        End Get
        Set(blnCancel As Boolean)
            mCancel = blnCancel
        End Set
    End Property

    Public Property TotalBytesSent As Long
        Get
            Return mTotalBytesSent
        End Get
        Set(value As Long)
            mTotalBytesSent = value
        End Set
    End Property

    ''' <summary>
    ''' OutputBuffer turns this on for a flush so the partial block goes out without waiting for
    ''' more data; the setter only logs when there is no client yet.
    ''' </summary>
    Friend Property NoDelay() As Boolean
        Get
            Return mAMSPrivateTCPClient.NoDelay
        End Get
        Set(blnNoDelay As Boolean)
            Try
                If mAMSPrivateTCPClient Is Nothing Then
                    LogMessage("An exception has occurred in AMSTCPClient.NoDelay.")
                Else
                    mAMSPrivateTCPClient.NoDelay = blnNoDelay
                End If
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPClient.NoDelay.", ex)
            End Try
        End Set
    End Property

    <DefaultValue(False),
    Browsable(True),
    Description("Enable asynchronous writes on socket.")>
    Public Property AsynchronousWrite() As Boolean
        Get
            Return mblnAsynchronousWrite
        End Get
        Set(value As Boolean)
            Try
                mblnAsynchronousWrite = value
                ' Before a connection exists only the flag is stored; RunThread starts the writer
                ' thread once the stream is ready.
                If mAMSPrivateTCPClient Is Nothing Then Exit Property
                If mAMSPrivateTCPClient.Connected Then
                    If Not mWriterThread Is Nothing Then
                        ' With a live connection the change takes effect at once; stopping waits
                        ' up to 5000 ms for the writer thread.
                        If mblnAsynchronousWrite Then
                            mWriterThread.StartThread("")
                        Else
                            mWriterThread.StopThread(5000)
                        End If
                    End If
                End If
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPClient.AsynchronousWrite.", ex)
            End Try
        End Set
    End Property

    <Browsable(False),
    Description("Connection status of the socket.")>
    Public ReadOnly Property Connected() As Boolean
        Get
            Try
                ' Reports the wrapped client's Active flag rather than a live check of the socket.
                If mAMSPrivateTCPClient Is Nothing Then
                    Return False
                Else
                    Return mAMSPrivateTCPClient.Connected
                End If
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPClient.Connected.", ex)
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Parsed with IPAddress.Parse in ConnectToServer, so it must be a numeric address; a host name
    ''' or Nothing throws there before any attempt is made.
    ''' </summary>
    <Browsable(True),
    Description("The server's IP Address to which to connect.")>
    Public Property IPAddressString() As String
        Get
            Return mstrIPAddress
        End Get
        Set(strIPAddress As String)
            mstrIPAddress = strIPAddress
        End Set
    End Property

    <DefaultValue(0),
    Browsable(True),
    Description("The server's port on which to connect.")>
    Public Property Port() As Integer
        Get
            Return mintPort
        End Get
        Set(intPort As Integer)
            mintPort = intPort
        End Set
    End Property


    Public Property FailureReconnectionPort As Integer
        Get
            Return mintFailureReconnectionPort
        End Get
        Set(intPort As Integer)
            mintFailureReconnectionPort = intPort
        End Set
    End Property

    ''' <summary>
    ''' Passed as the timeout of the wait between failed attempts in ConnectToServer.
    ''' </summary>
    <DefaultValue(DEFAULT_RETRY_INTERVAL),
    Browsable(True),
    Description("The interval (ms) between connection attempts.")>
    Public Property RetryConnectionInterval() As Integer
        Get
            Return mintRetryConnectionInterval
        End Get
        Set(intRetryConnectionInterval As Integer)
            mintRetryConnectionInterval = intRetryConnectionInterval
        End Set
    End Property

    ''' <summary>
    ''' With 3, three failed attempts end the loop and raise MaximumConnectionAttempts; with 0 the
    ''' loop body never runs and the event is raised at once.
    ''' </summary>
    <DefaultValue(MAX_ATTEMPTS_INFINITE),
    Browsable(True),
    Description("The maximum number of connection attempts at the specifed interval.")>
    Public Property MaxAttempts() As Integer
        Get
            Return mintMaxAttempts
        End Get
        Set(intMaxAttempts As Integer)
            mintMaxAttempts = intMaxAttempts
        End Set
    End Property

    <Browsable(False),
    Description("The actual number of connection attempts.")>
    Public ReadOnly Property ActualAttempts() As Integer
        Get
            Return mintActualAttempts
        End Get
    End Property

    <Browsable(False),
    Description("The number of bytes available for reading from the queue.")>
    Public ReadOnly Property BytesAvailable() As Integer
        Get
            ' If reading Count throws, the error is shown and the getter falls through to its
            ' default return value of 0.
            Try
                If IsNothing(mInputByteQueue) Then
                    Return 0
                Else
                    Return mInputByteQueue.Count
                End If
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPClient.BytesAvailable.", ex)
            End Try
        End Get
    End Property

    <Browsable(False),
   Description("The number of bytes sent.")>
    Public Property BytesSent As Long
        Get
            Return mBytesSent
        End Get
        Set(value As Long)
            mBytesSent = value
        End Set
    End Property

    <Browsable(True),
    DefaultValue(True),
    Description("OnDataAvailable method is called when data is available in the byte queue.")>
    Public Property DataAvailableNotification() As Boolean
        Get
            Return mblnDataAvailableNotification
        End Get
        Set(blnDataAvailableNotification As Boolean)
            mblnDataAvailableNotification = blnDataAvailableNotification
        End Set
    End Property

    ''' <summary>
    ''' Meaningful inside a NetworkFailure handler; -1 means no socket error code was available.
    ''' </summary>
    Public ReadOnly Property NetworkFailureErrorCode() As Integer
        Get
            Return mintNetworkFailureErrorCode
        End Get
    End Property

    '   Wait for data.
    Public Function WaitForData(Optional intNoOfBytes As Integer = 1,
                                Optional intTimeout As Integer = System.Threading.Timeout.Infinite) As Boolean

        ' Returns True once at least intNoOfBytes are queued and False on timeout, and throws
        ' AMSCoreTerminateThreadException if the reading thread is not running or stops. Bytes are
        ' not consumed, so call ReadData afterwards.
        Dim blnImmediate As Boolean
        Dim intIndex As Integer
        Dim dtInitial As DateTime
        Dim dtAfter As DateTime
        Dim tsInterval As TimeSpan

        Dim awhEvents(1) As WaitHandle

        Try
            '   Immediate return required
            If intNoOfBytes <= 0 Then
                Return True
            End If
            ' After FreeResources or Dispose the queue is Nothing, which is treated like a
            ' terminated thread.
            If mInputByteQueue Is Nothing Then Throw New AMSCoreTerminateThreadException("AMSTCPClient.WaitForData")

            '   Pre-determine if only one check is required
            If intTimeout = 0 Then
                If intNoOfBytes <= mInputByteQueue.Count Then
                    Return True
                Else
                    Return False
                End If
            End If

            '   Pre-check if we can return immediately
            If intNoOfBytes <= mInputByteQueue.Count Then
                Return True
            End If

            dtInitial = DateTime.Now
            awhEvents(WAITING_FOR_DATA_INDEX) = mareWaitingForData
            awhEvents(THREAD_TERMINATED_INDEX) = mareThreadTerminated

            ' Timeout.Infinite is -1, so it needs its own test next to the positive case.
            Do While (intTimeout > 0) Or (intTimeout = System.Threading.Timeout.Infinite)
                ' Blocks until new data is enqueued, the reading thread ends, or the remaining
                ' time runs out.
                intIndex = WaitHandle.WaitAny(awhEvents, intTimeout, blnImmediate)
                Select Case intIndex
                    Case WaitHandle.WaitTimeout
                        Return False
                    Case WAITING_FOR_DATA_INDEX
                        '   Simply go on to the next line of code.
                    Case THREAD_TERMINATED_INDEX
                        '   The thread has terminated.
                        Throw New AMSCoreTerminateThreadException("AMSTCPClient.WaitForData")
                End Select

                '   Only read required number of characters, if possible.
                If intNoOfBytes <= mInputByteQueue.Count Then
                    Return True
                End If

                ' A wake-up may bring fewer bytes than requested, so the elapsed time is
                ' subtracted: with 1000 ms requested and a wake-up after 300 ms, the next wait
                ' uses 700 ms.
                If Not intTimeout = System.Threading.Timeout.Infinite Then
                    dtAfter = DateTime.Now
                    tsInterval = dtAfter.Subtract(dtInitial)
                    intTimeout = intTimeout - CInt(tsInterval.TotalMilliseconds)
                    ' Measuring from the previous wake-up makes each slice of time count once.
                    dtInitial = dtAfter
                    If intTimeout <= 0 Then
                        Return False
                    End If
                End If
            Loop

        Catch ex As AMSCoreTerminateThreadException
            Throw

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Removes and returns up to intNoOfBytes without waiting; a request larger than the count,
    ''' such as the default Int32.MaxValue, returns everything queued. Returns Nothing when the
    ''' request is zero or less, or when the queue is empty or gone.
    ''' </summary>
    Public Function ReadData(Optional intNoOfBytes As Integer = System.Int32.MaxValue) As Byte()

        Try
            If intNoOfBytes > 0 Then
                If Not mInputByteQueue Is Nothing AndAlso mInputByteQueue.Count > 0 Then
                    If intNoOfBytes > mInputByteQueue.Count Then
                        Return mInputByteQueue.DequeueAll
                    Else
                        Return mInputByteQueue.Dequeue(intNoOfBytes)
                    End If
                End If
            End If

        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.ReadData.", ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Turning this off drops the buffer together with any bytes still in it, so call
    ''' FlushBufferedData first to keep them.
    ''' </summary>
    <Browsable(True),
    DefaultValue(False),
    Description("The output data is buffered.")>
    Public Property BufferOutputData() As Boolean
        Get
            Return mblnBufferOutputData
        End Get
        Set(value As Boolean)
            Try
                mblnBufferOutputData = value

                If mblnBufferOutputData Then
                    If (IsNothing(mOutputBuffer)) Then mOutputBuffer = New OutputBuffer(Me)
                Else
                    mOutputBuffer = Nothing
                End If

            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPClient.BufferOutputData.", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Sends any buffered bytes. The default timeout of 0 routes them to the writer thread, which
    ''' requires AsynchronousWrite; IOExceptions are shown and swallowed, while other exceptions are
    ''' shown and rethrown.
    ''' </summary>
    Public Sub FlushBufferedData(Optional intTimeout As Integer = 0)
        Try
            If Not IsNothing(mOutputBuffer) Then
                mOutputBuffer.Flush(intTimeout)
            End If
        Catch ex As IO.IOException
            ShowError("An IO exception has occurred in AMSTCPClient.FlushBufferedData.", ex)
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.FlushBufferedData.", ex)
            Throw
        End Try
    End Sub

    '   ResetBufferedData allows the flush of all underlying buffers
    '   without disturbing the current "flushing" setting of the 
    '   port.  
    Public Sub ResetBufferedData()
        ' Discards the buffered bytes and clears NoDelay without sending anything.
        Try
            If Not IsNothing(mOutputBuffer) Then
                mOutputBuffer.Reset()
            End If
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.ResetBufferedData.", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Every outgoing write comes through here, and null or empty arrays are ignored. When
    ''' buffering is on, bytes go to the OutputBuffer, which calls back here with mblnFlushingData
    ''' set. A timeout of zero queues the bytes for the writer thread, while any other value,
    ''' including Timeout.Infinite, writes synchronously and throws AMSCoreTimeoutException if the
    ''' write does not finish in time.
    ''' </summary>
    Public Sub WriteData(ByVal bytes() As Byte,
                           Optional ByVal intTimeout As Integer = 0)
        Dim iar As IAsyncResult

        Try

            If IsNothing(bytes) Then Exit Sub
            If bytes.Length = 0 Then Exit Sub
            ' the following code is to avoid maxvalue overflow
            If mBytesSent + bytes.Length > Long.MaxValue Then
                mBytesSent = 0
            End If
            ' Bytes are counted when first accepted; flushes skip this step so buffered data is
            ' counted only once.
            If Not mblnFlushingData Then mBytesSent = mBytesSent + bytes.Length

            If mblnBufferOutputData Then
                If Not mblnFlushingData Then
                    mOutputBuffer.Write(bytes, intTimeout)
                    Exit Sub
                End If
            End If

            ' Zero selects the writer thread; BeginSend there returns without waiting for the send
            ' to finish.
            If intTimeout = 0 Then
                '   Asynchrounous write thread
                If mblnAsynchronousWrite Then
                    mWriterThread.WriteData(bytes)
                Else
                    Throw New AMSCoreException("Asynchronous writes are not enabled.", "AMSTCPClient.WriteData")
                End If
            Else
                ' With no stream nothing is written and no error is raised.
                If Not mNetworkStream Is Nothing Then
                    ' BeginWrite followed by a wait on its handle bounds how long the caller
                    ' blocks, and EndWrite rethrows any write error on this thread.
                    iar = mNetworkStream.BeginWrite(bytes, 0, bytes.Length, AddressOf AsyncWriteCallback, Nothing)
                    If Not iar.AsyncWaitHandle.WaitOne(intTimeout, False) Then
                        Throw New AMSCoreTimeoutException("AMSTCPClient.WriteData")
                    End If

                    mNetworkStream.EndWrite(iar)
                    ' Bytes sent by the writer thread are added in AsyncSendCallback.
                    If mTotalBytesSent + bytes.Length <= Long.MaxValue Then
                        mTotalBytesSent = mTotalBytesSent + bytes.Length
                    Else
                        mTotalBytesSent = 0
                    End If
                End If
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Wakes one blocked WaitForData and, when DataAvailableNotification is on, queues the public
    ''' DataAvailable event so subscriber code runs on the event queue thread.
    ''' </summary>
    Private Sub mInputByteQueue_DataAvailable() Handles mInputByteQueue.DataAvailable
        Try
            mareWaitingForData.Set()
            If mblnDataAvailableNotification Then mEventQueueManagerThread.AddEvent(AddressOf OnDataAvailableWaitCallback, Me)
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.mInputByteQueue_DataAvailable.", ex)
        End Try
    End Sub


#Region "Thread Overrides"

    ''' <summary>
    ''' The order matters: the thread stops before FreeResources closes the client, and the wait
    ''' handles close last because RunThread and WaitForData use them. HasBeenDisposed guards
    ''' repeated calls, and the base Dispose always runs from the Finally.
    ''' </summary>
    Protected Overrides Sub Dispose(blnDisposing As Boolean)
        Try
            Try
                If Not HasBeenDisposed Then
                    If blnDisposing Then
                        ' Set before StopThread so a retry loop in ConnectToServer exits at its
                        ' next check.
                        mDisposed = True
                        LogMessage("AMSTCPClient.Disposed (AMSThreadID = " & AMSThreadID & "; Port = " & mintPort & "): start disposing")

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

                        LogMessage("AMSTCPClient.Disposed (AMSThreadID = " & AMSThreadID & "; Port = " & mintPort & "): finished disposing")
                    End If
                End If
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPClient.Dispose.", ex)
            End Try
        Finally
            MyBase.Dispose(blnDisposing)
        End Try
    End Sub

    ''' <summary>
    ''' Body of the reading thread: it connects, starts the writer if needed, then reads until the
    ''' connection ends.
    ''' </summary>
    Protected Overrides Sub RunThread()
        Try
            ' Reset so WaitForData callers block instead of failing while the connection is live.
            mareThreadTerminated.Reset()

            If Not mConnectedSocket Is Nothing Then
                '   Connection was established using ConnectedSocket
                If mAMSPrivateTCPClient Is Nothing Then
                    mAMSPrivateTCPClient = New AMSPrivateTCPClient(mConnectedSocket)
                    mNetworkStream = mAMSPrivateTCPClient.GetStream
                End If
            Else
                '   Connection established via port/IP.
                Call ConnectToServer()
            End If

            ' The writer thread starts only after a stream exists, so its sends have a socket to
            ' use.
            If mblnAsynchronousWrite Then mWriterThread.StartThread("")

            ' Returns normally only when the peer closes; failures leave by exception.
            Call AsynchronousRead()

        Catch ex As AMSCoreTerminateThreadException
            '   The thread has been terminated by the user.
        Catch ex As AMSCoreMaxConnectionAttemptsException
            ' Raised directly on this thread rather than through the event queue.
            OnMaximumConnectionAttempts()
        Catch ex As NullReferenceException
            '   Catch post (socket) exit errors.
        Finally
            Try
                ' Runs on every exit path; signalling mareThreadTerminated after the resources are
                ' freed makes any blocked WaitForData throw the terminate exception.
                FreeResources()

                mareThreadTerminated.Set()
            Catch ex As NullReferenceException
                '   Catch post (socket) exit errors.
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPClient.RunThread.", ex)
            End Try
        End Try
    End Sub

#End Region

#Region "Event Waitcallback Routines"

    ''' <summary>
    ''' Each shared WaitCallback receives the client as its state object, casts it and calls the
    ''' matching overridable On method on the event queue thread, showing any exception instead of
    ''' letting it reach that thread.
    ''' </summary>
    Private Shared Sub OnBeforeConnectWaitCallback(state As Object)
        Try
            CType(state, AMSTCPClient).OnBeforeConnect()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnBeforeConnectWaitCallback.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Derived classes can override the On methods to react without subscribing; the base versions
    ''' raise the public events.
    ''' </summary>
    Protected Overridable Sub OnBeforeConnect()
        Try
            RaiseEvent BeforeConnect()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnBeforeConnect.", ex)
        End Try
    End Sub

    Private Shared Sub OnWaitingToRetryConnectionWaitCallback(state As Object)
        Try
            CType(state, AMSTCPClient).OnWaitingToRetryConnection()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnWaitingToRetryConnectionWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnWaitingToRetryConnection()
        Try
            RaiseEvent WaitingToRetryConnection()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnWaitingToRetryConnection.", ex)
        End Try
    End Sub

    Private Shared Sub OnConnectedToServerWaitCallback(state As Object)
        Try
            CType(state, AMSTCPClient).OnConnectedToServer()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnConnectedToServerWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnConnectedToServer()
        Try
            RaiseEvent ConnectedToServer()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnConnectedToServer.", ex)
        End Try
    End Sub

    Private Shared Sub OnMaximumConnectionAttemptsWaitCallback(state As Object)
        Try
            CType(state, AMSTCPClient).OnMaximumConnectionAttempts()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnMaximumConnectionAttemptsWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnMaximumConnectionAttempts()
        Try
            RaiseEvent MaximumConnectionAttempts()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnMaximumConnectionAttempts.", ex)
        End Try
    End Sub

    Private Shared Sub OnPeerDisconnectedWaitCallback(state As Object)
        Try
            CType(state, AMSTCPClient).OnPeerDisconnected()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnPeerDisconnectedWaitCallback.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Queued when a read returns zero bytes, or when a send fails after the client is no longer
    ''' Active.
    ''' </summary>
    Protected Overridable Sub OnPeerDisconnected()
        Try
            RaiseEvent PeerDisconnected()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnPeerDisconnected.", ex)
        End Try
    End Sub

    Private Shared Sub OnNetworkFailureWaitCallback(state As Object)
        Try
            CType(state, AMSTCPClient).OnNetworkFailure()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnNetworkFailureWaitCallback.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Queued on a read IOException, on a failure to start a writer-thread send, or on a send that
    ''' fails while the client is still Active; see NetworkFailureErrorCode.
    ''' </summary>
    Protected Overridable Sub OnNetworkFailure()
        Try
            RaiseEvent NetworkFailure()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnNetworkFailure.", ex)
        End Try
    End Sub

    Private Shared Sub OnDataAvailableWaitCallback(state As Object)
        Try
            CType(state, AMSTCPClient).OnDataAvailable()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnDataAvailableWaitCallback.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the event queue thread, so by the time it fires the bytes may already have been
    ''' taken by a ReadData call elsewhere.
    ''' </summary>
    Protected Overridable Sub OnDataAvailable()
        Try
            RaiseEvent DataAvailable()
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnDataAvailable.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' DataSent carries a byte count, so its state is a DataSentEventData that pairs the client
    ''' with that count.
    ''' </summary>
    Private Shared Sub OnDataSentWaitCallback(state As Object)
        Try
            With CType(state, DataSentEventData)
                .mAMSTCPClient.OnDataSent(.mintNoOfBytesSent)
            End With
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnDataSentWaitCallback.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnDataSent(intNoOfBytesSent As Integer)
        Try
            RaiseEvent DataSent(intNoOfBytesSent)
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.OnDataSent.", ex)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Creates a client bound to any local address with a system-chosen port, builds the server
    ''' endpoint, and tries to connect until it succeeds, is cancelled or disposed, or reaches
    ''' MaxAttempts. Success and cancellation return; running out of attempts throws
    ''' AMSCoreMaxConnectionAttemptsException, which RunThread turns into the
    ''' MaximumConnectionAttempts event.
    ''' </summary>
    Protected Sub ConnectToServer()
        If mAMSPrivateTCPClient Is Nothing Then mAMSPrivateTCPClient = New AMSPrivateTCPClient(New IPEndPoint(0, 0))
        If mipeServer Is Nothing Then mipeServer = New IPEndPoint(IPAddress.Parse(mstrIPAddress), mintPort)
        ' FreeResources clears the queue, so it is recreated here, which also reattaches the
        ' WithEvents handler.
        If mInputByteQueue Is Nothing Then mInputByteQueue = New AMSByteQueue
        mintActualAttempts = 0

        ' And binds tighter than Or, so this reads: attempts below a finite limit, or an infinite
        ' limit.
        While mintActualAttempts < mintMaxAttempts And mintMaxAttempts <> MAX_ATTEMPTS_INFINITE Or mintMaxAttempts = MAX_ATTEMPTS_INFINITE
            Try
                If mCancel Or mDisposed Then
                    Exit Sub
                End If

                mEventQueueManagerThread.AddEvent(AddressOf OnBeforeConnectWaitCallback, Me)
                mAMSPrivateTCPClient.Connect(mipeServer)
                ' The buffer sizes are applied after connecting, to the socket of the connected
                ' client.
                mAMSPrivateTCPClient.SendBufferSize = BYTE_BUFFER_SIZE
                mAMSPrivateTCPClient.ReceiveBufferSize = BYTE_BUFFER_SIZE

                mNetworkStream = mAMSPrivateTCPClient.GetStream
                ' Queued only once the stream exists, so handlers may write straight away.
                mEventQueueManagerThread.AddEvent(AddressOf OnConnectedToServerWaitCallback, Me)
                GarreFen.GarreFenDlg.LogMessage("AMSTCPClient.ConnectToServer - Port: " & mintPort)
                Exit Sub

            Catch ex As Exception
                If mipeServer IsNot Nothing Then
                    If mErrorCount = 0 Then
                        mErrorCount += 1
                    End If
                End If
                If mipeServer IsNot Nothing Then
                    GarreFen.GarreFenDlg.LogMessage("AMSTCPClient.ConnectToServer - An exception occurred Connecting to the Server. IP Address: " &
                                            mipeServer.Address.ToString & ", Port: " &
                                            mipeServer.Port & ", AddressFamiliy: " & mipeServer.AddressFamily.ToString & vbCrLf &
                                            ex.Message + vbCrLf + ex.StackTrace)
                Else
                    GarreFen.GarreFenDlg.LogMessage("AMSTCPClient.ConnectToServer - An exception occurred Connecting to the Server." & vbCrLf &
                                           ex.Message + vbCrLf + ex.StackTrace)
                End If
                ' With MaxAttempts 3, the third failure makes this 3 and leaves the loop without a
                ' further wait.
                mintActualAttempts += 1

                If mintActualAttempts >= mintMaxAttempts And mintMaxAttempts <> MAX_ATTEMPTS_INFINITE Then
                    Exit While
                End If

                ' Otherwise it announces the retry and waits RetryConnectionInterval ms before the
                ' next attempt; the result of the wait is not used.
                mEventQueueManagerThread.AddEvent(AddressOf OnWaitingToRetryConnectionWaitCallback, Me)
                If WaitForEvent(Nothing, mintRetryConnectionInterval) = EventWaitHandle.WaitTimeout Then
                End If
            End Try
        End While

        '   Allow the connection to be lost and disposed in the AsynchronousRead routine.
        Throw New AMSCoreMaxConnectionAttemptsException("ZalsaVio.ConnectToServer")
    End Sub

    ''' <summary>
    ''' Reads until the peer closes, which queues PeerDisconnected and returns; any exception is
    ''' logged and rethrown to RunThread. A new buffer is allocated on each pass and trimmed to the
    ''' bytes read before it is enqueued.
    ''' </summary>
    Protected Sub AsynchronousRead()
        Dim aResult As IAsyncResult
        Dim arrbytBytes() As Byte
        Dim intBytesRead As Integer

        Do While True
            Try
                ReDim arrbytBytes(BYTE_BUFFER_SIZE - 1)

                '   Begin reading from the network stream.
                aResult = mNetworkStream.BeginRead(arrbytBytes,
                                                    0,
                                                    arrbytBytes.Length,
                                                    AddressOf AsyncReadCallback, Nothing)
                ' The wait goes through the thread base's WaitForEvent with the read's completion
                ' handle and no timeout, and its result is not used; EndRead below blocks until
                ' the read completes if it has not already.
                If WaitForEvent(aResult.AsyncWaitHandle, System.Threading.Timeout.Infinite) = WAIT_FOR_DATA_ANY Then
                End If

                '   Retrieve the number of bytes read.
                intBytesRead = mNetworkStream.EndRead(aResult)

                ' A zero-byte read from a NetworkStream means the peer closed its side of the
                ' connection.
                If intBytesRead = 0 Then
                    mEventQueueManagerThread.AddEvent(AddressOf OnPeerDisconnectedWaitCallback, Me)
                    Exit Sub
                Else
                    '   Enqueue data.
                    ReDim Preserve arrbytBytes(intBytesRead - 1)
                    ' The trim keeps only the bytes read, so a 1300-byte buffer holding 200 bytes
                    ' is enqueued as 200 elements.
                    mInputByteQueue.Enqueue(arrbytBytes)
                End If

            Catch ex As System.IO.IOException
                LogMessage("AMSTCPClient.AsynchronousRead" &
                            "(AMSThreadID = " & AMSThreadID &
                            "; Port = " & mintPort & "): IOException  - " &
                             ex.ToString)
                ' The socket error code is kept so NetworkFailure handlers can tell failures
                ' apart.
                If Not IsNothing(ex.InnerException) Then
                    If TypeOf ex.InnerException Is SocketException Then
                        mintNetworkFailureErrorCode = DirectCast(ex.InnerException, SocketException).ErrorCode
                    Else
                        mintNetworkFailureErrorCode = -1
                    End If
                Else
                    mintNetworkFailureErrorCode = -1
                End If
                mEventQueueManagerThread.AddEvent(AddressOf OnNetworkFailureWaitCallback, Me)
                ' RunThread does not catch IOException, so after its Finally frees resources the
                ' exception leaves RunThread.
                Throw
            Catch ex As Exception
                '   Don't display terminate thread exceptions.
                If Not TypeOf ex Is AMSCoreTerminateThreadException Then
                    LogMessage("AMSTCPClient.AsynchronousRead" &
                                "(AMSThreadID = " & AMSThreadID &
                                "; Port = " & mintPort & "): Exception  - " &
                                 ex.ToString)
                End If
                Throw
            End Try

            '   Otherwise continue reading until at peer disconnects.        
        Loop

    End Sub

    ''' <summary>
    ''' Completion is handled by the reading thread through the wait handle and EndRead, so nothing
    ''' is done here.
    ''' </summary>
    Private Sub AsyncReadCallback(ar As IAsyncResult)
    End Sub

    ''' <summary>
    ''' Performs one read whose byte count arrives in mBytesRead from AsyncRead2CallBack; a count of
    ''' zero or less queues PeerDisconnected, and errors are shown rather than rethrown.
    ''' </summary>
    Protected Sub zzAsynchronousRead()
        Dim arrbytBytes() As Byte
        Dim aResult As IAsyncResult

        Try
            If mNetworkStream.CanRead Then
                'Allocate a byte buffer
                ReDim arrbytBytes(BYTE_BUFFER_SIZE - 1)

                '   Begin reading from the network stream.
                aResult = mNetworkStream.BeginRead(arrbytBytes,
                                                    0,
                                                    arrbytBytes.Length,
                                                    AddressOf AsyncRead2CallBack,
                                                    mNetworkStream)

                If WaitForEvent(aResult.AsyncWaitHandle, System.Threading.Timeout.Infinite) = WAIT_FOR_DATA_ANY Then
                End If

                If mBytesRead > 0 Then
                    ReDim Preserve arrbytBytes(mBytesRead - 1)
                    mInputByteQueue.Enqueue(arrbytBytes)
                Else
                    mEventQueueManagerThread.AddEvent(AddressOf OnPeerDisconnectedWaitCallback, Me)

                End If
            Else
                GarreFen.GarreFenDlg.LogMessage("Failed to read from NetworkStream! AmsTCPClient.AsynchronousRead2")
            End If

        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in AsynchronousRead2.", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Ends the read begun by zzAsynchronousRead, receiving the stream through AsyncState, and
    ''' stores the count in mBytesRead.
    ''' </summary>
    Private Sub AsyncRead2CallBack(ar As IAsyncResult)
        Dim ns As NetworkStream
        Dim outputString As String
        Dim bytes() As Byte

        Try
            ns = CType(ar.AsyncState, NetworkStream)
            outputString = ""

            mBytesRead = ns.EndRead(ar)

            While ns.DataAvailable
                ns.BeginRead(bytes, 0, bytes.Length, New AsyncCallback(AddressOf AsyncRead2CallBack), ns)


            End While

            GarreFen.GarreFenDlg.LogMessage("Bytes Read: " & outputString)


        Catch ex As Exception
            GarreFen.GarreFenDlg.ShowError("An error occurred in AsyncRead2CallBack.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Called from RunThread's Finally and from Dispose, so each step tolerates fields that are
    ''' already Nothing. The writer stops before the client closes, and the Finally clears the
    ''' client, stream, endpoint and input queue even if shutdown fails, which is why
    ''' ConnectToServer rebuilds them.
    ''' </summary>
    Private Sub FreeResources()
        Try
            ' Clears any leftover data signal so a later WaitForData does not wake for data from
            ' the old connection.
            If Not mareWaitingForData Is Nothing Then mareWaitingForData.Reset()
            If Not mWriterThread Is Nothing Then mWriterThread.StopThread(5000)

            If Not mAMSPrivateTCPClient Is Nothing Then
                mAMSPrivateTCPClient.Shutdown()
                mAMSPrivateTCPClient.Close()
                LogMessage("AmsPrivateTCPClient.Close (AMSThreadID = " & AMSThreadID & "; Port = " & mintPort & ")")
            End If
        Catch ex As Exception
            ShowError("An error has occurred in AMSTCPClient.FreeResources.", ex)
        Finally
            Try
                mAMSPrivateTCPClient = Nothing
                If Not IsNothing(mNetworkStream) Then
                    mNetworkStream = Nothing
                End If
                mipeServer = Nothing
                mInputByteQueue = Nothing
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPClient.FreeResources.", ex)
            End Try
        End Try
    End Sub

#Region "Access to Private Members of the AMSTCPClient Class"

    ''' <summary>
    ''' WriteData waits on the handle and calls EndWrite itself, so nothing is done here.
    ''' </summary>
    Private Sub AsyncWriteCallback(ar As IAsyncResult)
    End Sub

#End Region


#Region "Private Classes"

    '   AMSPrivateTCPClient class allows simple access to required properties
    '   of the underlying TCPClient
    Private NotInheritable Class AMSPrivateTCPClient
        Inherits TcpClient

        ''' <summary>
        ''' Binds to the given local endpoint; ConnectToServer passes IPEndPoint(0, 0), any address
        ''' with a port chosen by the system. KeepAlive lets the TCP stack detect a dead peer on an
        ''' idle connection.
        ''' </summary>
        Public Sub New(ipEndPoint As IPEndPoint)
            MyBase.New(ipEndPoint)
            LogMessage("AMSPrivateTCPClient.New: LocalEndPoint = " & Client.LocalEndPoint.ToString)
            Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, 1)
        End Sub

        ''' <summary>
        ''' Adopts a connected socket; Active is set by hand because this client did not connect it,
        ''' and Connected and Shutdown depend on that flag.
        ''' </summary>
        Public Sub New(s As Socket)
            Me.Client = s
            Me.Active = True
            Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, 1)
        End Sub

        ''' <summary>
        ''' Reports Active, which records that this client connected or adopted a socket, not
        ''' whether the peer is still reachable.
        ''' </summary>
        Public ReadOnly Property Connected() As Boolean
            Get
                Return MyBase.Active
            End Get
        End Property

        ''' <summary>
        ''' Gives the writer thread the socket for BeginSend and EndSend.
        ''' </summary>
        Public ReadOnly Property Socket As Socket
            Get
                Return Me.Client
            End Get
        End Property

        ''' <summary>
        ''' Turns off KeepAlive and, if Active, shuts down both directions before Close. A disposed
        ''' socket is ignored, forcible closes and invalid-argument errors are only logged, and
        ''' other errors are shown.
        ''' </summary>
        Public Sub Shutdown()
            Try
                '   Disable keepalive option.
                Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, 0)
                '   Perform a graceful close.
                If Connected Then
                    '   Ensure the client is connected before shutting down.
                    LogMessage("AMSPrivateTCPClient.Shutdown: Connected. Calling Shutdown on " & Client.LocalEndPoint.ToString)
                    Client.Shutdown(SocketShutdown.Both)
                End If

            Catch ex As ObjectDisposedException
                '   The socket has been released after a request for Writedata.  
                '   Don't throw an exception.
            Catch ex As Exception
                If ex.Message.StartsWith("An existing connection was forcibly closed by the remote host") Then
                    LogMessage("AmsTcpClient.AmsPrivateTcpClient.ShutDown - An existing connection was forcibly closed by the remote host")
                ElseIf ex.Message.Contains("An invalid argument was supplied") Then
                    LogMessage("AmsPrivateTcpClient.Shutdown - invalid argument? " & vbCrLf & ex.Message)
                Else
                    ShowError("An error has occurred in AMSPrivateTCPClient.Shutdown.", ex)
                End If
            End Try
        End Sub

    End Class

#End Region




    ''' <summary>
    ''' Sends on the client's socket from its own thread so a WriteData call with a zero timeout
    ''' returns at once; everything queued between wake-ups goes out in one BeginSend.
    ''' </summary>
    Private NotInheritable Class AMSTCPWriterThread
        Inherits AMSThread

        Private mAMSTCPClient As AMSTCPClient

        ''' <summary>
        ''' Auto-reset, so several writes before a wake-up collapse into one signal; DequeueAll then
        ''' takes all of them.
        ''' </summary>
        Private mareDataToSend As AutoResetEvent = New AutoResetEvent(False)
        Private mOutputByteQueue As AMSByteQueue = New AMSByteQueue

        Public Sub New(amsTCPClient As AMSTCPClient)
            mAMSTCPClient = amsTCPClient
        End Sub

        '   Write data.
        Public Sub WriteData(bytes() As Byte)
            If bytes Is Nothing Then Exit Sub
            If bytes.Length = 0 Then Exit Sub

            ' Enqueueing before signalling ensures the woken thread finds the data.
            mOutputByteQueue.Enqueue(bytes)
            mareDataToSend.Set()
        End Sub

        ''' <summary>
        ''' The thread stops before the signal it waits on is closed.
        ''' </summary>
        Protected Overrides Sub Dispose(blnDisposing As Boolean)
            Try
                If Not HasBeenDisposed Then
                    If blnDisposing Then
                        LogMessage("AmsTCPWriterThread.Dispose")
                        StopThread(5000)

                        mareDataToSend.Close()
                        mareDataToSend = Nothing
                        mOutputByteQueue = Nothing
                        mAMSTCPClient = Nothing
                    End If
                End If
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPWriterThread.Dispose.", ex)
            Finally
                MyBase.Dispose(blnDisposing)
            End Try
        End Sub

        ''' <summary>
        ''' Loops until a stop surfaces as AMSCoreTerminateThreadException; other exceptions are
        ''' logged and the loop carries on.
        ''' </summary>
        Protected Overrides Sub RunThread()
            Dim bytes() As Byte
            Dim iar As IAsyncResult
            Dim blnTerminated As Boolean = False

            Do Until blnTerminated
                Try
                    '   Wait for data to send.
                    If WaitForEvent(mareDataToSend, System.Threading.Timeout.Infinite) = AMSTCPClient.WAIT_FOR_DATA_ANY Then

                        bytes = mOutputByteQueue.DequeueAll

                        Try
                            ' A failure to start the send raises NetworkFailure, and a
                            ' SocketException also records its error code.
                            iar = mAMSTCPClient.mAMSPrivateTCPClient.Socket.BeginSend(bytes, 0, bytes.Length, SocketFlags.None, AddressOf AsyncSendCallback, Nothing)

                        Catch ex As IO.IOException
                            mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf OnNetworkFailureWaitCallback, mAMSTCPClient)
                        Catch ex As SocketException
                            mAMSTCPClient.mintNetworkFailureErrorCode = ex.ErrorCode
                            mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf OnNetworkFailureWaitCallback, mAMSTCPClient)
                        End Try
                    End If
                Catch ex As AMSCoreTerminateThreadException
                    blnTerminated = True
                Catch ex As Exception
                    LogMessage(CStr(AMSThreadID) & ":AMSTCPWriterThread.RunThread: " & ex.ToString)
                End Try
            Loop
        End Sub

        ''' <summary>
        ''' Ends the send, adds the count to the client's TotalBytesSent and queues DataSent with
        ''' it, returning quietly once Dispose has cleared mAMSTCPClient. On a SocketException, a
        ''' client that is still Active means a network failure, otherwise a peer disconnect.
        ''' </summary>
        Private Sub AsyncSendCallback(ar As IAsyncResult)
            Dim intNoOfBytesSent As Integer
            Dim dsed As DataSentEventData
            Try
                If mAMSTCPClient Is Nothing Then Exit Sub
                intNoOfBytesSent = mAMSTCPClient.mAMSPrivateTCPClient.Socket.EndSend(ar)
                mAMSTCPClient.mTotalBytesSent += intNoOfBytesSent

                ' Assigning Nothing resets the structure to its default values before it is
                ' filled.
                dsed = Nothing
                dsed.mintNoOfBytesSent = intNoOfBytesSent

                '   Note: mAMSTCPClient will not be nothing after this point.  
                '   If it is, then an exception will be thrown.
                dsed.mAMSTCPClient = mAMSTCPClient
                mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf AMSTCPClient.OnDataSentWaitCallback, dsed)

            Catch ex As System.Net.Sockets.SocketException
                Try
                    If mAMSTCPClient.mAMSPrivateTCPClient.Connected Then
                        '   This is a failure other than a terminated socket
                        mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf AMSTCPClient.OnNetworkFailureWaitCallback, mAMSTCPClient)
                    Else
                        '   The socket has been terminated
                        mAMSTCPClient.mEventQueueManagerThread.AddEvent(AddressOf AMSTCPClient.OnPeerDisconnectedWaitCallback, mAMSTCPClient)
                    End If
                Catch ex2 As Exception
                    ShowError("An error has occurred in AMSTCPWriterThread.AsyncSendCallback after receiving a SocketException.", ex2)
                End Try
            Catch ex As Exception
                ShowError("An error has occurred in AMSTCPWriterThread.AsyncSendCallback.", ex)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Gathers small writes into one BYTE_BUFFER_SIZE block; a block is sent as soon as it fills,
    ''' and a partial block waits for FlushBufferedData.
    ''' </summary>
    Private Class OutputBuffer
        Private mAMSTCPClient As AMSTCPClient

        Private mBytes() As Byte = New Byte(BYTE_BUFFER_SIZE - 1) {}
        ''' <summary>
        ''' This is both the count of bytes held and the next free index in mBytes.
        ''' </summary>
        Private mintBufferOutputPointer As Integer = 0

        Public Sub New(amsTCPClient As AMSTCPClient)
            MyBase.New()
            mAMSTCPClient = amsTCPClient
        End Sub

        ''' <summary>
        ''' Worked example: with 1000 bytes held and 500 written, 1500 reaches 1300, so 300 bytes
        ''' fill the block, it is flushed, and the next pass copies the remaining 200 from offset
        ''' 300 (500 - 200). A block filled exactly to 1300 is also flushed at once, and intTimeout
        ''' is passed on to each flush.
        ''' </summary>
        Public Sub Write(bytes() As Byte, intTimeout As Integer)

            Dim intDataSent As Integer
            Dim intDataToSend As Integer
            Dim intSendBufferLeft As Integer
            If IsNothing(bytes) Then Exit Sub

            intDataToSend = (bytes.Length)
            intDataSent = 0

            Do While intDataToSend > 0
                If (intDataToSend + mintBufferOutputPointer) >= BYTE_BUFFER_SIZE Then
                    intSendBufferLeft = BYTE_BUFFER_SIZE - mintBufferOutputPointer

                    '   Complete the buffer
                    Array.Copy(bytes, intDataSent, mBytes, mintBufferOutputPointer, intSendBufferLeft)

                    '   Increment the buffer pointers
                    mintBufferOutputPointer += intSendBufferLeft

                    intDataSent += intSendBufferLeft

                    '   Flush the buffer
                    Flush(intTimeout)

                    intDataToSend -= intSendBufferLeft
                Else
                    '   Update the buffer
                    Array.Copy(bytes, bytes.Length - intDataToSend, mBytes, mintBufferOutputPointer, intDataToSend)

                    '   Increment the buffer pointers
                    mintBufferOutputPointer += intDataToSend

                    '   Exit
                    intDataToSend = 0
                End If
            Loop

        End Sub

        '   Flush the buffer
        Public Sub Flush(intTimeout As Integer)
            ' Sends the filled part of the block through WriteData and always empties the buffer
            ' afterwards.
            Dim bytes() As Byte
            Dim amstcp As AMSTCPClient

            ' An empty buffer means there is nothing to send.
            If mintBufferOutputPointer = 0 Then Exit Sub
            amstcp = mAMSTCPClient
            Try
                ' Only the filled part is copied; for example, 200 bytes held give a 200-byte
                ' array.
                ReDim bytes(mintBufferOutputPointer - 1)
                Array.Copy(mBytes, 0, bytes, 0, mintBufferOutputPointer)

                ' NoDelay sends a partial block at once, and the flag makes WriteData send
                ' directly instead of buffering again.
                amstcp.NoDelay = True
                amstcp.mblnFlushingData = True

                amstcp.WriteData(bytes, intTimeout)

            Finally
                ' Runs even if the write throws, so a failed block is discarded rather than kept
                ' for a retry.
                Try
                    amstcp.mblnFlushingData = False
                    Reset()
                Catch ex As Exception
                    ShowError("An error has occurred in OutputBuffer.Flush.", ex)
                End Try
            End Try
            amstcp = Nothing
        End Sub

        '   ResetBuffer allows the flush of all underlying buffers
        '   without disturbing the current "flushing" setting of the 
        '   port.  
        Public Sub Reset()
            ' Turns NoDelay off again after a flush; without a client the NoDelay setter only
            ' logs, so this does not fail while disconnected.
            mAMSTCPClient.NoDelay = False
            mintBufferOutputPointer = 0
        End Sub

    End Class

    ''' <summary>
    ''' State for OnDataSentWaitCallback, filled in by the writer thread's AsyncSendCallback.
    ''' </summary>
    Friend Structure DataSentEventData
        Public mintNoOfBytesSent As Integer
        Public mAMSTCPClient As AMSTCPClient
    End Structure

End Class

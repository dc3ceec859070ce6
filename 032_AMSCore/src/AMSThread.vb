Imports System.Threading

''' <summary>
''' An object with a worker thread of its own. StartThread runs OnThreadStarting, RunThread and
''' OnThreadExiting on a new background thread; StopThread sets the terminate event and waits for the
''' thread to end. Code on the thread waits through WaitForEvent, which throws
''' AMSCoreTerminateThreadException once the terminate event is set, so loops end at their next wait.
''' </summary>
Public MustInherit Class AMSThread
    Inherits Disposable

    ''' <summary>What WaitForEvent returns when the event it waited for was set.</summary>
    Private Const WAIT_EVENT_SIGNALLED As Integer = 1

    Private Shared mintLastThreadID As Integer

    Private ReadOnly mintAMSThreadID As Integer
    Private ReadOnly mmreTerminate As New ManualResetEvent(False)
    Private ReadOnly mobjStartLock As New Object

    ''' <summary>The current (or last) thread; Nothing before the first StartThread.</summary>
    Protected mThread As Thread

    Public Sub New()
        mintAMSThreadID = Interlocked.Increment(mintLastThreadID)
    End Sub

    ''' <summary>A number of this object, unique in the process, for the logs.</summary>
    Public ReadOnly Property AMSThreadID() As Integer
        Get
            Return mintAMSThreadID
        End Get
    End Property

    ''' <summary>
    ''' Starts the thread unless it is running already. An empty name gives the class name and
    ''' AMSThreadID. The thread is a single-threaded apartment, as the file dialogs that some threads
    ''' show need.
    ''' </summary>
    Public Sub StartThread(ByVal strName As String)
        SyncLock mobjStartLock
            If HasBeenDisposed Then Return
            If mThread IsNot Nothing AndAlso mThread.IsAlive Then Return
            mmreTerminate.Reset()
            Dim thd As New Thread(AddressOf ThreadMain)
            thd.IsBackground = True
            If String.IsNullOrEmpty(strName) Then strName = Me.GetType().Name & " " & mintAMSThreadID
            thd.Name = strName
            thd.SetApartmentState(ApartmentState.STA)
            mThread = thd
            thd.Start()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Tells the thread to stop and waits up to intTimeout ms (-1: no limit) for it to end. True when
    ''' the thread has ended (or never ran); False on a timeout or when the thread stops itself.
    ''' </summary>
    Public Function StopThread(ByVal intTimeout As Integer) As Boolean
        Dim thd As Thread = mThread
        If thd Is Nothing Then Return True
        mmreTerminate.Set()
        If thd Is Thread.CurrentThread Then Return False
        If Not thd.IsAlive Then Return True
        Return thd.Join(intTimeout)
    End Function

    ''' <summary>
    ''' Waits up to intTimeout ms (-1: no limit) for ev, or only for the time when ev is Nothing.
    ''' Returns 1 when ev was set and WaitHandle.WaitTimeout (258) when the time ran out; throws
    ''' AMSCoreTerminateThreadException when the thread was told to stop, before or during the wait.
    ''' </summary>
    Public Function WaitForEvent(ByVal ev As WaitHandle, ByVal intTimeout As Integer) As Integer
        Dim waitHandles() As WaitHandle
        If ev Is Nothing Then
            waitHandles = New WaitHandle() {mmreTerminate}
        Else
            waitHandles = New WaitHandle() {mmreTerminate, ev}
        End If
        Dim intIndex As Integer = WaitHandle.WaitAny(waitHandles, intTimeout, False)
        If intIndex = 0 Then Throw New AMSCoreTerminateThreadException("AMSThread.WaitForEvent")
        If intIndex = WaitHandle.WaitTimeout Then Return WaitHandle.WaitTimeout
        Return WAIT_EVENT_SIGNALLED
    End Function

    ''' <summary>The thread's work. It returns, or ends by AMSCoreTerminateThreadException, when told to stop.</summary>
    Protected MustOverride Sub RunThread()

    ''' <summary>Runs on the new thread before RunThread.</summary>
    Protected Overridable Sub OnThreadStarting()
    End Sub

    ''' <summary>Runs on the thread after RunThread, however it ended.</summary>
    Protected Overridable Sub OnThreadExiting()
    End Sub

    Private Sub ThreadMain()
        Try
            OnThreadStarting()
            RunThread()
        Catch ex As AMSCoreTerminateThreadException
            ' Told to stop.
        Catch ex As ThreadAbortException
            Thread.ResetAbort()
        Catch ex As Exception
            Trace.WriteLine(Thread.CurrentThread.Name & ": " & ex.ToString())
        Finally
            OnThreadExiting()
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        Try
            If Not HasBeenDisposed AndAlso blnDisposing Then
                StopThread(5000)
            End If
        Finally
            MyBase.Dispose(blnDisposing)
        End Try
    End Sub

End Class

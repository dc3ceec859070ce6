Imports Draderex.Utils
Imports System.Threading

''' <summary>
''' The agent's own long-lived task. It records every other ClientTask with its thread, stops them
''' all on disconnect, and hands tasks that exit to a separate disposal thread.
''' </summary>
Friend NotInheritable Class TaskManager
    Inherits ClientTask

    Private Const TMS_STRING_RESTARTING_TASK_MANAGER As String = _
        "Restarting task manager..."
    Private Const TMS_STRING_STOPPING_TASK_MANAGER As String = _
        "Stopping task manager..."
    Private Const TMS_STRING_CONNECT_TO_SERVER As String = _
        "Connecting to server..."
    Private Const TMS_STRING_READ_MESSAGE As String = _
        "Waiting for message from server..."
    Private Const TMS_STRING_START_TASK_TO_CONNECT_TO_PORT_READ As String = _
        "Starting task (thread) to connect to server at port..."
    Private Const TMS_STRING_STOPPING_ALL_TASKS As String = _
        "Stopping all client tasks..."
    Private Const TMS_STRING_FINISHED_STOPPING_ALL_TASKS As String = _
        "Finished stopping all client tasks..."

    Private mClientTaskDisposalThread As ClientTaskDisposalThread
    Private mhtClientTasks As Hashtable
    Private mblnStoppingAllTasks As Boolean

    Public Sub New(ByVal agt As Agent)
        MyBase.New(agt)

        Me.mblnStoppingAllTasks = False
    End Sub

    Public Sub ReconfigureServer()
        ' Restarts only when StopThread reports that the thread stopped.
        If MyBase.StopThread(System.Threading.Timeout.Infinite) Then
            ' All right, this is a bit odd.  In most situations, the
            ' OnThreadExiting() method is better used than its counterpart,
            ' OnThreadStarting(), because typically during the initialization
            ' phase of a thread, there are a number of thread-related
            ' resources that the thread needs to create and control.
            ' However, in this case we want the server name and port to
            ' be reset.  Instead of creating another method in this class
            ' (for use by both this ReconfigureServer() method and an
            ' override of the OnThreadExiting() method), we just exit the
            ' current thread and create a new one to perform the necessary
            ' processing.
            MyBase.StartThread("")
        End If
    End Sub

    ''' <summary>
    ''' Only these three command types run on this task. Every other command is refused.
    ''' </summary>
    Protected Overrides Function AcceptableCommand(ByVal c As Command) As Boolean
        If TypeOf c Is ConnectToCommand Then
            Return True
        ElseIf TypeOf c Is HostnameCommand Then
            Return True
        ElseIf TypeOf c Is VersionCommand Then
            Return True
        End If
        Return False
    End Function

    Public Sub StopAllTasks()
        Try
            Try
                SyncLock Me
                    ' The flag makes OnClientTaskExiting return early for each task stopped below.
                    ' Without it, an exiting task would wait on SyncRoot, which this method holds
                    ' while it waits for that task to stop. Returning early also keeps the
                    ' Hashtable unchanged while it is being enumerated.
                    mblnStoppingAllTasks = True
                End SyncLock
                SyncLock mhtClientTasks.SyncRoot
                    Try
                        Dim id As IDictionaryEnumerator = mhtClientTasks.GetEnumerator

                        While id.MoveNext
                            Dim ct As ClientTask = CType(id.Key, ClientTask)
                            ' Tasks are stopped one after another, so the total wait can be the
                            ' sum of the per-task limits.
                            ct.StopThread(5000)
                            ct.Dispose()
                        End While
                    Catch ex As Exception
                        Throw ex
                    Finally
                        ' The table is emptied even after an error, so no stopped task stays
                        ' recorded.
                        mhtClientTasks.Clear()
                    End Try
                End SyncLock
            Catch ex As Exception
                GarreFenDlg.LogMessage( _
                    "An error has occurred in TaskManger.StopAllTasks. " + _
                    ex.Message)
            End Try
        Finally
            mblnStoppingAllTasks = False
        End Try
    End Sub

    Protected Overrides Sub OnThreadStarting()
        Try
            ' A fresh table and disposal thread are created on every start, so each restart begins
            ' with no recorded tasks.
            mhtClientTasks = New Hashtable
            mClientTaskDisposalThread = New ClientTaskDisposalThread
            mClientTaskDisposalThread.StartThread("")
        Catch ex As Exception
            Agent.ShowError( _
                "An error has occurred in TaskManger.OnThreadStarting.", ex)
        End Try
    End Sub

    Protected Overrides Sub OnThreadExiting()
        Try
            ' Disposing the disposal thread stops it and disposes any tasks still queued.
            mClientTaskDisposalThread.Dispose()
            mClientTaskDisposalThread = Nothing
            mhtClientTasks = Nothing
        Catch ex As Exception
            Agent.ShowError( _
                "An error has occurred in TaskManger.OnThreadExiting.", ex)
        End Try
    End Sub

    Protected Overrides Sub OnConnectedToServer()
    End Sub

    Protected Overrides Sub OnPeerDisconnected()
        ' If a disconnect notice is received from the server, abort
        ' all active agent state machines and then restart the connection.
        StopAllTasks()
        If MyBase.StopThread(10000) Then
            MyBase.StartThread("")
        End If
    End Sub

    Protected Overrides Sub OnNetworkFailure()
        ' A network failure is handled the same way as a disconnect from the server.
        OnPeerDisconnected()
    End Sub

    Public Sub OnClientTaskStarting(ByVal ct As ClientTask, ByVal thd As Thread)
        Try
            ' The "details" are irrelevant -
            ' we don't need to re-acquire the lock.
            If ct Is Me Then
                ' Don't bother to record this task - it exists for
                ' the life of the Agent.
                Return
            End If
            With mhtClientTasks
                SyncLock .SyncRoot
                    ' Adding the same task twice throws on the duplicate key, and the error is
                    ' reported through ShowError.
                    .Add(ct, thd)
                End SyncLock
            End With
        Catch ex As Exception
            Agent.ShowError( _
                "An error has occurred in TaskManger.OnClientTaskStarting.", ex)
        End Try
    End Sub

    Public Sub OnClientTaskExiting(ByVal ct As ClientTask, ByVal thd As Thread)
        Try
            ' The "detail" are irrelevant,
            ' we don't need to re-acquire the lock.
            If ct Is Me Then
                ' Don't bother to record this task - it exists for
                ' the life of the Agent.
                Return
            End If
            SyncLock Me
                If mblnStoppingAllTasks Then
                    Return
                End If
            End SyncLock
            With mhtClientTasks
                SyncLock .SyncRoot
                    Try
                        ' Stopping and disposing is left to the disposal thread rather than done
                        ' by the caller of this callback. Errors are ignored, so a task that is
                        ' not in the table is dropped silently.
                        mClientTaskDisposalThread.AddDisposalClientTask( _
                            ct, .Item(ct))
                        mhtClientTasks.Remove(ct)
                    Catch ex As Exception
                        ' Ignore errors thrown here
                    End Try
                End SyncLock
            End With
        Catch ex As Exception
            Agent.ShowError( _
                "An error has occurred in TaskManger.OnClientTaskStarting.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Queue of exited tasks waiting to be stopped and disposed. Each wake drains the whole list,
    ''' so one Set can cover several additions.
    ''' </summary>
    Private NotInheritable Class ClientTaskDisposalThread
        Inherits DRADEREXThread

        Private Structure ClientTaskDisposalInfo
            Public mct As ClientTask
            Public mthd As Thread
        End Structure

        Private malClientTasks As ArrayList
        Private mareWait As AutoResetEvent

        Public Sub New()
            MyBase.New()

            Me.malClientTasks = New ArrayList
            Me.mareWait = New AutoResetEvent(False)
        End Sub

        Public Sub AddDisposalClientTask( _
            ByVal ct As ClientTask, ByVal thdClientTask As Thread)

            SyncLock Me.malClientTasks
                Dim cti As ClientTaskDisposalInfo

                cti.mct = ct
                cti.mthd = thdClientTask
                Me.malClientTasks.Add(cti)
            End SyncLock
            ' Set is called after the lock is released. The event starts unsignalled, so the
            ' thread sleeps until the first addition.
            Me.mareWait.Set()
        End Sub

        Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
            If Not Me.HasBeenDisposed Then
                Try
                    If blnDisposing Then
                        ' The thread is stopped before the remaining tasks are disposed, so it
                        ' cannot drain the list at the same time.
                        MyBase.StopThread(5000)
                        Me.DisposeAllClientTasks()
                    End If
                Finally
                    MyBase.Dispose(blnDisposing)
                End Try
            End If
        End Sub

        Protected Overrides Sub RunThread()
            Dim blnTerminate As Boolean = False

            ' Only the terminate exception ends the loop. Any other error is swallowed so that
            ' disposal keeps running.
            Do Until blnTerminate
                Try
                    If MyBase.WaitForEvent(Me.mareWait, System.Threading.Timeout.Infinite) = 1 Then
                        ' Terminate event has been set.  Since there are
                        ' no resources to clean up, just ignore the event.
                    End If
                    Me.DisposeAllClientTasks()
                Catch ex As DRADEREXCoreTerminateThreadException
                    blnTerminate = True
                Catch ex As Exception
                    ' Just ignore any exceptions here
                End Try
            Loop
        End Sub

        Private Sub DisposeAllClientTasks()
            SyncLock Me.malClientTasks
                If Me.malClientTasks.Count > 0 Then
                    ' Walks backwards so that RemoveAt(i) does not shift items not yet visited.
                    ' The lock is held while tasks stop, so AddDisposalClientTask blocks until the
                    ' drain finishes.
                    For i As Integer = Me.malClientTasks.Count - 1 To 0 Step -1
                        Dim cti As ClientTaskDisposalInfo
                        cti = Me.malClientTasks.Item(i)
                        Me.malClientTasks.RemoveAt(i)
                        With cti.mct
                            .StopThread(5000)
                            .Dispose()
                        End With
                    Next
                End If
            End SyncLock
        End Sub
    End Class
End Class

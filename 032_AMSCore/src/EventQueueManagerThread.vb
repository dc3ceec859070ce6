Imports System.Threading

''' <summary>
''' Runs queued callbacks one after another, in the order they were added, on a thread of its own, so
''' that events raised on a socket thread reach their handlers elsewhere and never out of order.
''' A callback's exception is logged and the next callback runs.
''' </summary>
Public Class EventQueueManagerThread
    Inherits AMSThread

    Private ReadOnly mqueEvents As New Queue(Of KeyValuePair(Of WaitCallback, Object))
    Private ReadOnly mareEventAdded As New AutoResetEvent(False)

    Public Sub AddEvent(ByVal callback As WaitCallback, ByVal state As Object)
        SyncLock mqueEvents
            mqueEvents.Enqueue(New KeyValuePair(Of WaitCallback, Object)(callback, state))
        End SyncLock
        mareEventAdded.Set()
    End Sub

    Protected Overrides Sub RunThread()
        Do
            WaitForEvent(mareEventAdded, System.Threading.Timeout.Infinite)
            Do
                Dim item As KeyValuePair(Of WaitCallback, Object)
                SyncLock mqueEvents
                    If mqueEvents.Count = 0 Then Exit Do
                    item = mqueEvents.Dequeue()
                End SyncLock
                Try
                    item.Key.Invoke(item.Value)
                Catch ex As Exception
                    Trace.WriteLine("EventQueueManagerThread " & AMSThreadID & ": " & ex.ToString())
                End Try
            Loop
        Loop
    End Sub

End Class

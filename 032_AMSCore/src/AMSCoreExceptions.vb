''' <summary>
''' An error of the AMS core classes. The source names the place that raised it ("Class.Method") and
''' is kept in Exception.Source.
''' </summary>
Public Class AMSCoreException
    Inherits ApplicationException

    Public Sub New(ByVal strMessage As String, ByVal strSource As String)
        MyBase.New(strMessage)
        Me.Source = strSource
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New(strMessage, exInner)
        Me.Source = strSource
    End Sub
End Class

''' <summary>A wait or a write did not complete within its time limit.</summary>
Public Class AMSCoreTimeoutException
    Inherits AMSCoreException

    Public Sub New(ByVal strSource As String)
        MyBase.New("The operation timed out.", strSource)
    End Sub
End Class

''' <summary>
''' The thread has been told to stop (AMSThread.StopThread) or the thread a wait depends on has ended.
''' Thrown out of a wait so that the thread's loop ends.
''' </summary>
Public Class AMSCoreTerminateThreadException
    Inherits AMSCoreException

    Public Sub New(ByVal strSource As String)
        MyBase.New("The thread has been told to terminate.", strSource)
    End Sub
End Class

''' <summary>A connection could not be made within the allowed number of attempts.</summary>
Public Class AMSCoreMaxConnectionAttemptsException
    Inherits AMSCoreException

    Public Sub New(ByVal strSource As String)
        MyBase.New("The maximum number of connection attempts has been reached.", strSource)
    End Sub
End Class

''' <summary>
''' Base of the objects that hold resources: Dispose() runs Dispose(True) once and the finalizer runs
''' Dispose(False). A subclass overrides Dispose(Boolean), checks HasBeenDisposed first, frees what it
''' holds when blnDisposing is True and calls MyBase.Dispose in its Finally.
''' </summary>
Public MustInherit Class Disposable
    Implements IDisposable

    Private mblnDisposed As Boolean

    Public ReadOnly Property HasBeenDisposed() As Boolean
        Get
            Return mblnDisposed
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        mblnDisposed = True
    End Sub

    Protected Overrides Sub Finalize()
        Try
            Dispose(False)
        Finally
            MyBase.Finalize()
        End Try
    End Sub

End Class

''' <summary>
''' Progress dialog shown while a long job runs (loading every grid row, deleting, printing or
''' re-sending files). The caller sets pb1's range, moves its Value and writes lblStatus; it reads
''' Cancelled between steps, or handles ProgressCancelled to stop at once.
''' </summary>
Public Class Progress

    Private mCancelled As Boolean

    ''' <summary>Raised once when the user presses Cancel.</summary>
    Public Event ProgressCancelled()

    ''' <summary>True once the user has pressed Cancel.</summary>
    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return mCancelled
        End Get
    End Property

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If mCancelled Then Exit Sub
        mCancelled = True
        cmdCancel.Enabled = False
        lblStatus.Text = "Cancelling..."
        RaiseEvent ProgressCancelled()
    End Sub

End Class

''' <summary>
''' Handles the ROLLBACKTRANS command by rolling back the transaction held by the inherited
''' mDatabase object.
''' </summary>
Friend NotInheritable Class RollbackTransactionCommand
    Inherits DBCommand

    Public Sub New()
        MyBase.New("ROLLBACKTRANS")
    End Sub

    Protected Overrides Sub DBExecute()
        mDatabase.RollbackTransaction()
    End Sub
End Class

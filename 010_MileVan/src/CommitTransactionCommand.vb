Option Strict On
Option Explicit On
Option Compare Binary

' DBMSG syntax:
'     DBMSG <database operation>
'
' Example:
'     DBMSG COMMITTRANS

Friend NotInheritable Class CommitTransactionCommand
    Inherits DBCommand

#Region "Public Interface"
    Public Sub New()
        MyBase.New("COMMITTRANS")
    End Sub
#End Region

#Region "Private Implementation"
    ''' <summary>
    ''' Reached only through DBCommand.Execute, which has already found an open Database and stored
    ''' it in mDatabase before this runs.
    ''' </summary>
    Protected Overrides Sub DBExecute()
        mDatabase.CommitTransaction()
    End Sub
#End Region

End Class

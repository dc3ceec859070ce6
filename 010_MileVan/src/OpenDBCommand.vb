''' <summary>
''' Opens the database named by its single argument and adds it to the client task's disposables
''' list. If a Database is already in that list, it raises DatabaseAlreadyOpenException, so each
''' task holds at most one database opened this way.
''' </summary>
Friend NotInheritable Class OpenDBCommand
    Inherits DBCommand

    Public Sub New()
        MyBase.New("OPENDB")
    End Sub

    Public Overrides Sub Execute()
        Dim disp As Disposable

        For Each disp In mClientTask.mDisposablesList
            If TypeOf disp Is Database Then
                mDatabase = CType(disp, Database)
                Exit For
            End If
        Next
        If mDatabase Is Nothing Then
            ValidateArgumentCount(1, True)
            mDatabase = New Database
            mDatabase.Open(mstrArguments(0))
            mClientTask.mDisposablesList.Add(mDatabase)
        Else
            Throw New DatabaseAlreadyOpenException("OpenDBCommand.Execute")
        End If
    End Sub


End Class

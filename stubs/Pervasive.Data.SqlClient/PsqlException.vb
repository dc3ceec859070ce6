' Stand-in for the Pervasive PSQL ADO.NET provider (Pervasive.Data.SqlClient, outside code): the provider's
' exception, carrying the PostgreSQL/Npgsql error it wraps.
Namespace Pervasive.Data.SqlClient

    Public Class PsqlException
        Inherits DbException

        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub

        ''' <summary>
        ''' Wraps an Npgsql or socket error; a PsqlException passes through unchanged. PostgreSQL's unique
        ''' violation and its refusal of a connection over the limit get the texts of Pervasive's duplicate
        ''' key and full user count, which the client looks for.
        ''' </summary>
        Friend Shared Function From(ex As Exception) As Exception
            If TypeOf ex Is PsqlException Then Return ex
            Dim postgres As Npgsql.PostgresException = TryCast(ex, Npgsql.PostgresException)
            If postgres IsNot Nothing AndAlso postgres.SqlState = "23505" Then
                Return New PsqlException("The record has a key field containing a duplicate value. " & ex.Message, ex)
            End If
            If postgres IsNot Nothing AndAlso postgres.SqlState = "53300" Then
                Return New PsqlException("The maximum number of user count licenses has been reached. " & ex.Message, ex)
            End If
            If TypeOf ex Is DbException OrElse TypeOf ex Is Net.Sockets.SocketException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is TimeoutException Then
                Return New PsqlException(ex.Message, ex)
            End If
            Return ex
        End Function
    End Class

End Namespace

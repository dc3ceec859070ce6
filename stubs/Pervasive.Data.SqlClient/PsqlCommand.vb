' Stand-in for the Pervasive PSQL ADO.NET provider (Pervasive.Data.SqlClient, outside code): a PsqlCommand
' that runs on the Npgsql connection of its PsqlConnection, after turning the Pervasive-only SQL the client
' sends into PostgreSQL (see PervasiveSql.ToPostgreSql), a PsqlParameter for its ? markers (an Npgsql parameter),
' and a PsqlDataAdapter whose tables keep the column names as the statement spells them.
Namespace Pervasive.Data.SqlClient

    Public Class PsqlCommand
        Inherits DbCommand

        Private ReadOnly mInner As New Npgsql.NpgsqlCommand()
        Private mConnection As PsqlConnection
        Private mCommandText As String = ""

        Public Sub New()
        End Sub

        Public Sub New(commandText As String, connection As PsqlConnection)
            Me.CommandText = commandText
            mConnection = connection
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return mCommandText
            End Get
            Set(value As String)
                mCommandText = If(value, "")
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return mInner.CommandTimeout
            End Get
            Set(value As Integer)
                mInner.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return mInner.CommandType
            End Get
            Set(value As CommandType)
                mInner.CommandType = value
            End Set
        End Property

        Public Overloads Property Connection As PsqlConnection
            Get
                Return mConnection
            End Get
            Set(value As PsqlConnection)
                mConnection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
            Set(value As DbConnection)
                mConnection = DirectCast(value, PsqlConnection)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return mInner.Parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return mInner.Transaction
            End Get
            Set(value As DbTransaction)
                mInner.Transaction = DirectCast(value, Npgsql.NpgsqlTransaction)
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean

        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return mInner.UpdatedRowSource
            End Get
            Set(value As UpdateRowSource)
                mInner.UpdatedRowSource = value
            End Set
        End Property

        Public Overrides Sub Cancel()
            mInner.Cancel()
        End Sub

        Public Overrides Sub Prepare()
            Ready().Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return mInner.CreateParameter()
        End Function

        ''' <summary>The rows changed; a batch that only reads gives the rows it read.</summary>
        Public Overrides Function ExecuteNonQuery() As Integer
            Try
                Dim command As Npgsql.NpgsqlCommand = Ready()
                Dim rows As Integer = command.ExecuteNonQuery()
                If rows = -1 AndAlso command.Statements.Any(Function(s) s.StatementType = Npgsql.StatementType.Select) Then
                    rows = CInt(command.Statements.Where(Function(s) s.StatementType = Npgsql.StatementType.Select).Sum(Function(s) CLng(s.Rows)))
                End If
                Return rows
            Catch ex As Exception
                Throw PsqlException.From(ex)
            End Try
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Try
                Return Ready().ExecuteScalar()
            Catch ex As Exception
                Throw PsqlException.From(ex)
            End Try
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Try
                Return Ready().ExecuteReader(behavior)
            Catch ex As Exception
                Throw PsqlException.From(ex)
            End Try
        End Function

        ''' <summary>Binds the inner command to the open Npgsql connection and sets the translated text.</summary>
        Private Function Ready() As Npgsql.NpgsqlCommand
            If mConnection Is Nothing Then Throw New InvalidOperationException("The command has no connection.")
            If mConnection.State <> ConnectionState.Open OrElse mConnection.Inner Is Nothing Then
                Throw New InvalidOperationException("The connection is not open.")
            End If
            mInner.Connection = mConnection.Inner
            If mInner.CommandType = CommandType.Text Then
                mInner.CommandText = PervasiveSql.ToPostgreSql(mCommandText, If(mInner.Parameters.Count = 0, Nothing, mInner.Parameters.Select(Function(p) p.ParameterName).ToList()))
            Else
                mInner.CommandText = mCommandText
            End If
            Return mInner
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then mInner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A parameter of a PsqlCommand; the command's ? markers take its parameters in order.</summary>
    Public Class PsqlParameter
        Inherits Npgsql.NpgsqlParameter

        Public Sub New(parameterName As String, value As Object)
            MyBase.New(parameterName, value)
        End Sub
    End Class

    Public Class PsqlDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As PsqlConnection)
            SelectCommand = New PsqlCommand(selectCommandText, selectConnection)
        End Sub

        Public Sub New(selectCommand As PsqlCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Protected Overrides Function Fill(dataTables As DataTable(), startRecord As Integer, maxRecords As Integer, command As IDbCommand, behavior As CommandBehavior) As Integer
            Dim rows As Integer = MyBase.Fill(dataTables, startRecord, maxRecords, command, behavior)
            For Each table As DataTable In dataTables
                PervasiveSql.RestoreColumnNames(table, command.CommandText)
            Next
            Return rows
        End Function

        Protected Overrides Function Fill(dataSet As DataSet, startRecord As Integer, maxRecords As Integer, srcTable As String, command As IDbCommand, behavior As CommandBehavior) As Integer
            Dim rows As Integer = MyBase.Fill(dataSet, startRecord, maxRecords, srcTable, command, behavior)
            PervasiveSql.RestoreColumnNames(dataSet.Tables(srcTable), command.CommandText)
            Return rows
        End Function
    End Class

End Namespace

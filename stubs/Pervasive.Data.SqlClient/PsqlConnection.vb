' Stand-in for the Pervasive PSQL ADO.NET provider (Pervasive.Data.SqlClient, outside code): a PsqlConnection
' over an Npgsql connection to PostgreSQL. The Pervasive connection string the client builds (ServerDSN, UID,
' PWD, Host, Port, ...) is turned into an Npgsql one; ServerDSN names the PostgreSQL database.
Namespace Pervasive.Data.SqlClient

    Public Enum PsqlCloseBehavior
        CloseNormal = 0
    End Enum

    Public Delegate Sub PsqlInfoMessageEventHandler(sender As Object, e As PsqlInfoMessageEventArgs)

    Public Class PsqlInfoMessageEventArgs
        Inherits EventArgs
        Private ReadOnly mMessage As String
        Public Sub New(message As String)
            mMessage = message
        End Sub
        Public ReadOnly Property Message As String
            Get
                Return mMessage
            End Get
        End Property
    End Class

    Public Class PsqlConnection
        Inherits DbConnection

        Private mConnectionString As String = ""
        Private mDatabase As String = ""
        Private mDataSource As String = ""
        Private mNpgsql As Npgsql.NpgsqlConnection

        Public Event InfoMessage As PsqlInfoMessageEventHandler

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(value As String)
                mConnectionString = If(value, "")
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return mDatabase
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return mDataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                If mNpgsql Is Nothing OrElse mNpgsql.State <> ConnectionState.Open Then Return ""
                Return mNpgsql.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If mNpgsql Is Nothing Then Return ConnectionState.Closed
                Return mNpgsql.State
            End Get
        End Property

        ''' <summary>The open Npgsql connection the commands of this connection run on.</summary>
        Friend ReadOnly Property Inner As Npgsql.NpgsqlConnection
            Get
                Return mNpgsql
            End Get
        End Property

        ''' <summary>
        ''' Maps the Pervasive keywords to Npgsql ones: ServerDSN → Database, UID → Username, PWD → Password,
        ''' Host, Port, Pooling, ConnectionTimeout → Timeout, InitialCommandTimeout → Command Timeout.
        ''' Pervasive-only keywords (Encrypt, ConnectionRetryCount, ...) have no PostgreSQL meaning and are dropped.
        ''' </summary>
        Friend Shared Function ToNpgsqlConnectionString(pervasive As String) As String
            Dim b As New Npgsql.NpgsqlConnectionStringBuilder()
            For Each part As String In pervasive.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq <= 0 Then Continue For
                Dim key As String = part.Substring(0, eq).Trim().ToUpperInvariant()
                Dim value As String = part.Substring(eq + 1).Trim()
                Select Case key
                    Case "SERVERDSN", "DBQ", "DATABASE" : b.Database = value.ToLowerInvariant() ' Pervasive's names ignore case; the server keeps them lower case
                    Case "UID", "USER ID" : b.Username = value
                    Case "PWD", "PASSWORD" : b.Password = value
                    Case "HOST", "SERVER", "SERVERNAME" : b.Host = value
                    Case "PORT" : b.Port = CInt(value)
                    Case "POOLING" : b.Pooling = Boolean.Parse(value)
                    Case "CONNECTIONTIMEOUT" : b.Timeout = CInt(value)
                    Case "INITIALCOMMANDTIMEOUT" : b.CommandTimeout = CInt(value)
                End Select
            Next
            Return b.ConnectionString
        End Function

        Public Overrides Sub Open()
            If State = ConnectionState.Open Then Return
            Dim npgsqlString As String = ToNpgsqlConnectionString(mConnectionString)
            Dim b As New Npgsql.NpgsqlConnectionStringBuilder(npgsqlString)
            mDatabase = b.Database
            mDataSource = b.Host
            mNpgsql = New Npgsql.NpgsqlConnection(npgsqlString)
            AddHandler mNpgsql.StateChange, AddressOf Inner_StateChange
            AddHandler mNpgsql.Notice, AddressOf Inner_Notice
            Try
                mNpgsql.Open()
            Catch ex As Exception
                Dim failed As Npgsql.NpgsqlConnection = mNpgsql
                mNpgsql = Nothing
                failed.Dispose()
                Throw PsqlException.From(ex)
            End Try
        End Sub

        Public Overrides Sub Close()
            If mNpgsql Is Nothing Then Return
            mNpgsql.Close()
        End Sub

        Public Overloads Sub Close(behavior As PsqlCloseBehavior)
            Close()
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            If mNpgsql Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            mNpgsql.ChangeDatabase(databaseName)
            mDatabase = databaseName
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            If mNpgsql Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Return mNpgsql.BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New PsqlCommand() With {.Connection = Me}
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso mNpgsql IsNot Nothing Then
                mNpgsql.Dispose()
                mNpgsql = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub Inner_StateChange(sender As Object, e As StateChangeEventArgs)
            OnStateChange(e)
        End Sub

        Private Sub Inner_Notice(sender As Object, e As Npgsql.NpgsqlNoticeEventArgs)
            RaiseEvent InfoMessage(Me, New PsqlInfoMessageEventArgs(e.Notice.MessageText))
        End Sub
    End Class

End Namespace

' Stand-in for the DRADEREX server: its databases, which the real server keeps in Pervasive PSQL and
' this stand-in keeps in PostgreSQL. At start it makes, for each company of users.txt, the company
' database <ServerVersion><Company> and the programs database <ServerVersion>Pgms, and applies the data
' folder's Company.sql or Pgms.sql to a database that holds none of the file's tables yet (a database
' holding only some of them is reported). Settings:
'   Database.Host, Database.Port   the PostgreSQL server (no Database.Host: nothing is prepared)
'   Database.User, Database.Password   a role with LOGIN and CREATEDB; the client gets it in LOADMENU
'   Database.Maintenance            the database to connect to for CREATE DATABASE (default postgres)
Public NotInheritable Class ServerDatabase

    Public Const CompanySqlFileName As String = "Company.sql"
    Public Const PgmsSqlFileName As String = "Pgms.sql"

    Private Sub New()
    End Sub

    Public Shared Function ServerVersion(ByVal settings As ServerSettings) As String
        Return settings.Value("ServerVersion", "V1")
    End Function

    ''' <summary>The company database's name as the client builds it: server version and company, in lower case (Pervasive's names ignore case).</summary>
    Public Shared Function CompanyDatabaseName(ByVal settings As ServerSettings, ByVal company As String) As String
        Return (ServerVersion(settings) & company).ToLowerInvariant()
    End Function

    Public Shared Function PgmsDatabaseName(ByVal settings As ServerSettings) As String
        Return (ServerVersion(settings) & "Pgms").ToLowerInvariant()
    End Function

    ''' <summary>Makes the missing databases and tables. Failures are logged; the server runs on.</summary>
    Public Shared Sub Prepare(ByVal settings As ServerSettings, ByVal companies As IEnumerable(Of String))
        If settings.Value("Database.Host") Is Nothing Then
            TunnelServer.Log("No Database.Host setting: no databases prepared.")
            Return
        End If
        Dim wanted As New List(Of KeyValuePair(Of String, String))
        For Each company In companies
            wanted.Add(New KeyValuePair(Of String, String)(CompanyDatabaseName(settings, company), CompanySqlFileName))
        Next
        wanted.Add(New KeyValuePair(Of String, String)(PgmsDatabaseName(settings), PgmsSqlFileName))
        For Each database In wanted
            Try
                PrepareDatabase(settings, database.Key, Path.Combine(settings.DataFolder, database.Value))
            Catch ex As Exception
                TunnelServer.Log("Database {0} not prepared: {1}", database.Key, ex.Message)
            End Try
        Next
    End Sub

    Private Shared Function ConnectionString(ByVal settings As ServerSettings, ByVal database As String) As String
        Dim builder As New Npgsql.NpgsqlConnectionStringBuilder()
        builder.Host = settings.Value("Database.Host")
        builder.Port = Integer.Parse(settings.Value("Database.Port", "5432"))
        builder.Username = settings.Value("Database.User")
        builder.Password = settings.Value("Database.Password")
        builder.Database = database
        builder.Pooling = False
        Return builder.ConnectionString
    End Function

    ''' <summary>An open connection to the programs database (the delivered documents' tables).</summary>
    Public Shared Function OpenPgms(ByVal settings As ServerSettings) As Npgsql.NpgsqlConnection
        Dim connection As New Npgsql.NpgsqlConnection(ConnectionString(settings, PgmsDatabaseName(settings)))
        connection.Open()
        Return connection
    End Function

    Private Shared Sub PrepareDatabase(ByVal settings As ServerSettings, ByVal name As String, ByVal sqlFile As String)
        Using maintenance As New Npgsql.NpgsqlConnection(ConnectionString(settings, settings.Value("Database.Maintenance", "postgres")))
            maintenance.Open()
            Using exists As New Npgsql.NpgsqlCommand("SELECT count(*) FROM pg_database WHERE datname = @name", maintenance)
                exists.Parameters.AddWithValue("name", name)
                If Convert.ToInt64(exists.ExecuteScalar()) = 0 Then
                    ' A database name cannot be a parameter; it is quoted as an identifier.
                    Using create As New Npgsql.NpgsqlCommand("CREATE DATABASE """ & name.Replace("""", """""") & """", maintenance)
                        create.ExecuteNonQuery()
                    End Using
                    TunnelServer.Log("Database {0} created.", name)
                End If
            End Using
        End Using

        Dim sql = File.ReadAllText(sqlFile)
        ' PostgreSQL keeps unquoted names in lower case.
        Dim fileTables = Text.RegularExpressions.Regex.Matches(sql, "CREATE\s+TABLE\s+(\w+)", Text.RegularExpressions.RegexOptions.IgnoreCase).
                         Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value.ToLowerInvariant()).ToList()
        Using connection As New Npgsql.NpgsqlConnection(ConnectionString(settings, name))
            connection.Open()
            Dim existing As New List(Of String)
            Using tables As New Npgsql.NpgsqlCommand("SELECT tablename::text FROM pg_catalog.pg_tables WHERE schemaname = current_schema()", connection)
                Using reader = tables.ExecuteReader()
                    While reader.Read()
                        existing.Add(reader.GetString(0))
                    End While
                End Using
            End Using
            Dim missing = fileTables.Except(existing).ToList()
            If missing.Count = 0 Then Return
            If missing.Count < fileTables.Count Then
                TunnelServer.Log("Database {0} lacks the tables {1} of {2}; drop the database to have it made again.",
                                 name, String.Join(", ", missing), Path.GetFileName(sqlFile))
                Return
            End If
            Using transaction = connection.BeginTransaction()
                Using apply As New Npgsql.NpgsqlCommand(sql, connection, transaction)
                    apply.ExecuteNonQuery()
                End Using
                transaction.Commit()
            End Using
            TunnelServer.Log("Database {0}: tables and sample rows made from {1}.", name, Path.GetFileName(sqlFile))
        End Using
    End Sub

End Class

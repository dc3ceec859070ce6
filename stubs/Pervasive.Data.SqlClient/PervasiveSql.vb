' Stand-in for the Pervasive PSQL ADO.NET provider (Pervasive.Data.SqlClient, outside code): turns the
' Pervasive-only SQL that the client sends into PostgreSQL. Handled: "SELECT [DISTINCT] TOP n ..." (a LIMIT n
' at the end), "Convert(x, SQL_INTEGER)" and "Convert(x, SQL_CHAR)" (a CAST), "Now()" (the server's local
' time, LOCALTIMESTAMP) and "Now() - n" (n days before it), "UPDATE t a SET a.col = ..." (the alias taken
' off the SET targets, which PostgreSQL refuses), and the system catalogue tables X$File (Xf$Id, Xf$Name) and
' X$Field (Xe$Id, Xe$File, Xe$Name), read from pg_catalog for the current schema; their names are compared in
' lower case, as PostgreSQL keeps unquoted names. The positional parameter markers ? become the named
' parameters (@name) of the command, in order. Text inside '...' literals is left as it is. The result
' columns take back the spelling the statement gives them (PostgreSQL hands them back in lower case).
Namespace Pervasive.Data.SqlClient

    Friend NotInheritable Class PervasiveSql

        Private Shared ReadOnly TopRegex As New Regex("^(\s*select\s+(?:distinct\s+)?)top\s+(\d+)\s+", RegexOptions.IgnoreCase)
        Private Shared ReadOnly ConvertRegex As New Regex("\bconvert\s*\(\s*([^(),]+?)\s*,\s*(SQL_INTEGER|SQL_CHAR|SQL_VARCHAR)\s*\)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly NowRegex As New Regex("\bnow\s*\(\s*\)(?:\s*([-+])\s*(\d+(?:\.\d+)?)(?![\w.]))?", RegexOptions.IgnoreCase)
        Private Shared ReadOnly UpdateAliasRegex As New Regex("^\s*update\s+[\w$]+\s+(?:as\s+)?(?!set\b)(\w+)\s+set\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly WhereRegex As New Regex("\bwhere\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly LiteralRegex As New Regex("('(?:[^']|'')*')")
        Private Shared ReadOnly NameRegex As New Regex("(\bas\s+)?([A-Za-z_][\w$]*)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly XFileRegex As New Regex("\bX\$File\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly XFieldRegex As New Regex("\bX\$Field\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly MarkerRegex As New Regex("\?")
        Private Shared ReadOnly XNameLiteralRegex As New Regex("(\bX[fe]\$Name\s*=\s*)'((?:[^']|'')*)'", RegexOptions.IgnoreCase)

        Private Const XFileTable As String =
            "(SELECT c.oid::integer AS ""xf$id"", c.relname::text AS ""xf$name"" FROM pg_catalog.pg_class c " &
            "WHERE c.relkind IN ('r', 'v') AND c.relnamespace = (SELECT n.oid FROM pg_catalog.pg_namespace n WHERE n.nspname = current_schema())) AS x$file"

        Private Const XFieldTable As String =
            "(SELECT a.attnum::integer AS ""xe$id"", a.attrelid::integer AS ""xe$file"", a.attname::text AS ""xe$name"" " &
            "FROM pg_catalog.pg_attribute a JOIN pg_catalog.pg_class c ON c.oid = a.attrelid " &
            "WHERE a.attnum > 0 AND NOT a.attisdropped AND c.relkind IN ('r', 'v') " &
            "AND c.relnamespace = (SELECT n.oid FROM pg_catalog.pg_namespace n WHERE n.nspname = current_schema())) AS x$field"

        Private Sub New()
        End Sub

        ''' <param name="parameterNames">The names of the command's parameters, in the order of its ? markers.</param>
        Friend Shared Function ToPostgreSql(sql As String, Optional parameterNames As IList(Of String) = Nothing) As String
            If sql Is Nothing Then Return Nothing
            Dim result As String = sql
            Dim marker As Integer = 0

            Dim top As Match = TopRegex.Match(result)
            If top.Success Then
                result = top.Groups(1).Value & result.Substring(top.Length)
                Dim body As String = result.TrimEnd()
                Dim semicolon As Boolean = body.EndsWith(";")
                If semicolon Then body = body.Substring(0, body.Length - 1)
                result = body & " LIMIT " & top.Groups(2).Value & If(semicolon, ";", "")
            End If

            ' The SET clause runs up to the first WHERE outside the literals.
            Dim update As Match = UpdateAliasRegex.Match(result)
            Dim setTarget As Regex = If(update.Success, New Regex("(\bset|^|,)(\s*)" & update.Groups(1).Value & "\.", RegexOptions.IgnoreCase), Nothing)
            Dim inSet As Boolean = update.Success
            Dim parts As String() = LiteralRegex.Split(result)
            For i As Integer = 0 To parts.Length - 1 Step 2
                Dim code As String = parts(i)
                If inSet Then
                    Dim where As Match = WhereRegex.Match(code, If(i = 0, update.Length, 0))
                    Dim setEnd As Integer = If(where.Success, where.Index, code.Length)
                    code = setTarget.Replace(code.Substring(0, setEnd), "$1$2") & code.Substring(setEnd)
                    inSet = Not where.Success
                End If
                code = ConvertRegex.Replace(code, Function(m) "CAST(" & m.Groups(1).Value & If(m.Groups(2).Value.ToUpperInvariant() = "SQL_INTEGER", " AS INTEGER)", " AS VARCHAR)"))
                code = NowRegex.Replace(code, Function(m) If(m.Groups(1).Success, "(LOCALTIMESTAMP " & m.Groups(1).Value & " " & m.Groups(2).Value & " * INTERVAL '1 day')", "LOCALTIMESTAMP"))
                If parameterNames IsNot Nothing Then
                    code = MarkerRegex.Replace(code, Function(m)
                                                         marker += 1
                                                         Return If(marker <= parameterNames.Count, "@" & parameterNames(marker - 1), m.Value)
                                                     End Function)
                End If
                parts(i) = code
            Next
            result = String.Concat(parts)

            If XFileRegex.IsMatch(result) OrElse XFieldRegex.IsMatch(result) Then
                result = XNameLiteralRegex.Replace(result, Function(m) m.Groups(1).Value & "'" & m.Groups(2).Value.ToLowerInvariant() & "'")
                result = XFileRegex.Replace(result, XFileTable)
                result = XFieldRegex.Replace(result, XFieldTable)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Gives the columns that PostgreSQL named in lower case the spelling of the same name in the
        ''' statement (outside its literals), an alias ("... as DateTimeRun") before any other, e.g. "select
        ''' ButtonText from ..." gives the column ButtonText.
        ''' </summary>
        Friend Shared Sub RestoreColumnNames(table As DataTable, sql As String)
            If table Is Nothing OrElse String.IsNullOrEmpty(sql) Then Return
            Dim names As List(Of Match) = LiteralRegex.Split(sql).Where(Function(part, i) i Mod 2 = 0).
                SelectMany(Function(part) NameRegex.Matches(part).Cast(Of Match)()).ToList()
            For Each column As DataColumn In table.Columns
                If column.ColumnName <> column.ColumnName.ToLowerInvariant() Then Continue For
                Dim name As String = column.ColumnName
                Dim same As List(Of Match) = names.FindAll(Function(m) String.Equals(m.Groups(2).Value, name, StringComparison.OrdinalIgnoreCase))
                Dim spelled As Match = If(same.Find(Function(m) m.Groups(1).Success), same.FirstOrDefault())
                If spelled IsNot Nothing Then column.ColumnName = spelled.Groups(2).Value
            Next
        End Sub
    End Class

End Namespace

' Stand-in for the Pervasive PSQL ADO.NET provider (Pervasive.Data.SqlClient, outside code): turns the
' Pervasive-only SQL that the client sends into PostgreSQL. Handled: "SELECT [DISTINCT] TOP n ..." (a LIMIT n
' at the end), "Convert(x, SQL_INTEGER)" (a CAST), and the system catalogue tables X$File (Xf$Id, Xf$Name) and
' X$Field (Xe$Id, Xe$File, Xe$Name), read from pg_catalog for the current schema; their names are compared in
' lower case, as PostgreSQL keeps unquoted names.
Namespace Pervasive.Data.SqlClient

    Friend NotInheritable Class PervasiveSql

        Private Shared ReadOnly TopRegex As New Regex("^(\s*select\s+(?:distinct\s+)?)top\s+(\d+)\s+", RegexOptions.IgnoreCase)
        Private Shared ReadOnly ConvertRegex As New Regex("\bconvert\s*\(\s*([^(),]+?)\s*,\s*SQL_INTEGER\s*\)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly XFileRegex As New Regex("\bX\$File\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly XFieldRegex As New Regex("\bX\$Field\b", RegexOptions.IgnoreCase)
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

        Friend Shared Function ToPostgreSql(sql As String) As String
            If sql Is Nothing Then Return Nothing
            Dim result As String = sql

            Dim top As Match = TopRegex.Match(result)
            If top.Success Then
                result = top.Groups(1).Value & result.Substring(top.Length)
                Dim body As String = result.TrimEnd()
                Dim semicolon As Boolean = body.EndsWith(";")
                If semicolon Then body = body.Substring(0, body.Length - 1)
                result = body & " LIMIT " & top.Groups(2).Value & If(semicolon, ";", "")
            End If

            result = ConvertRegex.Replace(result, "CAST($1 AS INTEGER)")

            If XFileRegex.IsMatch(result) OrElse XFieldRegex.IsMatch(result) Then
                result = XNameLiteralRegex.Replace(result, Function(m) m.Groups(1).Value & "'" & m.Groups(2).Value.ToLowerInvariant() & "'")
                result = XFileRegex.Replace(result, XFileTable)
                result = XFieldRegex.Replace(result, XFieldTable)
            End If
            Return result
        End Function
    End Class

End Namespace

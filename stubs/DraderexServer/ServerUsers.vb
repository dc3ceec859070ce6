' Stand-in for the DRADEREX server: its users, read from <data folder>/users.txt (Company,UserID,Password
' a line; # starts a comment), and the sign-on of each tunnel session, which the menu processor records
' and the delivery channel's service reads.
Public Class ServerUsers

    Public Const UsersFileName As String = "users.txt"

    Public Class User
        Public Property Company As String
        Public Property UserID As String
        Public Property Password As String
    End Class

    ''' <summary>A signed-on user of a session, with the folders the client named in SignonRet.</summary>
    Public Class SignOn
        Public Property User As User
        Public Property InboxPath As String
        Public Property DataSourcePath As String
        Public Property SessionName As String
    End Class

    Private Shared ReadOnly s_SignOns As New Runtime.CompilerServices.ConditionalWeakTable(Of TunnelSession, SignOn)
    Private Shared s_SessionCount As Integer

    Public Shared Function Load(ByVal settings As ServerSettings) As List(Of User)
        Dim users As New List(Of User)
        Dim fileName = Path.Combine(settings.DataFolder, UsersFileName)
        If Not File.Exists(fileName) Then Return users
        For Each rawLine In File.ReadAllLines(fileName)
            Dim line = rawLine.Trim()
            If line.Length = 0 OrElse line.StartsWith("#") Then Continue For
            Dim parts = line.Split(","c)
            If parts.Length < 3 Then Continue For
            users.Add(New User With {.Company = parts(0).Trim(), .UserID = parts(1).Trim(), .Password = parts(2).Trim()})
        Next
        Return users
    End Function

    Public Shared Function Companies(ByVal settings As ServerSettings) As IEnumerable(Of String)
        Return Load(settings).Select(Function(u) u.Company).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    ''' <summary>The user of that company and ID, or Nothing.</summary>
    Public Shared Function Find(ByVal settings As ServerSettings, ByVal company As String, ByVal userID As String) As User
        Return Load(settings).FirstOrDefault(Function(u) String.Equals(u.Company, company, StringComparison.OrdinalIgnoreCase) AndAlso
                                                         String.Equals(u.UserID, userID, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Shared Function RecordSignOn(ByVal session As TunnelSession, ByVal user As User, ByVal inboxPath As String, ByVal dataSourcePath As String) As SignOn
        Dim count = Threading.Interlocked.Increment(s_SessionCount)
        Dim signOn As New SignOn With {.User = user, .InboxPath = inboxPath, .DataSourcePath = dataSourcePath,
                                       .SessionName = String.Format("{0}.{1}.{2}", user.Company.ToUpperInvariant(), user.UserID.ToUpperInvariant(), count)}
        SyncLock s_SignOns
            s_SignOns.Remove(session)
            s_SignOns.Add(session, signOn)
        End SyncLock
        Return signOn
    End Function

    ''' <summary>The session's sign-on, or Nothing when no user signed on in it.</summary>
    Public Shared Function SignOnOf(ByVal session As TunnelSession) As SignOn
        Dim signOn As SignOn = Nothing
        SyncLock s_SignOns
            s_SignOns.TryGetValue(session, signOn)
        End SyncLock
        Return signOn
    End Function

End Class

' Stand-in for the DRADEREX server: the menu processor's control of signed-on sessions, beyond the
' first sign-on that MenuProcessor checks against users.txt:
'  - a second sign-on of a user whose earlier session is still open gets ERROR ALREADY; when the
'    client signs on again asking to terminate the prior session (SignonRet field 8 "Y"), the prior
'    session gets ERROR ABANDON and is ended;
'  - a user listed in <data folder>/expired.txt (Company,UserID a line) has an expired password:
'    the sign-on gets ERROR EXPIRED with the password rules, and a SignonRet carrying a new password
'    (field 9) that meets them stores it in users.txt, takes the user off the list and signs on;
'  - the operator's console commands to the signed-on clients (Run).
Public NotInheritable Class SessionControl

    Public Const ExpiredFileName As String = "expired.txt"
    Public Const PasswordRules As String = "Your password has expired. A new password must have 6 to 8 characters and differ from the prior password."
    Public Const SamePasswordMessage As String = "New password cannot be the same as prior password."

    ''' <summary>A signed-on session: its menu channel, the channel's records, the user.</summary>
    Private Class Entry
        Public Channel As ServerChannel
        Public Records As ChannelRecords
        Public Company As String
        Public UserID As String
    End Class

    Private Shared ReadOnly s_Entries As New List(Of Entry)

    Private Sub New()
    End Sub

    Private Shared Function Field(ByVal fields As String(), ByVal index As Integer) As String
        If index < fields.Length AndAlso fields(index) IsNot Nothing Then Return fields(index)
        Return ""
    End Function

    ''' <summary>The open sessions other than the one of this channel.</summary>
    Private Shared Function OpenEntries(ByVal except As ServerChannel) As List(Of Entry)
        SyncLock s_Entries
            s_Entries.RemoveAll(Function(e) e.Channel.IsClosed)
            Return s_Entries.Where(Function(e) e.Channel IsNot except).ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' Checks a SignonRet before MenuProcessor signs the user on. False when this answered it with
    ''' an ERROR. A wrong company, user or password is left to MenuProcessor (SYYSIGN); a password
    ''' change that is accepted puts the new password into fields(2), the one MenuProcessor checks.
    ''' </summary>
    Public Shared Function SignOnAllowed(ByVal channel As ServerChannel, ByVal records As ChannelRecords, ByVal fields As String()) As Boolean
        Dim settings = channel.Settings
        Dim user = ServerUsers.Find(settings, Field(fields, 3), Field(fields, 1))
        If user Is Nothing OrElse user.Password <> Field(fields, 2) Then Return True

        Dim prior = OpenEntries(channel).FirstOrDefault(Function(e) String.Equals(e.Company, user.Company, StringComparison.OrdinalIgnoreCase) AndAlso
                                                                     String.Equals(e.UserID, user.UserID, StringComparison.OrdinalIgnoreCase))
        If prior IsNot Nothing Then
            If Field(fields, 8) <> "Y" Then
                TunnelServer.Log("Menu channel {0}: {1} already has a session in company {2}; ALREADY sent.", channel.Number, user.UserID, user.Company)
                records.Send("ERROR", "ALREADY", "User " & user.UserID & " already has a session in company " & user.Company & ".")
                Return False
            End If
            Abandon(prior)
        End If

        If IsExpired(settings, user) Then
            Dim newPassword = Field(fields, 9)
            If newPassword.Length = 0 Then
                TunnelServer.Log("Menu channel {0}: the password of {1} in company {2} has expired; EXPIRED sent.", channel.Number, user.UserID, user.Company)
                records.Send("ERROR", "EXPIRED", PasswordRules)
                Return False
            End If
            If newPassword = user.Password Then
                records.Send("ERROR", "SYYSIGN", SamePasswordMessage)
                Return False
            End If
            If newPassword.Length < 6 OrElse newPassword.Length > 8 Then
                records.Send("ERROR", "SYYSIGN", PasswordRules)
                Return False
            End If
            ChangePassword(settings, user, newPassword)
            fields(2) = newPassword
            TunnelServer.Log("Menu channel {0}: {1} in company {2} changed the expired password.", channel.Number, user.UserID, user.Company)
        End If
        Return True
    End Function

    ''' <summary>After MenuProcessor's sign-on: a session that signed on is kept as open.</summary>
    Public Shared Sub SignedOn(ByVal channel As ServerChannel, ByVal records As ChannelRecords)
        Dim signOn = ServerUsers.SignOnOf(channel.Session)
        If signOn Is Nothing Then Return
        SyncLock s_Entries
            If s_Entries.Any(Function(e) e.Channel Is channel) Then Return
            s_Entries.Add(New Entry With {.Channel = channel, .Records = records, .Company = signOn.User.Company, .UserID = signOn.User.UserID})
        End SyncLock
    End Sub

    ''' <summary>The prior session is told it is abandoned; if it is still open after a few seconds
    ''' (its client is gone), the server ends it.</summary>
    Private Shared Sub Abandon(ByVal prior As Entry)
        TunnelServer.Log("Menu channel {0}: the prior session of {1} in company {2} is abandoned.", prior.Channel.Number, prior.UserID, prior.Company)
        Try
            prior.Records.Send("ERROR", "ABANDON", "This session has been terminated because you signed on again.")
        Catch ex As Exception
            TunnelServer.Log("The prior session could not be told: {0}", ex.Message)
        End Try
        SyncLock s_Entries
            s_Entries.Remove(prior)
        End SyncLock
        Dim ender As New Thread(Sub()
                                    Thread.Sleep(3000)
                                    If Not prior.Channel.IsClosed Then
                                        prior.Channel.Session.EndSession()
                                        prior.Channel.Session.DropConnection()
                                    End If
                                End Sub) With {.IsBackground = True}
        ender.Start()
    End Sub

    Private Shared Function ExpiredList(ByVal settings As ServerSettings) As List(Of String)
        Dim fileName = Path.Combine(settings.DataFolder, ExpiredFileName)
        If Not File.Exists(fileName) Then Return New List(Of String)
        Return File.ReadAllLines(fileName).Select(Function(l) l.Trim()).Where(Function(l) l.Length > 0 AndAlso Not l.StartsWith("#")).ToList()
    End Function

    Private Shared Function KeyOf(ByVal company As String, ByVal userID As String) As String
        Return company.Trim().ToUpperInvariant() & "," & userID.Trim().ToUpperInvariant()
    End Function

    Private Shared Function IsExpired(ByVal settings As ServerSettings, ByVal user As ServerUsers.User) As Boolean
        SyncLock s_Entries
            Return ExpiredList(settings).Any(Function(l) KeyOf(l.Split(","c)(0), If(l.Contains(","), l.Split(","c)(1), "")) = KeyOf(user.Company, user.UserID))
        End SyncLock
    End Function

    ''' <summary>Marks a user's password expired (the console's expire command).</summary>
    Public Shared Sub Expire(ByVal settings As ServerSettings, ByVal company As String, ByVal userID As String)
        SyncLock s_Entries
            File.AppendAllLines(Path.Combine(settings.DataFolder, ExpiredFileName), {company & "," & userID})
        End SyncLock
    End Sub

    ''' <summary>Stores the new password in users.txt and takes the user off the expired list.</summary>
    Private Shared Sub ChangePassword(ByVal settings As ServerSettings, ByVal user As ServerUsers.User, ByVal newPassword As String)
        SyncLock s_Entries
            Dim usersFile = Path.Combine(settings.DataFolder, ServerUsers.UsersFileName)
            Dim lines = File.ReadAllLines(usersFile).Select(
                Function(line)
                    Dim parts = line.Split(","c)
                    If Not line.TrimStart().StartsWith("#") AndAlso parts.Length >= 3 AndAlso KeyOf(parts(0), parts(1)) = KeyOf(user.Company, user.UserID) Then
                        parts(2) = newPassword
                        Return String.Join(",", parts)
                    End If
                    Return line
                End Function).ToArray()
            File.WriteAllLines(usersFile, lines)
            Dim expiredFile = Path.Combine(settings.DataFolder, ExpiredFileName)
            File.WriteAllLines(expiredFile, ExpiredList(settings).Where(Function(l) KeyOf(l.Split(","c)(0), If(l.Contains(","), l.Split(","c)(1), "")) <> KeyOf(user.Company, user.UserID)))
        End SyncLock
    End Sub

    ''' <summary>
    ''' The operator's console commands for the signed-on clients; False for a line that is none of
    ''' them.
    '''   keepalive              ERROR KEEPALIVE (the client answers KEEPALIVERET)
    '''   status                 STATUS (the client answers StatusRet)
    '''   shutdown               SHUTDOWN, then ERROR MENUSYSSTOP: the server goes down and the clients
    '''                          end their sessions
    '''   error CODE message     ERROR with that code and message
    '''   expire COMPANY USER    the user's password has expired from now on
    '''   agent                  an Agent request on each delivery channel: the client's agent runs the
    '''                          command list (AgentService)
    '''   deliver COMPANY USER FILE [options]   a document for the user (DeliveryService.Deliver)
    ''' </summary>
    Public Shared Function Run(ByVal server As TunnelServer, ByVal line As String) As Boolean
        Dim parts = line.Trim().Split(New Char() {" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
        If parts.Length = 0 Then Return False
        Select Case parts(0).ToLowerInvariant()
            Case "keepalive"
                SendToAll("ERROR", "KEEPALIVE", "Are you there?")
            Case "status"
                SendToAll("STATUS")
            Case "shutdown"
                SendToAll("SHUTDOWN")
                SendToAll("ERROR", "MENUSYSSTOP", "The server is shutting down.")
            Case "error"
                If parts.Length < 2 Then Return False
                SendToAll("ERROR", parts(1), If(parts.Length > 2, parts(2), ""))
            Case "deliver"
                Return DeliveryService.Deliver(server.Settings, line.Trim().Substring(parts(0).Length))
            Case "expire"
                If parts.Length < 3 Then Return False
                Expire(server.Settings, parts(1), parts(2))
                TunnelServer.Log("The password of {0} in company {1} has expired.", parts(2), parts(1))
            Case "agent"
                TunnelServer.Log("Agent requested of {0} session(s).", DeliveryService.RequestAgents())
            Case Else
                Return False
        End Select
        Return True
    End Function

    Private Shared Sub SendToAll(ByVal command As String, ByVal ParamArray fields As String())
        Dim entries = OpenEntries(Nothing)
        For Each e In entries
            Try
                e.Records.Send(command, fields)
            Catch ex As Exception
                TunnelServer.Log("Menu channel {0}: {1} not sent: {2}", e.Channel.Number, command, ex.Message)
            End Try
        Next
        TunnelServer.Log("{0} {1} sent to {2} session(s).", command, String.Join(" ", fields), entries.Count)
    End Sub

End Class

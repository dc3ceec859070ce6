' Stand-in for the DRADEREX server: the delivery process, the service on the delivery channel (port
' setting DeliveryPort), which the client opens on STARTDELIVERY once its user signed on. Files reach
' the client's inbox folder (the one it named in SignonRet) through the client's agent: the service
' asks for the agent on this channel (AgentService.SendRequest) and has it MAKEDIR the inbox and
' PUTFILE the file, one agent request at a time. First the data folder's Menu.csv goes into the inbox,
' then the service sends
'   LOADMENU  seconds till lock, update waiting (Y/N), database port, server version, programs
'             database user and password, company database user and password (each in the client's
'             digit cipher, see EncryptDbInfo), session name, (not read), restrict to menu (Y/N),
'             seconds till logoff
' Delivered documents: the rows of DeliverHdr/DeliverDtl (programs database) for the signed-on user and
' company; the document's bytes are the file of that name in the data folder's Deliveries folder. When
' the client is Ready, each of its INBOX rows not yet delivered (DoneSw N) is delivered: the agent puts
' the file into the inbox, the row gets DoneSw Y, and
'   PUTROWS   file name, open (N: the client decides by its own requests), total bytes, bytes so far,
'             packet bytes, "" (no fax index), one record (fields ended by 0x1C, the record by 0x1E):
'             0 Type, 1 FileName, 2 ViewSw, 3 PrintSw, 4 download (Y: the file is in the inbox),
'             5-10 DoneSw, PdfSw, JobName, JobDesc, RepTitle, JoblibName (not read by the client),
'             11 MenuOpt, 12 UserName (from), 13 DestName (send to), 14 (not read), 15 RepTitle,
'             16 the printer (DestName when PrintSw is Y), 17 SeqNo, 18 the fax's "number recipient"
'             (DestName of a Type F row)
' tells the client. GetDeliveryRet (file, sequence number) delivers that row again the same way; a row
' or file the server does not have gets ERROR with the file name. Other records (GetError, ...) are
' logged. The operator's console command deliver (Deliver) adds a document and delivers it to the
' user's open session.
' The console command "agent" asks the agent of each signed-on client for the data folder's command
' list over this channel (RequestAgents).
Public Class DeliveryService
    Implements IChannelService

    Public Const MenuFileName As String = "Menu.csv"
    Public Const DeliveriesFolderName As String = "Deliveries"

    Private Shared ReadOnly s_Open As New List(Of DeliveryService)

    Private m_Channel As ServerChannel
    Private m_Records As ChannelRecords
    Private m_SignOn As ServerUsers.SignOn
    ' The client keeps one agent socket channel for its delivery channel: one request at a time.
    Private ReadOnly m_AgentJobs As New Queue(Of AgentJob)
    Private m_AgentBusy As Boolean

    ''' <summary>A delivered document's row: its file name and sequence number.</summary>
    Private Class DocumentRow
        Public FileName As String
        Public SeqNo As String
    End Class

    Public Shared Function PortOf(ByVal settings As ServerSettings) As Integer
        Return Integer.Parse(settings.Value("DeliveryPort", "50002"))
    End Function

    Public Sub Open(ByVal channel As ServerChannel) Implements IChannelService.Open
        m_SignOn = ServerUsers.SignOnOf(channel.Session)
        If m_SignOn Is Nothing Then Throw New InvalidOperationException("No user has signed on in this session.")
        m_Channel = channel
        m_Records = New ChannelRecords(channel, AddressOf Process)
    End Sub

    Public Sub Opened() Implements IChannelService.Opened
        SyncLock s_Open
            s_Open.Add(Me)
        End SyncLock
        Dim menuJob = MenuFileJob()
        If menuJob Is Nothing Then
            SendLoadMenu()
        Else
            menuJob.Finished = Sub(good)
                                   If good = menuJob.Commands.Count Then
                                       TunnelServer.Log("Delivery channel {0}: {1} placed in {2}.", m_Channel.Number, MenuFileName, m_SignOn.InboxPath)
                                   End If
                                   SendLoadMenu()
                               End Sub
            RunAgentJob(menuJob)
        End If
    End Sub

    Public Sub DataReceived(ByVal data As Byte()) Implements IChannelService.DataReceived
        Try
            m_Records.DataReceived(data)
        Catch ex As Exception
            TunnelServer.Log("Delivery channel {0}: {1} The channel is closed.", m_Channel.Number, ex.Message)
            m_Channel.Close()
        End Try
    End Sub

    Public Sub Closed() Implements IChannelService.Closed
        SyncLock s_Open
            s_Open.Remove(Me)
        End SyncLock
        TunnelServer.Log("Delivery channel {0} closed.", m_Channel.Number)
    End Sub

    Private Sub Process(ByVal fields As String())
        Dim command = If(fields.Length > 0, fields(0), "")
        If String.Equals(command, "Ready", StringComparison.OrdinalIgnoreCase) Then
            TunnelServer.Log("Delivery channel {0}: {1} is ready.", m_Channel.Number, m_SignOn.SessionName)
            DeliverWaitingRows()
        ElseIf String.Equals(command, "GetDeliveryRet", StringComparison.OrdinalIgnoreCase) AndAlso fields.Length > 2 Then
            TunnelServer.Log("Delivery channel {0}: {1} {2} requested again.", m_Channel.Number, fields(1), fields(2))
            Deliver(New DocumentRow With {.FileName = fields(1).Trim(), .SeqNo = fields(2).Trim()})
        Else
            TunnelServer.Log("Delivery channel {0}: received {1}.", m_Channel.Number, String.Join("|", fields))
        End If
    End Sub

    ''' <summary>The agent's job that puts Menu.csv into the inbox, or Nothing when there is none to put.</summary>
    Private Function MenuFileJob() As AgentJob
        Dim source = Path.Combine(m_Channel.Settings.DataFolder, MenuFileName)
        If Not File.Exists(source) Then
            TunnelServer.Log("Delivery channel {0}: no {1} in the data folder.", m_Channel.Number, MenuFileName)
            Return Nothing
        End If
        If m_SignOn.InboxPath.Length = 0 Then
            TunnelServer.Log("Delivery channel {0}: the client named no inbox folder for {1}.", m_Channel.Number, MenuFileName)
            Return Nothing
        End If
        Return PutFileJob(MenuFileName, source)
    End Function

    ''' <summary>MAKEDIR the inbox, then PUTFILE the data file into it under that name.</summary>
    Private Function PutFileJob(ByVal name As String, ByVal dataFile As String) As AgentJob
        Dim job As New AgentJob With {.Settings = m_Channel.Settings}
        job.Commands.Add(New AgentJob.AgentCommand With {.Text = "MAKEDIR """ & m_SignOn.InboxPath & """"})
        job.Commands.Add(New AgentJob.AgentCommand With {.Text = "PUTFILE """ & m_SignOn.InboxPath & "\" & name & """", .DataFile = dataFile})
        Return job
    End Function

    ''' <summary>Queues an agent request; it goes out once the one before it has finished.</summary>
    ''' <summary>Queues an Agent request for the data folder's command list (AgentJob.Load) on each open
    ''' delivery channel, as the server asks a signed-on client's agent for work. Returns their number.</summary>
    Public Shared Function RequestAgents() As Integer
        Dim open As List(Of DeliveryService)
        SyncLock s_Open
            open = s_Open.ToList()
        End SyncLock
        For Each service In open
            Try
                service.RunAgentJob(AgentJob.Load(service.m_Channel.Settings, service.m_SignOn))
            Catch ex As Exception
                TunnelServer.Log("Delivery channel {0}: Agent request not sent: {1}", service.m_Channel.Number, ex.Message)
            End Try
        Next
        Return open.Count
    End Function

    Private Sub RunAgentJob(ByVal job As AgentJob)
        Dim after = job.Finished
        job.Finished = Sub(good)
                           Try
                               If after IsNot Nothing Then after(good)
                           Catch ex As Exception
                               TunnelServer.Log("Delivery channel {0}: {1}", m_Channel.Number, ex.Message)
                           End Try
                           NextAgentJob()
                       End Sub
        SyncLock m_AgentJobs
            m_AgentJobs.Enqueue(job)
            If m_AgentBusy Then Return
            m_AgentBusy = True
        End SyncLock
        NextAgentJob()
    End Sub

    Private Sub NextAgentJob()
        Dim job As AgentJob
        SyncLock m_AgentJobs
            If m_AgentJobs.Count = 0 OrElse m_Channel.IsClosed Then
                m_AgentBusy = False
                Return
            End If
            job = m_AgentJobs.Dequeue()
        End SyncLock
        AgentService.SendRequest(m_Channel, m_Records, job)
    End Sub

    ''' <summary>Delivers the user's INBOX rows that have not been delivered yet, oldest first.</summary>
    Private Sub DeliverWaitingRows()
        Dim rows As New List(Of DocumentRow)
        Try
            Using connection = ServerDatabase.OpenPgms(m_Channel.Settings)
                Using command As New Npgsql.NpgsqlCommand("SELECT FileName, SeqNo FROM DeliverDtl WHERE Via = @via AND Acnt = @acnt AND DoneSw = 'N' AND ClientLoc = 'INBOX' ORDER BY SentDate, SentTime", connection)
                    command.Parameters.AddWithValue("via", m_SignOn.User.UserID.ToUpperInvariant())
                    command.Parameters.AddWithValue("acnt", m_SignOn.User.Company.ToUpperInvariant())
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            rows.Add(New DocumentRow With {.FileName = reader.GetString(0), .SeqNo = reader.GetString(1)})
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            TunnelServer.Log("Delivery channel {0}: waiting documents not read: {1}", m_Channel.Number, ex.Message)
        End Try
        For Each row In rows
            Deliver(row)
        Next
    End Sub

    ''' <summary>Puts the row's file into the inbox through the agent, then marks it delivered and sends PUTROWS.</summary>
    Private Sub Deliver(ByVal row As DocumentRow)
        Dim source = Path.Combine(m_Channel.Settings.DataFolder, DeliveriesFolderName, row.FileName)
        If Not File.Exists(source) OrElse Not RowExists(row) Then
            m_Records.Send("ERROR", row.FileName)
            TunnelServer.Log("Delivery channel {0}: {1} {2} cannot be delivered: no such document.", m_Channel.Number, row.FileName, row.SeqNo)
            Return
        End If
        Dim job = PutFileJob(row.FileName, source)
        job.Finished = Sub(good)
                           If good = job.Commands.Count Then
                               Delivered(row, New FileInfo(source).Length)
                           Else
                               TunnelServer.Log("Delivery channel {0}: {1} {2} not delivered: the agent did not put the file.", m_Channel.Number, row.FileName, row.SeqNo)
                           End If
                       End Sub
        RunAgentJob(job)
    End Sub

    Private Function RowExists(ByVal row As DocumentRow) As Boolean
        Using connection = ServerDatabase.OpenPgms(m_Channel.Settings)
            Using command As New Npgsql.NpgsqlCommand("SELECT count(*) FROM DeliverDtl WHERE FileName = @file AND SeqNo = @seq AND Via = @via AND Acnt = @acnt", connection)
                command.Parameters.AddWithValue("file", row.FileName)
                command.Parameters.AddWithValue("seq", row.SeqNo)
                command.Parameters.AddWithValue("via", m_SignOn.User.UserID.ToUpperInvariant())
                command.Parameters.AddWithValue("acnt", m_SignOn.User.Company.ToUpperInvariant())
                Return Convert.ToInt64(command.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

    Private Sub Delivered(ByVal row As DocumentRow, ByVal length As Long)
        Dim record As New Text.StringBuilder()
        Dim printer As String
        Using connection = ServerDatabase.OpenPgms(m_Channel.Settings)
            Using update As New Npgsql.NpgsqlCommand("UPDATE DeliverDtl SET DoneSw = 'Y' WHERE FileName = @file AND SeqNo = @seq", connection)
                update.Parameters.AddWithValue("file", row.FileName)
                update.Parameters.AddWithValue("seq", row.SeqNo)
                update.ExecuteNonQuery()
            End Using
            Using command As New Npgsql.NpgsqlCommand("SELECT d.Type, h.FileName, d.ViewSw, d.PrintSw, d.DoneSw, d.PdfSw, h.JobName, h.JobDesc, h.RepTitle, h.JoblibName, " &
                                                      "h.MenuOpt, h.UserName, d.DestName, d.SeqNo FROM DeliverHdr h, DeliverDtl d " &
                                                      "WHERE h.FileName = d.FileName AND d.FileName = @file AND d.SeqNo = @seq", connection)
                command.Parameters.AddWithValue("file", row.FileName)
                command.Parameters.AddWithValue("seq", row.SeqNo)
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return
                    Dim value = Function(i As Integer) Convert.ToString(reader.GetValue(i)).Trim()
                    Dim type = value(0), printSw = value(3), dest = value(12)
                    printer = If(printSw = "Y", dest, "")
                    Dim fields = {type, value(1), value(2), printSw, "Y", value(4), value(5), value(6), value(7), value(8), value(9),
                                  value(10), value(11), dest, "", value(8), printer, value(13), If(type = "F", dest, "")}
                    For Each field In fields
                        record.Append(field).Append(ChrW(&H1C))
                    Next
                    record.Append(ChrW(&H1E))
                End Using
            End Using
        End Using
        m_Records.Send("PUTROWS", row.FileName, "N", length.ToString(), length.ToString(), length.ToString(), "", record.ToString())
        TunnelServer.Log("Delivery channel {0}: {1} {2} delivered to {3}.", m_Channel.Number, row.FileName, row.SeqNo, m_SignOn.SessionName)
    End Sub

    ''' <summary>
    ''' The operator's console command
    '''   deliver COMPANY USER FILE [name=NAME] [type=I|E|F] [view=Y] [print=Y] [dest=TEXT] [menu=OPTION]
    '''           [job=JOB] [title=TEXT] [sent=yyyy-MM-dd] [body=FILE]
    ''' adds the data folder's file FILE as a document for the user: its rows in DeliverHdr and DeliverDtl
    ''' (the next sequence number, INBOX, sent today or on the date given), its bytes in the Deliveries
    ''' folder under NAME (default: FILE's name), and delivers it to the user's open session; without one
    ''' it waits for the user's next sign-on. A value runs to the next key=.
    ''' </summary>
    Public Shared Function Deliver(ByVal settings As ServerSettings, ByVal arguments As String) As Boolean
        Dim words = arguments.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length < 3 Then Return False
        Dim company = words(0).ToUpperInvariant(), user = words(1).ToUpperInvariant()
        Dim options As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim key As String = Nothing
        For Each word In words.Skip(3)
            Dim equals = word.IndexOf("="c)
            If equals > 0 Then
                key = word.Substring(0, equals)
                options(key) = word.Substring(equals + 1)
            ElseIf key IsNot Nothing Then
                options(key) &= " " & word
            End If
        Next
        Dim optionOf = Function(optionName As String, defaultValue As String) If(options.ContainsKey(optionName), options(optionName), defaultValue)
        Dim source = Path.Combine(settings.DataFolder, words(2))
        If Not File.Exists(source) Then
            TunnelServer.Log("deliver: no file {0} in the data folder.", words(2))
            Return True
        End If
        Dim name = optionOf("name", Path.GetFileName(source)).ToUpperInvariant()
        Dim folder = Path.Combine(settings.DataFolder, DeliveriesFolderName)
        Directory.CreateDirectory(folder)
        If Not String.Equals(Path.GetFullPath(source), Path.GetFullPath(Path.Combine(folder, name))) Then File.Copy(source, Path.Combine(folder, name), True)

        Dim row As New DocumentRow With {.FileName = name}
        Dim sent = Date.Today
        If options.ContainsKey("sent") Then sent = Date.ParseExact(options("sent"), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Using connection = ServerDatabase.OpenPgms(settings)
            Using header As New Npgsql.NpgsqlCommand("INSERT INTO DeliverHdr (FileName, JobName, FileBytes, JobDesc, RepTitle, UserName, MenuOpt, JoblibDate, JoblibTime, JoblibName, Acnt) " &
                                                     "VALUES (@file, @job, @bytes, @title, @title, @user, @menu, CURRENT_DATE, LOCALTIME(0), @job, @acnt) ON CONFLICT (FileName) DO NOTHING", connection)
                header.Parameters.AddWithValue("file", name)
                header.Parameters.AddWithValue("job", optionOf("job", ""))
                header.Parameters.AddWithValue("bytes", New FileInfo(source).Length)
                header.Parameters.AddWithValue("title", optionOf("title", name))
                header.Parameters.AddWithValue("user", user)
                header.Parameters.AddWithValue("menu", optionOf("menu", ""))
                header.Parameters.AddWithValue("acnt", company)
                header.ExecuteNonQuery()
            End Using
            Using last As New Npgsql.NpgsqlCommand("SELECT max(SeqNo) FROM DeliverDtl WHERE FileName = @file", connection)
                last.Parameters.AddWithValue("file", name)
                Dim found = last.ExecuteScalar()
                row.SeqNo = ((If(IsDBNull(found) OrElse found Is Nothing, 0, CInt(found))) + 1).ToString("0000")
            End Using
            Using detail As New Npgsql.NpgsqlCommand("INSERT INTO DeliverDtl (FileName, SeqNo, Type, ViewSw, PrintSw, DoneSw, DestName, BodyFileName, ClientLoc, SentDate, SentTime, Via, Acnt) " &
                                                     "VALUES (@file, @seq, @type, @view, @print, 'N', @dest, @body, 'INBOX', @sent, LOCALTIME(0), @user, @acnt)", connection)
                detail.Parameters.AddWithValue("file", name)
                detail.Parameters.AddWithValue("seq", row.SeqNo)
                detail.Parameters.AddWithValue("type", optionOf("type", "I").ToUpperInvariant())
                detail.Parameters.AddWithValue("view", optionOf("view", "N").ToUpperInvariant())
                detail.Parameters.AddWithValue("print", optionOf("print", "N").ToUpperInvariant())
                detail.Parameters.AddWithValue("dest", optionOf("dest", ""))
                detail.Parameters.AddWithValue("body", optionOf("body", ""))
                detail.Parameters.AddWithValue("sent", sent)
                detail.Parameters.AddWithValue("user", user)
                detail.Parameters.AddWithValue("acnt", company)
                detail.ExecuteNonQuery()
            End Using
        End Using
        TunnelServer.Log("deliver: {0} {1} added for {2} of {3}.", name, row.SeqNo, user, company)

        Dim service As DeliveryService
        SyncLock s_Open
            service = s_Open.LastOrDefault(Function(s) Not s.m_Channel.IsClosed AndAlso
                                                        String.Equals(s.m_SignOn.User.Company, company, StringComparison.OrdinalIgnoreCase) AndAlso
                                                        String.Equals(s.m_SignOn.User.UserID, user, StringComparison.OrdinalIgnoreCase))
        End SyncLock
        If service IsNot Nothing Then service.Deliver(row)
        Return True
    End Function

    ''' <summary>The digit cipher the client's DeCryptDBInfo reverses: character j becomes the three
    ''' digits of 255 - j - its code.</summary>
    Public Shared Function EncryptDbInfo(ByVal plain As String) As String
        Dim encrypted As New Text.StringBuilder()
        For j = 0 To plain.Length - 1
            encrypted.Append((255 - j - AscW(plain(j))).ToString("000"))
        Next
        Return encrypted.ToString()
    End Function

    Private Sub SendLoadMenu()
        Dim settings = m_Channel.Settings
        Dim dbUser = EncryptDbInfo(settings.Value("Database.User", ""))
        Dim dbPassword = EncryptDbInfo(settings.Value("Database.Password", ""))
        m_Records.Send("LOADMENU",
                       settings.Value("SecondsTillLock", "0"),
                       settings.Value("UpdateAvailable", "N"),
                       settings.Value("DataPort", "1583"),
                       ServerDatabase.ServerVersion(settings),
                       dbUser, dbPassword,
                       dbUser, dbPassword,
                       m_SignOn.SessionName,
                       "",
                       settings.Value("RestrictToMenu", "N"),
                       settings.Value("SecondsTillLogoff", "0"))
        TunnelServer.Log("Delivery channel {0}: LOADMENU sent to {1} (databases {2} and {3}).", m_Channel.Number, m_SignOn.SessionName,
                         ServerDatabase.CompanyDatabaseName(settings, m_SignOn.User.Company), ServerDatabase.PgmsDatabaseName(settings))
    End Sub

End Class

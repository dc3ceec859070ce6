' Stand-in for the DRADEREX server: the menu option process that drives a screen (the module side of
' a screen session), on the channel port of setting Screen.Port (default 50020), or the next one of
' Screen.Ports for each further start, which the menu processor hands the client in STARTMENUOPT.
' When the client opens the channel it is sent
'   SELECTFORMFILE CUSTINQ 100 N   (the sample screen DLL CUSTINQ_100.DLL in the client's folder)
' and on FormFileRet 0 the customer inquiry screen CUSTSCRN: SELECTFORM, SCREENWRITE, FUNKEYS,
' FIELDATTR, SCREENMSG, SCREENREAD. Each ScreenRet is answered from the fields the user sent and the
' company database (tables Customer and CustOrder, made from ScreenModule.sql of the data folder):
'   Enter   looks the customer number up: a bad or unknown number gets FIELDERR and SCREENMSG; a
'           customer gets its fields (SCREENWRITE) and its orders in grid 1 (DEFINEGRID, PUTROWS of
'           the first page; NeedRowsRet gets the rows asked for; a NeedRowsRet with a column and
'           an order, a click on a grid heading, reads the orders again sorted by that column and
'           replaces the grid's rows, then SCREENREAD: the client locked the screen till then);
'   F5      BROWSE OPEN for a file to attach; BrowseRet's file name is shown;
'   F6      SCREENLOCK; ScreenLockRet tells whether the user cancelled;
'   F8      EXIT.
' Every answer ends with SCREENREAD. Other records are logged.
Public Class ScreenModuleService
    Implements IChannelService

    Public Const FormFile As String = "CUSTINQ"
    Public Const FormFileVersion As String = "100"
    Public Const ScreenName As String = "CUSTSCRN"
    Public Const SqlFileName As String = "ScreenModule.sql"
    ''' <summary>The rows PUTROWS sends at a time; the grid asks for the rest with NeedRowsRet.</summary>
    Public Const PageRows As Integer = 10

    Private Const FS As Char = ChrW(28)
    Private Const RS As Char = ChrW(30)

    Private m_Channel As ServerChannel
    Private m_Records As ChannelRecords
    Private m_Orders As New List(Of String())
    Private m_CustomerNo As String = ""

    Public Shared Function PortOf(ByVal settings As ServerSettings) As Integer
        Return Integer.Parse(settings.Value("Screen.Port", "50020"))
    End Function

    Private Shared s_NextPortIndex As Integer

    ''' <summary>The port of the next menu option start, in turn from Screen.Ports (default Screen.Port
    ''' and the 49 after it): the client tells its running options apart by their ports.</summary>
    Public Shared Function NextPort(ByVal settings As ServerSettings) As Integer
        Dim first = PortOf(settings)
        Dim range = settings.Value("Screen.Ports", first.ToString() & "-" & (first + 49).ToString()).Split("-"c)
        first = Integer.Parse(range(0))
        Dim last = If(range.Length > 1, Integer.Parse(range(1)), first)
        Return first + (Interlocked.Increment(s_NextPortIndex) - 1) Mod (last - first + 1)
    End Function

    Public Sub Open(ByVal channel As ServerChannel) Implements IChannelService.Open
        m_Channel = channel
        m_Records = New ChannelRecords(channel, AddressOf Process)
    End Sub

    Public Sub Opened() Implements IChannelService.Opened
        m_Records.Send("SELECTFORMFILE", FormFile, FormFileVersion, "N")
        TunnelServer.Log("Screen channel {0}: SELECTFORMFILE {1} {2} sent.", m_Channel.Number, FormFile, FormFileVersion)
    End Sub

    Public Sub DataReceived(ByVal data As Byte()) Implements IChannelService.DataReceived
        Try
            m_Records.DataReceived(data)
        Catch ex As Exception
            TunnelServer.Log("Screen channel {0}: {1} The channel is closed.", m_Channel.Number, ex.Message)
            m_Channel.Close()
        End Try
    End Sub

    Public Sub Closed() Implements IChannelService.Closed
        TunnelServer.Log("Screen channel {0} closed.", m_Channel.Number)
    End Sub

    Private Shared Function Field(ByVal fields As String(), ByVal index As Integer) As String
        If index < fields.Length AndAlso fields(index) IsNot Nothing Then Return fields(index)
        Return ""
    End Function

    Private Sub Process(ByVal fields As String())
        Dim command = Field(fields, 0).ToUpperInvariant()
        TunnelServer.Log("Screen channel {0}: received {1}.", m_Channel.Number, String.Join("|", fields).Replace(FS, "^"c).Replace(RS, "~"c))
        Select Case command
            Case "FORMFILERET"
                If Field(fields, 1) = "0" Then
                    ShowScreen()
                Else
                    TunnelServer.Log("Screen channel {0}: the client cannot load {1}: {2}", m_Channel.Number, FormFile, Field(fields, 2))
                    m_Records.Send("EXIT")
                End If
            Case "SCREENRET"
                ScreenReturned(fields)
            Case "NEEDROWSRET"
                If Field(fields, 5).Length > 0 Then
                    SortRows(Field(fields, 1), CInt(Val(Field(fields, 3))), CInt(Val(Field(fields, 4))), Field(fields, 5))
                Else
                    SendRows(Field(fields, 1), CInt(Val(Field(fields, 2))), CInt(Val(Field(fields, 3))), False)
                End If
            Case "BROWSERET"
                Dim chosen = Field(fields, 1)
                m_Records.Send("SCREENMSG", If(chosen.Length = 0, "No file was chosen.", "File chosen: " & chosen))
                ReadScreen("1")
            Case "SCREENLOCKRET"
                m_Records.Send("SCREENMSG", If(Field(fields, 1) = "Y", "The lock was cancelled.", "The screen was locked and released."))
                ReadScreen("1")
        End Select
    End Sub

    ''' <summary>The first screen: empty fields, today as the date, the keys, the prompt.</summary>
    Private Sub ShowScreen()
        m_Records.Send("SELECTFORM", ScreenName, "N")
        m_Records.Send("SCREENWRITE", FieldValues("", "", Date.Today.ToString("MMddyy"), "", "", "", "", ""), "", "N")
        m_Records.Send("FUNKEYS", "0" & FS & "Y" & RS & "5" & FS & "Y" & RS & "6" & FS & "Y" & RS & "8" & FS & "Y" & RS,
                       "0" & FS & "Enter" & RS & "5" & FS & "Attach" & RS & "6" & FS & "Lock" & RS & "8" & FS & "Exit" & RS)
        ' Field 1 (the customer number) is required; the rest show what the server found.
        m_Records.Send("FIELDATTR", "1" & FS & "NONE" & RS, "1" & FS & "R" & RS & "2" & FS & "D" & RS & "3" & FS & "D" & RS & "4" & FS & "D" & RS)
        m_Records.Send("SCREENMSG", "Enter a customer number and press Enter.")
        ReadScreen("1")
    End Sub

    Private Sub ReadScreen(ByVal gotoField As String, Optional ByVal grids As String = "")
        m_Records.Send("SCREENREAD", gotoField, "", "N", "", grids)
    End Sub

    Private Shared Function FieldValues(ByVal ParamArray values As String()) As String
        Return String.Join(FS, values) & FS & RS
    End Function

    ''' <summary>ScreenRet: the fields in position order (FS, ending RS), the action, the active field.</summary>
    Private Sub ScreenReturned(ByVal fields As String())
        Dim values = Field(fields, 1).TrimEnd(RS).Split(FS)
        Dim action = Field(fields, 2)
        Select Case action
            Case "8"
                m_Records.Send("EXIT")
                TunnelServer.Log("Screen channel {0}: EXIT sent.", m_Channel.Number)
            Case "5"
                m_Records.Send("BROWSE", "OPEN", "Title" & FS & "Attach a file" & RS & "Filter" & FS & "All files (*.*)|*.*" & RS)
            Case "6"
                m_Records.Send("SCREENLOCK")
            Case Else
                LookUpCustomer(If(values.Length > 0, values(0).Trim(), ""))
        End Select
    End Sub

    Private Sub LookUpCustomer(ByVal customerNo As String)
        If customerNo.Length = 0 AndAlso m_CustomerNo.Length > 0 Then customerNo = m_CustomerNo
        If Not Text.RegularExpressions.Regex.IsMatch(customerNo, "^\d{4}$") Then
            m_Records.Send("FIELDERR", "1" & FS)
            m_Records.Send("SCREENMSG", "A customer number has 4 digits.")
            ReadScreen("1")
            Return
        End If
        Dim customer As String() = Nothing
        Dim orders As New List(Of String())
        Try
            Using connection = OpenCompanyDatabase()
                Using command As New Npgsql.NpgsqlCommand("SELECT CustName, Since, CreditLimit, Terms, CustType, Active, SalesRep FROM Customer WHERE CustNo = @no", connection)
                    command.Parameters.AddWithValue("no", customerNo)
                    Using reader = command.ExecuteReader()
                        If reader.Read() Then
                            customer = {reader.GetString(0), reader.GetDateTime(1).ToString("MMddyy"),
                                        reader.GetDecimal(2).ToString("0.00", Globalization.CultureInfo.InvariantCulture),
                                        reader.GetString(3), reader.GetString(4), If(reader.GetBoolean(5), "Y", "N"), reader.GetString(6)}
                        End If
                    End Using
                End Using
                If customer IsNot Nothing Then orders = ReadOrders(connection, customerNo, "OrderNo")
            End Using
        Catch ex As Exception
            TunnelServer.Log("Screen channel {0}: the database cannot be read: {1}", m_Channel.Number, ex.Message)
            m_Records.Send("SCREENMSG", "The customer file cannot be read now.")
            ReadScreen("1")
            Return
        End Try
        If customer Is Nothing Then
            m_Records.Send("FIELDERR", "1" & FS)
            m_Records.Send("SCREENMSG", "Customer " & customerNo & " is not on file.")
            ReadScreen("1")
            Return
        End If
        m_CustomerNo = customerNo
        m_Orders = orders
        m_Records.Send("SCREENWRITE", FieldValues({customerNo}.Concat(customer).ToArray()), "", "N")
        DefineOrdersGrid()
        SendRows("GRID_1", 1, Math.Min(PageRows, orders.Count), True)
        m_Records.Send("SCREENMSG", customer(0) & ": " & orders.Count & " orders.")
        ReadScreen("1", "1")
    End Sub

    ''' <summary>The customer's orders as the grid shows them, in this ORDER BY.</summary>
    Private Shared Function ReadOrders(ByVal connection As Npgsql.NpgsqlConnection, ByVal customerNo As String, ByVal orderBy As String) As List(Of String())
        Dim orders As New List(Of String())
        Using command As New Npgsql.NpgsqlCommand("SELECT OrderNo, OrderDate, Amount, Status FROM CustOrder WHERE CustNo = @no ORDER BY " & orderBy, connection)
            command.Parameters.AddWithValue("no", customerNo)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    orders.Add({reader.GetString(0), reader.GetDateTime(1).ToString("MMddyy"),
                                reader.GetDecimal(2).ToString("0.00", Globalization.CultureInfo.InvariantCulture), reader.GetString(3)})
                End While
            End Using
        End Using
        Return orders
    End Function

    ''' <summary>The grid's columns by their field numbers less 41 (DefineOrdersGrid numbers them 41-44).</summary>
    Private Shared ReadOnly OrderColumns As String() = {"OrderNo", "OrderDate", "Amount", "Status"}

    ''' <summary>A heading click: the orders sorted by that column, A ascending, D descending (R, no
    ''' order: by order number), rows 1..last of them in place of the grid's, then SCREENREAD.</summary>
    Private Sub SortRows(ByVal grid As String, ByVal last As Integer, ByVal column As Integer, ByVal order As String)
        Dim index = column - 41
        Dim orderBy = If(index >= 0 AndAlso index < OrderColumns.Length AndAlso order <> "R", OrderColumns(index) & If(order = "D", " DESC", "") & ", ", "") & "OrderNo"
        Try
            Using connection = OpenCompanyDatabase()
                m_Orders = ReadOrders(connection, m_CustomerNo, orderBy)
            End Using
        Catch ex As Exception
            TunnelServer.Log("Screen channel {0}: the database cannot be read: {1}", m_Channel.Number, ex.Message)
            m_Records.Send("SCREENMSG", "The customer file cannot be read now.")
            ReadScreen("1", "1")
            Return
        End Try
        SendRows(grid, 1, last, True)
        ReadScreen("1", "1")
    End Sub

    ''' <summary>Grid 1: four display columns (order, date, amount, status), single-row select.</summary>
    Private Sub DefineOrdersGrid()
        ' Grid options: add/edit/delete flags, selection type, then the optional settings left empty.
        Dim options = "NNN" & FS & "1" & FS & String.Join(FS, Enumerable.Repeat("", 17)) & FS & RS
        Dim columns As New Text.StringBuilder()
        Dim specs = {({"T", "008", "Order", "1"}), ({"D", "008", "Date", "2"}), ({"N", "010", "Amount", "3"}), ({"T", "010", "Status", "4"})}
        For Each spec In specs
            Dim decimals = If(spec(0) = "N", "2", "0")
            ' Type, length, decimals, one-click flags, zero-blank, alignment; heading; data source;
            ' heading alignment; server column, field number, entry type D, width (its length);
            ' then the name.
            columns.Append(spec(0) & spec(1) & decimals & "YY N" & "LEFT" & FS &
                           spec(2) & FS & "" & FS & "L" & FS &
                           spec(3).PadLeft(2, "0"c) & (40 + CInt(spec(3))).ToString("0000") & "D" & CInt(spec(1)).ToString("00000") & FS &
                           "" & FS & "" & FS & "" & FS & spec(2).ToUpperInvariant() & FS & RS)
        Next
        m_Records.Send("DEFINEGRID", "1", options, columns.ToString())
    End Sub

    ''' <summary>PUTROWS of rows first..last (1-based) of the orders, out of all of them.</summary>
    Private Sub SendRows(ByVal grid As String, ByVal first As Integer, ByVal last As Integer, ByVal clearFirst As Boolean)
        first = Math.Max(1, first)
        last = Math.Min(last, m_Orders.Count)
        Dim rows As New Text.StringBuilder()
        For index = first To last
            rows.Append(String.Join(FS, m_Orders(index - 1)) & FS & RS)
        Next
        m_Records.Send("PUTROWS", grid, If(clearFirst, "Y", "N"), first.ToString(), last.ToString(), m_Orders.Count.ToString(), "", rows.ToString())
        TunnelServer.Log("Screen channel {0}: PUTROWS {1} rows {2}-{3} of {4}.", m_Channel.Number, grid, first, last, m_Orders.Count)
    End Sub

    ''' <summary>The company database of the signed-on user (or of setting Screen.Company), with the
    ''' screen's tables made from ScreenModule.sql when they are missing.</summary>
    Private Function OpenCompanyDatabase() As Npgsql.NpgsqlConnection
        Dim settings = m_Channel.Settings
        Dim signOn = ServerUsers.SignOnOf(m_Channel.Session)
        Dim company = If(signOn IsNot Nothing, signOn.User.Company, settings.Value("Screen.Company", ServerUsers.Companies(settings).FirstOrDefault()))
        Dim builder As New Npgsql.NpgsqlConnectionStringBuilder()
        builder.Host = settings.Value("Database.Host")
        builder.Port = Integer.Parse(settings.Value("Database.Port", "5432"))
        builder.Username = settings.Value("Database.User")
        builder.Password = settings.Value("Database.Password")
        builder.Database = ServerDatabase.CompanyDatabaseName(settings, company)
        builder.Pooling = False
        Dim connection As New Npgsql.NpgsqlConnection(builder.ConnectionString)
        connection.Open()
        Using exists As New Npgsql.NpgsqlCommand("SELECT count(*) FROM information_schema.tables WHERE table_name = 'custorder'", connection)
            If Convert.ToInt64(exists.ExecuteScalar()) = 0 Then
                Using create As New Npgsql.NpgsqlCommand(File.ReadAllText(Path.Combine(settings.DataFolder, SqlFileName)), connection)
                    create.ExecuteNonQuery()
                End Using
                TunnelServer.Log("Screen tables made in {0}.", builder.Database)
            End If
        End Using
        Return connection
    End Function

End Class

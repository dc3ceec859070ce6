' Stand-in for the DRADEREX server: the menu processor's answer to a menu option request
'   MenuRet   option FS token FS (then the option's arguments)
' The option is looked up in the data folder's Menu.csv (level, description, option[, BROKEN]):
'   an option the menu does not hold          ERROR INVALIDPROC  option FS token FS
'   an option the menu marks BROKEN            ERROR NOTINSTALLED option FS token FS
'   any other option                           STARTMENUOPT option FS token FS port FS RS, port
' where port is the next port of the screen module's (ScreenModuleService, settings Screen.Port and
' Screen.Ports): every option runs the sample screen, the one module process this stand-in has, and
' each start gets a port of its own, as each of the server's menu option processes has.
Public NotInheritable Class MenuOptions

    Private Const FS As Char = ChrW(28)
    ' Ends the option's field of STARTMENUOPT; the client then takes the option's name up to the first FS.
    Private Const RS As Char = ChrW(30)

    Private Sub New()
    End Sub

    Public Shared Sub Request(ByVal channel As ServerChannel, ByVal records As ChannelRecords, ByVal fields As String())
        Dim row = If(fields.Length > 1 AndAlso fields(1) IsNot Nothing, fields(1), "")
        Dim parts = row.Split(FS)
        Dim menuOption = parts(0).Trim()
        Dim token = If(parts.Length > 1, parts(1), "")
        Dim entry = MenuEntry(channel.Settings, menuOption)
        If entry Is Nothing Then
            TunnelServer.Log("Menu channel {0}: menu option {1} is not on the menu.", channel.Number, menuOption)
            records.Send("ERROR", "INVALIDPROC", menuOption & FS & token & FS)
        ElseIf entry.Length > 3 AndAlso String.Equals(entry(3).Trim(), "BROKEN", StringComparison.OrdinalIgnoreCase) Then
            TunnelServer.Log("Menu channel {0}: menu option {1} is not installed.", channel.Number, menuOption)
            records.Send("ERROR", "NOTINSTALLED", menuOption & FS & token & FS)
        Else
            Dim portNumber = ScreenModuleService.NextPort(channel.Settings)
            channel.Session.Server.Services.Register(portNumber, Function() New ScreenModuleService())
            Dim port = portNumber.ToString()
            TunnelServer.Log("Menu channel {0}: menu option {1} starts on port {2}.", channel.Number, menuOption, port)
            records.Send("STARTMENUOPT", menuOption & FS & token & FS & port & FS & RS, port)
        End If
    End Sub

    ''' <summary>The Menu.csv line of a runnable option (one with a "."), split; Nothing if none.</summary>
    Private Shared Function MenuEntry(ByVal settings As ServerSettings, ByVal menuOption As String) As String()
        Dim fileName = Path.Combine(settings.DataFolder, DeliveryService.MenuFileName)
        If Not File.Exists(fileName) Then Return Nothing
        Return File.ReadAllLines(fileName).Select(Function(l) l.Split(","c)).
            FirstOrDefault(Function(p) p.Length > 2 AndAlso p(2).Contains(".") AndAlso String.Equals(p(2).Trim(), menuOption, StringComparison.OrdinalIgnoreCase))
    End Function

End Class

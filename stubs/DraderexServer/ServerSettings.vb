' Stand-in for the DRADEREX server: its settings, read from <data folder>/settings.txt.
' One "Name=Value" a line; lines starting with # or ; are comments; names are not case sensitive.
'   ListenAddress=127.0.0.1          address of the tunnel listener (default 127.0.0.1)
'   ListenPort=50100                 tunnel port (default 50100)
'   Relay.<port>=<host>:<port>       a channel to <port> that no service serves is relayed there
' Services read further names of their own through Value.
Public Class ServerSettings

    Public Const SettingsFileName As String = "settings.txt"

    Private ReadOnly m_Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property DataFolder As String

    Private Sub New(ByVal dataFolder As String)
        Me.DataFolder = Path.GetFullPath(dataFolder)
    End Sub

    Public Shared Function Load(ByVal dataFolder As String) As ServerSettings
        Dim settings As New ServerSettings(dataFolder)
        Dim fileName = Path.Combine(settings.DataFolder, SettingsFileName)
        If File.Exists(fileName) Then
            For Each rawLine In File.ReadAllLines(fileName)
                Dim line = rawLine.Trim()
                If line.Length = 0 OrElse line.StartsWith("#") OrElse line.StartsWith(";") Then Continue For
                Dim equalsAt = line.IndexOf("="c)
                If equalsAt <= 0 Then Continue For
                settings.m_Values(line.Substring(0, equalsAt).Trim()) = line.Substring(equalsAt + 1).Trim()
            Next
        End If
        Return settings
    End Function

    ''' <summary>The setting's value, or defaultValue when it is not set.</summary>
    Public Function Value(ByVal name As String, Optional ByVal defaultValue As String = Nothing) As String
        Dim found As String = Nothing
        If m_Values.TryGetValue(name, found) AndAlso found.Length > 0 Then Return found
        Return defaultValue
    End Function

    Public ReadOnly Property ListenAddress As String
        Get
            Return Value("ListenAddress", "127.0.0.1")
        End Get
    End Property

    Public ReadOnly Property ListenPort As Integer
        Get
            Return Integer.Parse(Value("ListenPort", "50100"))
        End Get
    End Property

    ''' <summary>The host and port a channel port is relayed to, or Nothing when it is not relayed.</summary>
    Public Function RelayEndPoint(ByVal channelPort As Integer) As DnsEndPoint
        Dim target = Value("Relay." & channelPort.ToString())
        If target Is Nothing Then Return Nothing
        Dim colonAt = target.LastIndexOf(":"c)
        If colonAt <= 0 Then Throw New FormatException(String.Format("Relay.{0} must be host:port, not {1}.", channelPort, target))
        Return New DnsEndPoint(target.Substring(0, colonAt), Integer.Parse(target.Substring(colonAt + 1)))
    End Function

End Class

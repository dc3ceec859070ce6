Namespace Global.Draderex.Utils

    ''' <summary>
    ''' The date-stamped versions (CCYYMMDD) of the interfaces that the client and the server speak to
    ''' each other. The client adds the versions it implements; the server's SIGNON brings the
    ''' server's list as "Name=CCYYMMDD;Name=CCYYMMDD", which ServerToVersionInterface merges in: an
    ''' interface known to both sides is used at the older of the two versions, one known only to the
    ''' server at the server's. VersionInterfaceToServer gives the client's list in the same form for
    ''' SignonRet. Callers test a feature by comparing an item's CCYYMMDD with the date it came in.
    ''' </summary>
    Public Class VersionInterfaces
        Inherits System.Collections.DictionaryBase

        ''' <summary>One interface: its name, the version in use and a description.</summary>
        Public Class VersionInterface
            Public Property Name As InterfaceName
            Public Property CCYYMMDD As String = ""
            Public Property Description As String = ""
            ''' <summary>The version the server announced, "" until SIGNON brings one.</summary>
            Public Property ServerCCYYMMDD As String = ""
        End Class

        ''' <summary>
        ''' An interface nobody announced reads as version "00000000", so every date test on it
        ''' fails and the newer feature stays off.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As InterfaceName) As VersionInterface
            Get
                If Dictionary.Contains(name) Then Return CType(Dictionary.Item(name), VersionInterface)
                Return New VersionInterface With {.Name = name, .CCYYMMDD = "00000000"}
            End Get
        End Property

        Public Function Contains(ByVal name As InterfaceName) As Boolean
            Return Dictionary.Contains(name)
        End Function

        ''' <summary>Adds, or replaces, the version the client implements for an interface.</summary>
        Public Sub Add(ByVal name As InterfaceName, ByVal CCYYMMDD As String, ByVal description As String)
            Dictionary.Item(name) = New VersionInterface With {.Name = name, .CCYYMMDD = CCYYMMDD, .Description = description}
        End Sub

        ''' <summary>
        ''' Merges the server's list. Names the client does not know (not members of InterfaceName)
        ''' and malformed entries are skipped.
        ''' </summary>
        Public Sub ServerToVersionInterface(ByVal serverVersions As String)
            If serverVersions Is Nothing Then Exit Sub
            For Each entry As String In serverVersions.Split(";"c)
                Dim parts() As String = entry.Split("="c)
                If parts.Length <> 2 Then Continue For
                Dim name As InterfaceName
                If Not [Enum].TryParse(parts(0).Trim, True, name) OrElse Not [Enum].IsDefined(GetType(InterfaceName), name) Then Continue For
                Dim serverDate As String = parts(1).Trim
                If Dictionary.Contains(name) Then
                    Dim known As VersionInterface = Me(name)
                    known.ServerCCYYMMDD = serverDate
                    If String.CompareOrdinal(serverDate, known.CCYYMMDD) < 0 Then known.CCYYMMDD = serverDate
                Else
                    Dictionary.Item(name) = New VersionInterface With {.Name = name, .CCYYMMDD = serverDate, .ServerCCYYMMDD = serverDate, .Description = "Server"}
                End If
            Next
        End Sub

        ''' <summary>The client's versions as "Name=CCYYMMDD;..." in the order of InterfaceName.</summary>
        Public ReadOnly Property VersionInterfaceToServer() As String
            Get
                Dim parts As New List(Of String)
                For Each name As InterfaceName In [Enum].GetValues(GetType(InterfaceName))
                    If Dictionary.Contains(name) Then
                        Dim vi As VersionInterface = Me(name)
                        If vi.Description <> "Server" Then parts.Add(name.ToString & "=" & vi.CCYYMMDD)
                    End If
                Next
                Return String.Join(";", parts)
            End Get
        End Property

    End Class

End Namespace

' Stand-in for the Managed Wifi API (namespace NativeWifi, the WLAN client of Windows). A plain
' device stand-in: the interfaces are this machine's wireless network adapters as the framework
' reports them; no radio scan is done, so an interface lists only the network it is connected to,
' as the system's iwgetid tool names it (none on a machine without Wi-Fi or without that tool).

Namespace NativeWifi

    Public Class Wlan

        <Flags()>
        Public Enum WlanGetAvailableNetworkFlags
            IncludeAllAdhocProfiles = &H1
            IncludeAllManualHiddenProfiles = &H2
        End Enum

        <Flags()>
        Public Enum WlanAvailableNetworkFlags
            Connected = &H1
            HasProfile = &H2
        End Enum

        Public Structure Dot11Ssid
            Public SSIDLength As UInteger
            Public SSID As Byte()
        End Structure

        Public Structure WlanAvailableNetwork
            Public profileName As String
            Public dot11Ssid As Dot11Ssid
            Public flags As WlanAvailableNetworkFlags
        End Structure

    End Class

    Public Class WlanClient

        Public Class WlanInterface
            Private ReadOnly mNic As NetworkInterface

            Friend Sub New(nic As NetworkInterface)
                mNic = nic
            End Sub

            ''' <summary>
            ''' The network this interface is connected to, flagged Connected; an empty list when
            ''' it is not connected or its SSID cannot be read.
            ''' </summary>
            Public Function GetAvailableNetworkList(flags As Wlan.WlanGetAvailableNetworkFlags) As Wlan.WlanAvailableNetwork()
                Dim ssid As String = ConnectedSsid()
                If String.IsNullOrEmpty(ssid) Then Return New Wlan.WlanAvailableNetwork() {}
                Dim net As New Wlan.WlanAvailableNetwork
                net.profileName = ssid
                net.dot11Ssid.SSID = Text.Encoding.UTF8.GetBytes(ssid)
                net.dot11Ssid.SSIDLength = CUInt(net.dot11Ssid.SSID.Length)
                net.flags = Wlan.WlanAvailableNetworkFlags.Connected Or Wlan.WlanAvailableNetworkFlags.HasProfile
                Return New Wlan.WlanAvailableNetwork() {net}
            End Function

            Private Function ConnectedSsid() As String
                If mNic.OperationalStatus <> OperationalStatus.Up Then Return Nothing
                For Each tool As String In {"/sbin/iwgetid", "/usr/sbin/iwgetid", "/usr/bin/iwgetid"}
                    If Not IO.File.Exists(tool) Then Continue For
                    Dim psi As New ProcessStartInfo(tool, mNic.Name & " -r") With {
                        .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
                    Using p As Process = Process.Start(psi)
                        Dim output As String = p.StandardOutput.ReadToEnd()
                        p.WaitForExit(2000)
                        Return output.Trim()
                    End Using
                Next
                Return Nothing
            End Function
        End Class

        Private ReadOnly mInterfaces As WlanInterface()

        Public Sub New()
            Dim list As New List(Of WlanInterface)
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                If nic.NetworkInterfaceType = NetworkInterfaceType.Wireless80211 Then list.Add(New WlanInterface(nic))
            Next
            mInterfaces = list.ToArray()
        End Sub

        Public ReadOnly Property Interfaces As WlanInterface()
            Get
                Return mInterfaces
            End Get
        End Property
    End Class

End Namespace

''' <summary>
''' Detects which .NET Framework releases are on the local machine by reading install markers under
''' HKEY_LOCAL_MACHINE, and reports the service pack level of the 1.0 and 1.1 releases. Each check
''' opens its key read-only, reads one value with a fallback, closes the key and compares the value
''' with an expected marker, so a missing key or value counts as not installed. The 1.0 service pack
''' lookup calls IsCurrentOSTabletMedCenter, which asks user32 GetSystemMetrics, to pick between two
''' component keys. A second class, Identity, builds the built-in Administrators SID and tests
''' whether the current process token is a member of it. Neither class keeps state between calls, so
''' the methods can be called in any order.
''' </summary>
Public Class FrameworkVersion

    ''' <summary>
    ''' These are GetSystemMetrics indices; a nonzero result means the system reports itself as that
    ''' edition.
    ''' </summary>
    Private Const SM_TABLETPC As Integer = 86
    Private Const SM_MEDIACENTER As Integer = 87

    ''' <summary>
    ''' Release 1.0 counts as present when the value named "3705" under this policy key is a
    ''' non-empty string, not through an Install flag.
    ''' </summary>
    Private Const NET_FX_10_REG_KEY_NAME As String = "Software\Microsoft\.NETFramework\Policy\v1.0"
    Private Const NET_FX_10_REG_KEY_VALUE As String = "3705"
    ''' <summary>
    ''' GetNetfx10SPLevel chooses between this MSI key and the OCM key below at run time, depending
    ''' on the OS edition.
    ''' </summary>
    Private Const NET_FX_10_SPx_MSI_REG_KEY_NAME As String = "Software\Microsoft\Active Setup\Installed Components\{78705f0d-e8db-4b2d-8193-982bdda15ecd}"
    Private Const NET_FX_10_SPx_OCM_REG_KEY_NAME As String = "Software\Microsoft\Active Setup\Installed Components\{FDC11A6F-17D1-48f9-9EA3-9051954BAA24}"
    Private Const NET_FX_10_SPx_REG_KEY_VALUE As String = "Version"

    Private Const NET_FX_11_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v1.1.4322"
    ''' <summary>
    ''' This is the same key as the 1.1 install check; only the value read differs ("SP" instead of
    ''' "Install").
    ''' </summary>
    Private Const NET_FX_11_SPx_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v1.1.4322"
    Private Const NET_FX_11_REG_KEY_VALUE As String = "Install"
    Private Const NET_FX_11_SPx_REG_KEY_VALUE As String = "SP"

    Private Const NET_FX_20_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v2.0.50727"
    Private Const NET_FX_20_SPx_REG_KEY_VALUE As String = "SP"
    Private Const NET_FX_20_REG_KEY_VALUE As String = "Install"

    ''' <summary>
    ''' The 3.0 core and each of its three components keep their own InstallSuccess value under
    ''' these keys.
    ''' </summary>
    Private Const NET_FX_30_CORE_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v3.0\Setup"
    Private Const NET_FX_30_COMMUNICATION_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v3.0\Setup\Windows Communication Foundation"
    Private Const NET_FX_30_PRESENTATION_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v3.0\Setup\Windows Presentation Foundation"
    Private Const NET_FX_30_WORKFLOW_REG_KEY_NAME As String = "Software\Microsoft\NET Framework Setup\NDP\v3.0\Setup\Windows Workflow Foundation"

    ''' <summary>
    ''' The 4.0 Client and Full profiles have separate keys, and IsNetfx40Installed accepts either
    ''' one.
    ''' </summary>
    Private Const NET_FX_40_CORE_REG_KEY_NAME_Client As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Client"
    Private Const NET_FX_40_CORE_REG_KEY_NAME_Full As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full"
    ' Version checks

    Public Function IsNetfx10Installed() As Boolean
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        ' OpenSubKey with False opens read-only and returns Nothing for a missing key; the If is
        ' then skipped and the function ends without a Return, so VB yields the Boolean default
        ' False.
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_10_REG_KEY_NAME, False)
        If Not objRegistryKey Is Nothing Then
            Dim szVersion As String
            ' The "" fallback makes a missing value give length 0, which reads as not installed.
            szVersion = CStr(objRegistryKey.GetValue(NET_FX_10_REG_KEY_VALUE, ""))
            objRegistryKey.Close()
            Return szVersion.Length > 0
        End If
    End Function
    Public Function IsNetfx11Installed() As Boolean
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_11_REG_KEY_NAME, False)
        If Not objRegistryKey Is Nothing Then
            Dim nInstallStatus As Integer
            ' Only an Install value of exactly 1 counts as installed; a missing value falls back
            ' to 0, and any other number also returns False.
            nInstallStatus = CInt(objRegistryKey.GetValue(NET_FX_11_REG_KEY_VALUE, 0))
            objRegistryKey.Close()
            Return nInstallStatus = 1
        End If
    End Function
    Public Function IsNetfx20Installed() As Boolean
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_20_REG_KEY_NAME, False)
        If Not objRegistryKey Is Nothing Then
            Dim nInstallStatus As Integer
            nInstallStatus = CInt(objRegistryKey.GetValue(NET_FX_20_REG_KEY_VALUE, 0))
            objRegistryKey.Close()
            Return nInstallStatus = 1
        End If
    End Function
    Public Function IsNetfx30Installed() As Boolean
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_30_CORE_REG_KEY_NAME, False)
        If Not objRegistryKey Is Nothing Then
            Dim nInstallStatus As Integer
            ' The 3.0 keys record success in InstallSuccess rather than Install, using the same
            ' rule that the value must equal 1.
            nInstallStatus = CInt(objRegistryKey.GetValue("InstallSuccess", 0))
            objRegistryKey.Close()
            Return nInstallStatus = 1
        End If
    End Function
    Public Function IsNetfx30CommunicationInstalled() As Boolean
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_30_COMMUNICATION_REG_KEY_NAME, False)
        If Not objRegistryKey Is Nothing Then
            Dim nInstallStatus As Integer
            nInstallStatus = CInt(objRegistryKey.GetValue("InstallSuccess", 0))
            objRegistryKey.Close()
            Return nInstallStatus = 1
        End If
    End Function
    Public Function IsNetfx30PresentationInstalled() As Boolean
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_30_PRESENTATION_REG_KEY_NAME, False)
        If Not objRegistryKey Is Nothing Then
            Dim nInstallStatus As Integer
            nInstallStatus = CInt(objRegistryKey.GetValue("InstallSuccess", 0))
            objRegistryKey.Close()
            Return nInstallStatus = 1
        End If
    End Function
    Public Function IsNetfx30WorkflowInstalled() As Boolean
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_30_WORKFLOW_REG_KEY_NAME, False)
        If Not objRegistryKey Is Nothing Then
            Dim nInstallStatus As Integer
            nInstallStatus = CInt(objRegistryKey.GetValue("InstallSuccess", 0))
            objRegistryKey.Close()
            Return nInstallStatus = 1
        End If
    End Function
    Public Function IsNetfx40Installed() As Boolean
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        Dim nInstallStatus As Integer = 0
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_40_CORE_REG_KEY_NAME_Client, False)
        If Not objRegistryKey Is Nothing Then
            ' GetValue without a fallback returns Nothing for a missing value, and CInt(Nothing)
            ' is 0, so an absent value behaves like an explicit 0.
            nInstallStatus = CInt(objRegistryKey.GetValue("Install"))
            objRegistryKey.Close()
        End If
        ' The Full key is read only when the Client result is 0, which covers a missing key, a
        ' missing value or a stored 0; its result then replaces the Client one.
        If nInstallStatus = 0 Then
            objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_40_CORE_REG_KEY_NAME_Full, False)
            If Not objRegistryKey Is Nothing Then
                nInstallStatus = CInt(objRegistryKey.GetValue("Install"))
                objRegistryKey.Close()
            End If
        End If
        ' For example, Client Install=0 and Full Install=1 gives True, while Client Install=2
        ' skips the Full check and gives False.
        If nInstallStatus = 1 Then
            Return True
        Else
            Return False
        End If
    End Function


    ' Service Pack level check
    Public Function GetNetfx10SPLevel() As Integer
        Dim szServicePackVer As String = Nothing
        ' -1 is the "unknown" result, returned for a missing key, an empty value or a version
        ' string that does not have four fields.
        Dim nServicePackLevel As Integer = -1
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        ' This registry key was different for the redistributable
        ' for .NET Framework 1.0 and the full .NET Framework 1.0
        ' on the tablet edition and the media center PC edition.
        If Me.IsCurrentOSTabletMedCenter() Then
            objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_10_SPx_OCM_REG_KEY_NAME, False)
        Else
            objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_10_SPx_MSI_REG_KEY_NAME, False)
        End If
        If objRegistryKey Is Nothing Then
            Return nServicePackLevel
        End If
        Dim szVersion As String
        szVersion = CStr(objRegistryKey.GetValue(NET_FX_10_SPx_REG_KEY_VALUE, ""))
        objRegistryKey.Close()
        If szVersion.Length > 0 Then
            ' The Version value is taken as four comma-separated fields, and the fourth is the
            ' level; for example "1,0,3705,2" splits into four parts and returns 2.
            Dim varVersion() As String = Split(szVersion, ",")
            If varVersion.Length = 4 Then
                Return CInt(varVersion(3))
            End If
        End If
        Return nServicePackLevel
    End Function
    Public Function GetNetfx11SPLevel() As Integer
        Dim objRegistryKey As Microsoft.Win32.RegistryKey
        objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NET_FX_11_SPx_REG_KEY_NAME, False)
        If objRegistryKey Is Nothing Then
            Return -1
        End If
        Dim nServicePackLevel As Integer
        ' The SP value is read with a fallback of -1, so a missing key and a missing value both
        ' give -1; an existing value is returned as stored, even 0.
        nServicePackLevel = CInt(objRegistryKey.GetValue(NET_FX_11_SPx_REG_KEY_VALUE, -1))
        objRegistryKey.Close()
        Return nServicePackLevel
    End Function

    ' Helper functions

    Private Declare Auto Function GetSystemMetrics Lib "user32" (ByVal value As Integer) As Integer

    ''' <summary>
    ''' Either metric being nonzero is enough, and the Integer literals are converted to Boolean, so
    ''' 1 gives True and 0 gives False.
    ''' </summary>
    Public Function IsCurrentOSTabletMedCenter() As Boolean
        If GetSystemMetrics(SM_TABLETPC) <> 0 _
        OrElse GetSystemMetrics(SM_MEDIACENTER) <> 0 Then
            Return 1
        Else
            Return 0
        End If
    End Function

End Class


''' <summary>
''' Decides whether the current Windows identity's token belongs to BUILTIN\Administrators, using
''' advapi32 SID and token functions through P/Invoke.
''' </summary>
Public Class Identity

    Private Const LOGON32_LOGON_INTERACTIVE As Integer = 2
    Private Const LOGON32_PROVIDER_DEFAULT As Integer = 0

    ''' <summary>
    ''' 5 is the last byte of the NT authority identifier; 32 and 544 are the two sub-authorities
    ''' that together give the well-known SID S-1-5-32-544.
    ''' </summary>
    Private Const SECURITY_NT_AUTHORITY As Integer = 5
    Private Const SECURITY_BUILTIN_DOMAIN_RID As Integer = 32
    Private Const DOMAIN_ALIAS_RID_ADMINS As Integer = 544

    Public Declare Function CheckTokenMembership Lib "advapi32.dll" (ByVal TokenHandle As IntPtr, ByVal SidToCheck As IntPtr, ByRef IsMember As Boolean) As Boolean
    Public Declare Function DuplicateToken Lib "advapi32.dll" (ByVal ExistingTokenHandle As IntPtr, ByVal SECURITY_IMPERSONATION_LEVEL As Short, ByRef DuplicateTokenHandle As IntPtr) As Boolean
    Public Declare Function AllocateAndInitializeSid Lib "advapi32.dll" (ByVal pIdentifierAuthority As IntPtr, ByVal nSubAuthorityCount As Byte, ByVal dwSubAuthority0 As Integer, ByVal dwSubAuthority1 As Integer, ByVal dwSubAuthority2 As Integer, ByVal dwSubAuthority3 As Integer, ByVal dwSubAuthority4 As Integer, ByVal dwSubAuthority5 As Integer, ByVal dwSubAuthority6 As Integer, ByVal dwSubAuthority7 As Integer, ByRef pSid As IntPtr) As Boolean
    Public Declare Function FreeSid Lib "advapi32.dll" (ByVal pSid As IntPtr) As IntPtr

    ''' <summary>
    ''' With sequential layout and a ByValArray of SizeConst 6, Value marshals as six inline bytes,
    ''' matching the native six-byte identifier authority.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Structure SID_IDENTIFIER_AUTHORITY
        <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, sizeconst:=6)> _
        Dim Value() As Byte

        Sub New(val() As Byte)
            Value = val
        End Sub
    End Structure

    ''' <summary>
    ''' The members number 0 to 3 in the native SECURITY_IMPERSONATION_LEVEL order;
    ''' SecurityImpersonation (2) is passed to DuplicateToken.
    ''' </summary>
    Public Enum SecurityImpersonationLevel
        SecurityAnonymous
        SecurityIdentification
        SecurityImpersonation
        SecurityDelegation
    End Enum

    ''' <summary>
    ''' Builds the Administrators SID, duplicates the current token at impersonation level, then
    ''' asks CheckTokenMembership whether that SID is enabled in the copy; either API failure
    ''' returns False.
    ''' </summary>
    Public Function IsAcessTokenAdmin() As Boolean

        Dim psid As IntPtr
        Dim psidToken As IntPtr
        Dim bIsMember As Boolean
        Dim bRetVal As Boolean
        Dim nLogonType As Integer = LOGON32_LOGON_INTERACTIVE
        Dim nLogonProvider As Integer = LOGON32_PROVIDER_DEFAULT
        Dim ntAuthority As SID_IDENTIFIER_AUTHORITY
        Dim hToken As IntPtr


        Try
            ' New Byte(6) gives upper bound 6, so seven elements; only the first six are copied to
            ' native memory at the Marshal.Copy call.
            ntAuthority.Value = New Byte(6) {}

            ' The authority is a big-endian six-byte value, so the bytes {0,0,0,0,0,5} stand for
            ' authority 5.
            ntAuthority.Value(5) = SECURITY_NT_AUTHORITY

            ' The declared function takes the authority as an IntPtr, so the bytes are placed in
            ' unmanaged memory; AllocateAndInitializeSid copies them into the new SID, which is
            ' why the block can be freed right after the call.
            Dim pAuthority As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(6)
            System.Runtime.InteropServices.Marshal.Copy(ntAuthority.Value, 0, pAuthority, 6)
            ' With two sub-authorities (32, 544) and the rest 0, psid becomes S-1-5-32-544; the
            ' SID must later be released with FreeSid.
            AllocateAndInitializeSid(pAuthority, CByte(2), SECURITY_BUILTIN_DOMAIN_RID, DOMAIN_ALIAS_RID_ADMINS, 0, 0, 0, 0, 0, 0, psid)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(pAuthority)

            Dim objIdentity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
            ' Token is the primary token handle of the current identity, and objIdentity owns that
            ' handle.
            hToken = objIdentity.Token


            ' CheckTokenMembership needs an impersonation token, so the primary token is
            ' duplicated at SecurityImpersonation level; on failure bRetVal still holds its
            ' default False.
            If DuplicateToken(hToken, SecurityImpersonationLevel.SecurityImpersonation, psidToken) = False Then

                System.Console.WriteLine("Yikes, couldn't impersonate the user")
                Return bRetVal
            End If
            ' Keeps objIdentity reachable until after DuplicateToken, so finalization cannot
            ' release its token handle while the native call still uses it.
            GC.KeepAlive(objIdentity)


            ' bIsMember is set True only when the SID is present and enabled in the duplicated
            ' token.
            If CheckTokenMembership(psidToken, psid, bIsMember) = False Then
                System.Console.WriteLine("Yikes, couldn't check membership")
                Return bRetVal
            End If


            FreeSid(psid)

            System.Console.WriteLine("IsAdmin=" & bIsMember)
            bRetVal = bIsMember

        Catch ex As Exception
            Throw (ex)
        End Try

        Return bRetVal
    End Function

End Class

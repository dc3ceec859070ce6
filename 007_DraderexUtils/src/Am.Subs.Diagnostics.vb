' Reads facts about the local machine: hardware and memory figures and the local user and group
' accounts from WMI, uptime from a performance counter, and tablet mode, OEM details and Office
' presence from the registry. Each method opens its own searcher, counter or key, so the methods
' can be called in any order. The WMI getters return the value from the first instance the query
' yields. The account methods build UserAccount and GroupAccount objects into their typed lists.
' Failures are handled per method: some report through GarreFenDlg.ShowError, some return a
' default, and the rest let the exception reach the caller.
Imports System
Imports System.Management
Imports Microsoft.Win32

Partial Public Class WindowStuff

    Public Function GetComputerManufacturer() As String
        Dim objWMIService As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
        Dim collection As ManagementObjectCollection = objWMIService.Get()
        For Each oItem As ManagementObject In collection
            ' Win32_ComputerSystem normally yields a single instance, so the loop returns on the
            ' first one. If the query yields none, the function ends without a Return and gives
            ' Nothing.
            Return oItem("Manufacturer")
        Next
    End Function

    Public Function GetComputerModel() As String
        Dim objWMIService As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
        Dim collection As ManagementObjectCollection = objWMIService.Get()
        For Each oItem As ManagementObject In collection
            Return oItem("Model")
        Next
    End Function

    Public Function GetFreePhysicalMemory() As Long
        Dim objWMIService As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")
        Dim collection As ManagementObjectCollection = objWMIService.Get()
        For Each oItem As ManagementObject In collection
            ' FreePhysicalMemory comes from Win32_OperatingSystem and is in kilobytes, while
            ' TotalPhysicalMemory below is in bytes, so scale one of them before comparing. If
            ' there is no instance, the result is 0.
            Return Long.Parse(oItem("FreePhysicalMemory").ToString())
        Next
    End Function

    ''' <summary>
    ''' The WMI value is parsed from its text into Long, so the byte count is returned as a plain
    ''' number.
    ''' </summary>
    Public Function GetPhysicalMemory() As Long
        Dim objWMIService As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
        Dim collection As ManagementObjectCollection = objWMIService.Get()
        For Each oItem As ManagementObject In collection
            'will return something like this 1073741824
            Return Long.Parse(oItem("TotalPhysicalMemory").ToString())
        Next
    End Function

    Public Function GetSystemType() As String
        Dim objWMIService As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
        Dim collection As ManagementObjectCollection = objWMIService.Get()
        For Each oItem As ManagementObject In collection
            Return oItem("SystemType")
        Next
    End Function

    Public Function GetUserAccountInfo() As UserAccounts
        Try
            Dim ua As UserAccount
            Dim uas As UserAccounts = New UserAccounts()
            ' The filter keeps only accounts of this machine. Every property read ends in
            ' ToString, so a property whose WMI value is Null makes that call throw, and control
            ' jumps to the Catch with no list returned.
            Dim objWMIService As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_UserAccount Where LocalAccount = True")
            Dim collection As ManagementObjectCollection = objWMIService.Get()
            For Each oItem As ManagementObject In collection
                ua = New UserAccount()
                With ua
                    .AccountType = oItem("AccountType").ToString()
                    .Caption = oItem("Caption").ToString()
                    .Description = oItem("Description").ToString()
                    ' Disabled and Lockout are converted directly from the boxed value. The
                    ' password flags below go through their text, which CType parses from "True"
                    ' or "False".
                    .Disabled = Convert.ToBoolean(oItem("Disabled"))
                    .Domain = oItem("Domain").ToString()
                    .Fullname = oItem("FullName").ToString()
                    ' Left empty for users; only the query's filter shows that these accounts are
                    ' local.
                    .LocalAccount = ""
                    .Lockout = Convert.ToBoolean(oItem("Lockout"))
                    .Name = oItem("Name").ToString()
                    .PasswordChangeable = CType(oItem("PasswordChangeable").ToString(), Boolean)
                    .PasswordExpires = CType(oItem("PasswordExpires").ToString(), Boolean)
                    .PasswordRequired = CType(oItem("PasswordRequired").ToString(), Boolean)
                    .SID = oItem("SID").ToString()
                    .SIDType = oItem("SIDType").ToString()
                    .Status = oItem("Status").ToString()
                End With
                uas.Add(ua)
            Next
            Return uas

        Catch ex As Exception
            ' After the error is shown, the function ends without a Return, so the caller gets
            ' Nothing rather than a partial list.
            GarreFenDlg.ShowError("An error occurred enumerating user accounts.", ex)
        End Try
    End Function

    Public Function GetGroupAccountInfo() As GroupAccounts
        Try
            Dim gas As GroupAccounts = New GroupAccounts()
            Dim ga As GroupAccount
            ' Same pattern as the user query, but LocalAccount is copied from WMI. Because of the
            ' filter, it holds the text "True" for every result.
            Dim objWMIService As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_Group  Where LocalAccount = True")
            Dim collection As ManagementObjectCollection = objWMIService.Get()
            For Each oItem As ManagementObject In collection
                ga = New GroupAccount()
                With ga
                    .Caption = oItem("Caption").ToString()
                    .Description = oItem("Description").ToString()
                    .Domain = oItem("Domain").ToString()
                    .LocalAccount = oItem("LocalAccount").ToString()
                    .Name = oItem("Name").ToString()
                    .SID = oItem("SID").ToString()
                    .SIDType = oItem("SIDType").ToString()
                    .Status = oItem("Status").ToString()
                End With
                gas.Add(ga)
            Next
            Return gas
        Catch ex As Exception
            ' As with users, the caller receives Nothing when the enumeration fails.
            GarreFenDlg.ShowError("An exception occurred enumerating group accounts.", ex)
        End Try

    End Function

    Public Function GetSystemUpTime() As TimeSpan
        Using pc As System.Diagnostics.PerformanceCounter = New System.Diagnostics.PerformanceCounter("System", "System Up Time")
        ' The first NextValue only primes the counter. The second sample is read as seconds; for
        ' example, 90061 becomes 1 day, 01:01:01.
        pc.NextValue()
        Return TimeSpan.FromSeconds(pc.NextValue())
        End Using
    End Function

    Public Function InTabletMode() As Boolean
        Try
            ' For Windows 8 and later versions
            Dim root As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
            ' A missing key makes key.GetValue throw, and the exception is swallowed. A missing
            ' value casts to 0. In either case, and for any value other than 1, the function ends
            ' without a Return and yields False.
            Using key As Microsoft.Win32.RegistryKey = root.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\ImmersiveShell")
            Dim i As Integer = CType(key.GetValue("TabletMode"), Integer)
            ' The tablet mode value is 1 when tablet mode is on
            If i = 1 Then
                Return True
            End If
            End Using
        Catch ex As Exception
            ' Not in Windows 8 or higher
        End Try
    End Function

    Public Function GetManufacturerInfo() As String
        Try
            Dim info As String = ""

            'The subkey is located at:
            'Windows Registry Editor Version 5.00
            '[HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\OEMInformation]
            Dim regKey As RegistryKey = Registry.LocalMachine
            ' The view is chosen by the bitness of the OS, not the process, so a 32-bit process on
            ' 64-bit Windows still reads the 64-bit hive instead of the redirected one.
            Dim is64 As Boolean = Environment.Is64BitOperatingSystem

            If is64 Then
                regKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            Else
                regKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            End If

            ' Using disposes the base key opened above; the Registry.LocalMachine assigned at the
            ' declaration is replaced before it is used.
            Using regKey
            Using oems As RegistryKey = regKey.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\OEMInformation")

            Dim manufacturer As String = CType(oems.GetValue("Manufacturer"), String)
            ' The model is appended only when a manufacturer exists: Manufacturer "Maker" and
            ' Model "M1" give "Maker, M1". With no manufacturer the result is empty. A missing
            ' OEMInformation key makes oems.GetValue throw, and the Catch also returns an empty
            ' string.
            If Not manufacturer Is Nothing Then
                info = manufacturer
                Dim model As String = CType(oems.GetValue("Model"), String)
                If model IsNot Nothing AndAlso model.Length > 0 Then
                    info = info & ", " & model
                End If
            End If
            Return info
            End Using
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function IsExcelInstalled() As Boolean
        Dim rkRoot As RegistryKey = Registry.ClassesRoot
        ' The presence of the Excel.Application ProgID under HKCR is taken to mean the program is
        ' installed. The key is opened only to test that it exists and is closed straight after.
        Dim rkTest As RegistryKey = rkRoot.OpenSubKey("Excel.Application")
        If rkTest Is Nothing Then
            IsExcelInstalled = False
        Else
            IsExcelInstalled = True

        End If
        If rkTest IsNot Nothing Then
            rkTest.Close()
        End If

    End Function

    Public Function IsWordInstalled() As Boolean
        Dim rkRoot As RegistryKey = Registry.ClassesRoot
        ' Same ProgID existence test as IsExcelInstalled, for Word.Application.
        Dim rkTest As RegistryKey = rkRoot.OpenSubKey("Word.Application")
        If rkTest Is Nothing Then
            IsWordInstalled = False
        Else
            IsWordInstalled = True

        End If
        If rkTest IsNot Nothing Then
            rkTest.Close()
        End If

    End Function

    Public Function IsOutlookInstalled() As Boolean
        Dim rkRoot As RegistryKey = Registry.ClassesRoot
        ' Same ProgID existence test as IsExcelInstalled, for Outlook.Application.
        Dim rkTest As RegistryKey = rkRoot.OpenSubKey("Outlook.Application")
        If rkTest Is Nothing Then
            IsOutlookInstalled = False
        Else
            IsOutlookInstalled = True

        End If
        If rkTest IsNot Nothing Then
            rkTest.Close()
        End If

    End Function
    Public Function GetOutlookVersion() As String
        'On the client machine, HKCR\Outlook.Application\CurVer -- Default REG_SZ
        'tells which version of outlook you have

        'And if you want the bitness, you can find the corresponding entry for that HKLM\Software\Microsoft\Office\${VERSION MAIN}.0\Outlook "Bitness"="x64"/"Bitness"="x86" REG_SZ
        'where ${VERSION MAIN} = 11, 12, 13, 14 for Office 2003/2007/2010/2013, respectively.
        Dim outlook As String
        Dim Bitness As Object
        Dim type As String = ""
        Dim o As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim key As Microsoft.Win32.RegistryKey = o.OpenSubKey("Outlook.Application\CurVer")
        If key Is Nothing Then
            Return ""
        End If
        ' The default value of CurVer, for example "Outlook.Application.16", names the registered
        ' version.
        outlook = CType(key.GetValue(""), String)
        key.Close()
        If outlook Is Nothing OrElse outlook.Length = 0 Then
            Return ""
        End If

        ' This suffix is only a fallback, shown when no Bitness value can be read below.
        If Environment.Is64BitOperatingSystem Then
            type = "- assumed to be x86"
        Else
            type = "- must be x86"
        End If
        ' Stripping the prefix leaves the major version, for example "16", which selects both the
        ' label and the Office key. A number with no matching Case gets no label.
        Dim ver As String = outlook.Replace("Outlook.Application.", "")
        Select Case ver
            Case "9"
                outlook = outlook & " (Office 2000)"
            Case "10" ' office xp "software\microsoft\office\10.0\outlook"
                outlook = outlook & " (Office XP)"
            Case "11"
                outlook = outlook & " (Office 2003)"
            Case "12"
                outlook = outlook & " (Office 2007)"
            Case "14"
                outlook = outlook & " (Office 2010)"
            Case "15"
                outlook = outlook & " (Office 2013)"
            Case "16"
                outlook = outlook & " (Office 2016)"
        End Select

        ' A non-numeric remainder cannot form an Office version key, so the result is returned
        ' with the fallback suffix.
        If Not IsNumeric(ver) Then
            Return outlook & " " & type
        End If
        Dim regKey As RegistryKey = Registry.LocalMachine

        ' Opened in the process's own registry view, so a 32-bit process on 64-bit Windows reads
        ' the redirected branch.
        regKey = regKey.OpenSubKey("Software\Microsoft\Office\" & ver & ".0\Outlook")

        If regKey Is Nothing Then
            Return outlook & " " & type
        End If
        Bitness = regKey.GetValue("Bitness")
        regKey.Close()

        If Bitness Is Nothing OrElse Bitness.Length = 0 Then
            Return outlook & " " & type
        End If

        ' Traced: CurVer "Outlook.Application.16" with Bitness "x64" under Office\16.0\Outlook
        ' returns "Outlook.Application.16 (Office 2016) x64".
        Return outlook & " " & Bitness
    End Function

End Class

Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Windows facts about this workstation for the error report (user, machine, processor,
''' operating system, memory), and the shared calls other parts make: administrator test, GDI and
''' USER handle counts, key state and system parameters.
''' </summary>
Public Class Win32

#Region "API"
    <StructLayout(LayoutKind.Sequential)>
    Private Structure SYSTEM_INFO
        Public wProcessorArchitecture As Short
        Public wReserved As Short
        Public dwPageSize As Integer
        Public lpMinimumApplicationAddress As IntPtr
        Public lpMaximumApplicationAddress As IntPtr
        Public dwActiveProcessorMask As IntPtr
        Public dwNumberOfProcessors As Integer
        Public dwProcessorType As Integer
        Public dwAllocationGranularity As Integer
        Public wProcessorLevel As Short
        Public wProcessorRevision As Short
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure MEMORYSTATUSEX
        Public dwLength As Integer
        Public dwMemoryLoad As Integer
        Public ullTotalPhys As Long
        Public ullAvailPhys As Long
        Public ullTotalPageFile As Long
        Public ullAvailPageFile As Long
        Public ullTotalVirtual As Long
        Public ullAvailVirtual As Long
        Public ullAvailExtendedVirtual As Long
    End Structure

    Private Const GR_GDIOBJECTS As Integer = 0
    Private Const GR_USEROBJECTS As Integer = 1

    Private Declare Ansi Function GetUserNameApi Lib "advapi32" Alias "GetUserNameA" (ByVal lpBuffer As StringBuilder, ByRef nSize As Integer) As Integer
    Private Declare Ansi Function GetComputerNameApi Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As StringBuilder, ByRef nSize As Integer) As Integer
    Private Declare Ansi Function GetSystemDirectoryApi Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As StringBuilder, ByVal uSize As Integer) As Integer
    Private Declare Sub GetSystemInfo Lib "kernel32" (ByRef lpSystemInfo As SYSTEM_INFO)
    Private Declare Function GlobalMemoryStatusEx Lib "kernel32" (ByRef lpBuffer As MEMORYSTATUSEX) As Integer
    Private Declare Function GetCurrentProcess Lib "kernel32" () As IntPtr
    Private Declare Function GetGuiResources Lib "user32" (ByVal hProcess As IntPtr, ByVal uiFlags As Integer) As Integer

    ''' <summary>
    ''' Nonzero when the signed-on user is an administrator of this workstation. Both arguments
    ''' are reserved and must be 0.
    ''' </summary>
    Public Declare Function IsNTAdmin Lib "advpack" (ByVal dwReserved As Integer, ByVal lpdwReserved As Integer) As Integer

    ''' <summary>
    ''' The state of a key at the moment of the call; bit &amp;H8000 is set while it is down.
    ''' </summary>
    Public Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short

    ''' <summary>
    ''' Reads or sets a system-wide parameter (e.g. &amp;H100B SPI_SETKEYBOARDCUES). Returns 0 when
    ''' it fails.
    ''' </summary>
    Public Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As Integer, ByVal fuWinIni As Integer) As Integer
#End Region

    Private mSystemInfo As SYSTEM_INFO
    Private mMemory As MEMORYSTATUSEX

    ''' <summary>
    ''' Reads the processor and memory figures once; the properties report that moment.
    ''' </summary>
    Public Sub New()
        GetSystemInfo(mSystemInfo)
        mMemory.dwLength = Marshal.SizeOf(GetType(MEMORYSTATUSEX))
        GlobalMemoryStatusEx(mMemory)
    End Sub

    Public Function GetUserName() As String
        Dim buffer As New StringBuilder(257)
        Dim size As Integer = buffer.Capacity
        If GetUserNameApi(buffer, size) = 0 Then Return String.Empty
        Return buffer.ToString()
    End Function

    Public Function GetDomainName() As String
        Return Environment.UserDomainName
    End Function

    Public Function GetMachineName() As String
        Dim buffer As New StringBuilder(257)
        Dim size As Integer = buffer.Capacity
        If GetComputerNameApi(buffer, size) = 0 Then Return String.Empty
        Return buffer.ToString()
    End Function

    Public Function GetSystemDirectory() As String
        Dim buffer As New StringBuilder(261)
        If GetSystemDirectoryApi(buffer, buffer.Capacity) = 0 Then Return String.Empty
        Return buffer.ToString()
    End Function

    ''' <summary>
    ''' The processor type code, e.g. 586 (Pentium) or 8664 (x64).
    ''' </summary>
    Public ReadOnly Property ProcessorType() As Integer
        Get
            Return mSystemInfo.dwProcessorType
        End Get
    End Property

    Public ReadOnly Property NumberOfProcessors() As Integer
        Get
            Return mSystemInfo.dwNumberOfProcessors
        End Get
    End Property

    ''' <summary>
    ''' The Windows release by name ("XP", "Vista", "Windows 7", ...); other systems by platform.
    ''' </summary>
    Public ReadOnly Property OperatingSystem() As String
        Get
            Dim os As Global.System.OperatingSystem = Environment.OSVersion
            If os.Platform <> PlatformID.Win32NT Then Return os.Platform.ToString()
            Select Case os.Version.Major
                Case 5
                    If os.Version.Minor = 0 Then Return "2000"
                    Return "XP"
                Case 6
                    Select Case os.Version.Minor
                        Case 0 : Return "Vista"
                        Case 1 : Return "Windows 7"
                        Case 2 : Return "Windows 8"
                        Case Else : Return "Windows 8.1"
                    End Select
                Case 10
                    Return "Windows 10"
            End Select
            Return "Windows NT " & os.Version.ToString(2)
        End Get
    End Property

    Public ReadOnly Property OSVersion() As String
        Get
            Return Environment.OSVersion.Version.ToString()
        End Get
    End Property

    Public ReadOnly Property ServicePack() As String
        Get
            Return Environment.OSVersion.ServicePack
        End Get
    End Property

    Public ReadOnly Property PhysicalMemoryTotal() As Long
        Get
            Return mMemory.ullTotalPhys
        End Get
    End Property

    Public ReadOnly Property PhysicalMemroryAvailable() As Long
        Get
            Return mMemory.ullAvailPhys
        End Get
    End Property

    Public ReadOnly Property PageFileTotal() As Long
        Get
            Return mMemory.ullTotalPageFile
        End Get
    End Property

    Public ReadOnly Property PageFileAvailable() As Long
        Get
            Return mMemory.ullAvailPageFile
        End Get
    End Property

    Public ReadOnly Property VirtualMemoryTotal() As Long
        Get
            Return mMemory.ullTotalVirtual
        End Get
    End Property

    Public ReadOnly Property VirtualMemoryAvailable() As Long
        Get
            Return mMemory.ullAvailVirtual
        End Get
    End Property

    ''' <summary>
    ''' The percentage of physical memory in use (0-100).
    ''' </summary>
    Public ReadOnly Property MemoryLoad() As Integer
        Get
            Return mMemory.dwMemoryLoad
        End Get
    End Property

    ''' <summary>
    ''' The number of GDI objects this process holds (Windows allows 10,000 per process).
    ''' </summary>
    Public Shared Function GetGDIObjects() As Integer
        Return GetGuiResources(GetCurrentProcess(), GR_GDIOBJECTS)
    End Function

    ''' <summary>
    ''' The number of USER objects (windows, menus, ...) this process holds.
    ''' </summary>
    Public Shared Function GetUserObjects() As Integer
        Return GetGuiResources(GetCurrentProcess(), GR_USEROBJECTS)
    End Function

    ''' <summary>
    ''' The user32 calls the client makes on its own windows, done through WinForms.
    ''' </summary>
    Public Class User32
        ''' <summary>Brings the program's window with this handle to the front and activates it.</summary>
        Public Shared Function ForceForegroundWindow(ByVal hWnd As Integer) As Boolean
            Dim frm = TryCast(Control.FromHandle(New IntPtr(hWnd)), Form)
            If frm IsNot Nothing Then frm.Activate()
            Return frm IsNot Nothing
        End Function

        ''' <summary>Moves the mouse pointer to a point on the screen.</summary>
        Public Shared Function SetCursorPos(ByVal x As Integer, ByVal y As Integer) As Boolean
            Cursor.Position = New Point(x, y)
            Return True
        End Function
    End Class

End Class

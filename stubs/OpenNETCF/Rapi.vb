' Stand-in for OpenNETCF.Desktop.Communication (ActiveSync RAPI to a Windows Mobile device).
' The "device" is a plain folder on this machine: the appSettings key "RapiDeviceFolder" or the
' environment variable RAPI_DEVICE_FOLDER names it. With neither set, or the folder missing, no
' device is present. Device paths ("\My Documents\a.txt") are taken below that folder; the
' device registry is the sub-folder "Registry\HKCU" (a key exists when its folder does).

Namespace OpenNETCF.Desktop.Communication

    <Flags()>
    Public Enum FileAttributes As Integer
        [ReadOnly] = &H1
        Hidden = &H2
        System = &H4
        Directory = &H10
        Archive = &H20
        Device = &H40
        Normal = &H80
        Temporary = &H100
        SparseFile = &H200
        ReparsePoint = &H400
        Compressed = &H800
        Offline = &H1000
        NotContentIndexed = &H2000
        Encrypted = &H4000
    End Enum

    ''' <summary>One file found on the device by RAPI.EnumFiles.</summary>
    Public Class FileInformation
        Private ReadOnly mInfo As FileInfo

        Friend Sub New(info As FileInfo)
            mInfo = info
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return mInfo.Name
            End Get
        End Property

        Public ReadOnly Property LastWriteTime As Date
            Get
                Return mInfo.LastWriteTime
            End Get
        End Property

        Public ReadOnly Property FileSize As Long
            Get
                Return mInfo.Length
            End Get
        End Property

        Public ReadOnly Property FileAttributes As Integer
            Get
                Return CInt(mInfo.Attributes)
            End Get
        End Property
    End Class

    Public Class FileList
        Inherits List(Of FileInformation)
    End Class

    Public Class RAPI
        Implements IDisposable

        Private mConnected As Boolean

        ''' <summary>The folder that holds the device's file system, or Nothing.</summary>
        Friend Shared Function DeviceFolder() As String
            Dim folder As String = Configuration.ConfigurationManager.AppSettings("RapiDeviceFolder")
            If String.IsNullOrEmpty(folder) Then folder = Environment.GetEnvironmentVariable("RAPI_DEVICE_FOLDER")
            If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then Return Nothing
            Return folder
        End Function

        Friend Shared Function LocalPath(devicePath As String) As String
            Dim folder As String = DeviceFolder()
            If folder Is Nothing Then Throw New RAPIException("No device is connected.")
            Dim rel As String = devicePath.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar).TrimStart(Path.DirectorySeparatorChar)
            Return Path.Combine(folder, rel)
        End Function

        Public ReadOnly Property DevicePresent As Boolean
            Get
                Return DeviceFolder() IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Connected As Boolean
            Get
                Return mConnected
            End Get
        End Property

        Public Sub Connect()
            If Not DevicePresent Then Throw New RAPIException("No device is connected.")
            mConnected = True
        End Sub

        Public Sub Disconnect()
            mConnected = False
        End Sub

        Private Sub CheckConnected()
            If Not mConnected Then Throw New RAPIException("Not connected to the device.")
        End Sub

        Public Function DeviceFileExists(remoteFileName As String) As Boolean
            CheckConnected()
            Dim p As String = LocalPath(remoteFileName)
            Return File.Exists(p) OrElse IO.Directory.Exists(p)
        End Function

        Public Sub CopyFileFromDevice(localFileName As String, remoteFileName As String)
            CheckConnected()
            File.Copy(LocalPath(remoteFileName), localFileName, True)
        End Sub

        Public Sub CopyFileToDevice(localFileName As String, remoteFileName As String, overwrite As Boolean)
            CheckConnected()
            File.Copy(localFileName, LocalPath(remoteFileName), overwrite)
        End Sub

        Public Sub DeleteDeviceFile(fileName As String)
            CheckConnected()
            Dim p As String = LocalPath(fileName)
            If IO.Directory.Exists(p) Then
                IO.Directory.Delete(p)
            Else
                File.Delete(p)
            End If
        End Sub

        Public Sub CreateDeviceDirectory(pathName As String)
            CheckConnected()
            IO.Directory.CreateDirectory(LocalPath(pathName))
        End Sub

        ''' <summary>
        ''' The files (not folders) that match the path: a folder lists its files, otherwise the
        ''' last part is a name or a wildcard in its folder.
        ''' </summary>
        Public Function EnumFiles(fileName As String) As FileList
            CheckConnected()
            Dim result As New FileList
            Dim p As String = LocalPath(fileName)
            Dim dir As String, pattern As String
            If IO.Directory.Exists(p) Then
                dir = p : pattern = "*"
            Else
                dir = Path.GetDirectoryName(p) : pattern = Path.GetFileName(p)
            End If
            If IO.Directory.Exists(dir) Then
                For Each f As String In IO.Directory.GetFiles(dir, pattern)
                    result.Add(New FileInformation(New FileInfo(f)))
                Next
            End If
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub
    End Class

    Public Class RAPIException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>The device registry: key folders under the device folder's "Registry".</summary>
    Public Class CERegistry
        Public Shared ReadOnly Property CurrentUser As CERegistryKey
            Get
                Return New CERegistryKey("Registry\HKCU")
            End Get
        End Property
    End Class

    Public Class CERegistryKey
        Private ReadOnly mPath As String

        Friend Sub New(path As String)
            mPath = path
        End Sub

        ''' <summary>The sub key, or Nothing where the device has none (or no device is there).</summary>
        Public Function OpenSubKey(name As String) As CERegistryKey
            Dim subKeyPath As String = mPath & "\" & name
            If RAPI.DeviceFolder() Is Nothing Then Return Nothing
            If IO.Directory.Exists(RAPI.LocalPath(subKeyPath)) Then Return New CERegistryKey(subKeyPath)
            Return Nothing
        End Function
    End Class

End Namespace

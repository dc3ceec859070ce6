Imports System.IO

''' <summary>
''' Creates the directory named by the single required argument, either on an attached mobile device
''' through RAPI or on the local file system. On the device path, an unavailable device or a RAPI
''' failure disconnects the link and rethrows, and the MobileDevice is disposed on every path.
''' </summary>
Friend NotInheritable Class MakeDirectoryCommand
    Inherits Command

    Private mMD As MobileDevice

    Public Sub New()
        MyBase.New("MAKEDIR")
    End Sub

    Public Overrides Sub Execute()
        ValidateArgumentCount(1, True)

        If mDoingMobileDevice Then
            mMD = New MobileDevice

            Try
                If mMD.IsDeviceAvailable Then
                    mMD.Rapi.CreateDeviceDirectory(FileOrDirectoryNameToPathName(0))
                Else
                    Throw New Exception("DeviceNotAvailable")
                End If
                mMD.Rapi.Disconnect()
            Catch ex As Exception
                If mMD.Rapi IsNot Nothing Then
                    mMD.Rapi.Disconnect()
                End If
                Throw ex
            Finally
                mMD.Dispose()
            End Try
        Else
            Dim directoryinfo As DirectoryInfo

            ' Directory.CreateDirectory also creates missing parent folders and succeeds when the
            ' directory already exists.
            directoryinfo = Directory.CreateDirectory(FileOrDirectoryNameToPathName(0))
        End If
    End Sub

End Class

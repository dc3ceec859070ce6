Option Strict On
Option Explicit On
Option Compare Binary

Imports System
Imports IO = System.IO

' DELDIR syntax:
'     DELDIR <directory name>
'
' Example:
'     DELDIR C:\TEMP\IDOTEST

Friend NotInheritable Class DeleteDirectoryCommand
    Inherits Command

#Region "Private Member Variables"
    ''' <summary>
    ''' Created anew on each device Execute and kept in a field so that the Catch block can
    ''' disconnect the same connection.
    ''' </summary>
    Private mMD As MobileDevice
#End Region

#Region "Public Interface"
    Public Sub New()
        MyBase.New("DELDIR")
    End Sub

    Public Overrides Sub Execute()
        ValidateArgumentCount(1, True)
        ' For a device, the resolved path goes to DeleteDeviceFile. Otherwise the local directory
        ' is deleted recursively, including its files and subdirectories.
        If Me.mDoingMobileDevice Then
            mMD = New MobileDevice
            Try
                If mMD.IsDeviceAvailable() Then
                    mMD.Rapi.DeleteDeviceFile(FileOrDirectoryNameToPathName(0))
                Else
                    Throw New Exception("DeviceNotAvailable")
                End If
                ' The device is disconnected on success, and in the Catch block when Rapi exists,
                ' before the exception is rethrown.
                mMD.Rapi.Disconnect()
            Catch objException As Exception
                If mMD.Rapi IsNot Nothing Then mMD.Rapi.Disconnect()
                Throw objException
            End Try
        Else
            IO.Directory.Delete(FileOrDirectoryNameToPathName(0), True)
        End If
    End Sub
#End Region

End Class

Option Strict On
Option Explicit On
Option Compare Binary

Imports System
Imports IO = System.IO

' DELFILE syntax:
'     DELFILE <file spec>
'
' Example:
'     DELFILE C:\TEMP\FTP\IDOTEST.MDB

Friend NotInheritable Class DeleteFileCommand
    Inherits Command

#Region "Private Member Variables"
    Private mMD As MobileDevice
#End Region

#Region "Public Interface"
    Public Sub New()
        MyBase.New("DELFILE")
    End Sub

    Public Overrides Sub Execute()
        ValidateArgumentCount(1, True)
        Dim strFilePathName As String = FileOrDirectoryNameToPathName(0)
        ' On a device, a missing file raises FileNotFoundException, and an unavailable device
        ' raises a generic exception. The device is disconnected on both the success and failure
        ' paths.
        If Me.mDoingMobileDevice Then
            mMD = New MobileDevice
            Try
                If mMD.IsDeviceAvailable() Then
                    If Not mMD.Rapi.DeviceFileExists(FileOrDirectoryNameToPathName(0)) Then
                        Throw New IO.FileNotFoundException
                    End If
                    mMD.Rapi.DeleteDeviceFile(FileOrDirectoryNameToPathName(0))
                Else
                    Throw New Exception("DeviceNotAvailable")
                End If
                mMD.Rapi.Disconnect()
            Catch objException As Exception
                If mMD.Rapi IsNot Nothing Then mMD.Rapi.Disconnect()
                Throw objException
            End Try
        Else
            Dim strPathName As String = FileOrDirectoryNameToPathName(0)
            Dim strFileName As String = IO.Path.GetFileName(strPathName)
            Dim strFolder As String = IO.Path.GetDirectoryName(strPathName)
            ' Wildcards are honoured only in the file-name part. For example, C:\TEMP\FTP\*.MDB
            ' deletes every match in C:\TEMP\FTP, and no matches deletes nothing without error.
            If strFileName.Contains("*") OrElse strFileName.Contains("?") Then
                For Each s As String In IO.Directory.GetFiles(strFolder, strFileName)
                    IO.File.Delete(s)
                Next
            Else
                ' File.Delete does not raise an error when the file is absent, unlike the device
                ' branch, which checks existence first.
                IO.File.Delete(strPathName)
            End If
        End If
    End Sub
#End Region

End Class

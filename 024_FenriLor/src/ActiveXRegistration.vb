' Registers or unregisters COM libraries by running regsvr32 silently on each given file. The
' array overloads pass every entry to the single-path overload. That overload makes the file's
' folder the process's current directory for the call and puts the old one back afterwards.
' Execute builds the regsvr32 arguments from the Registration setting, which defaults to Register.
Imports System
Imports System.Runtime.InteropServices

Public Class ActiveXRegistration

#Region " Enum "
    Enum RegistrationType
        Register = 1
        Unregister = 2
    End Enum
#End Region

#Region " Local Variables "
    Private mRegistrationType As RegistrationType = FenriLor.ActiveXRegistration.RegistrationType.Register
    Private mblnIgnoreError As Boolean = False
#End Region

#Region " Properties "
    Public Property Registration() As RegistrationType
        Get
            Return mRegistrationType
        End Get
        Set(ByVal Value As RegistrationType)
            mRegistrationType = Value
        End Set
    End Property

    Public Property IgnoreError() As Boolean
        Get
            Return mblnIgnoreError
        End Get
        Set(ByVal Value As Boolean)
            mblnIgnoreError = Value
        End Set
    End Property
#End Region

#Region " Public Method-Register Or Unregister ActiveX File "
    Public Sub RegisterActiveX(ByVal arrFileSystemInfo() As System.IO.FileSystemInfo)
        If Not IsNothing(arrFileSystemInfo) = True Then
            For Each fsiFile As System.IO.FileSystemInfo In arrFileSystemInfo
                ' Each entry must be a FileInfo; a DirectoryInfo entry makes DirectCast throw
                ' InvalidCastException.
                Dim fiFile As System.IO.FileInfo = DirectCast(fsiFile, System.IO.FileInfo)
                RegisterActiveX(fiFile.FullName)
            Next
        End If
    End Sub

    Public Sub RegisterActiveX(ByVal arrPathName() As String)
        If Not IsNothing(arrPathName) = True Then
            For Each strPathName As String In arrPathName
                ' A Nothing entry reaches the FileInfo constructor and throws
                ' ArgumentNullException.
                RegisterActiveX(strPathName)
            Next
        End If
    End Sub

    Public Sub RegisterActiveX(ByVal strPathName As String)
        Dim strCurrentDirectory As String = ""
        Dim blnRestore As Boolean = False
        Try
            Dim strDirectory As String = DirectoryFromPathName(strPathName)
            ' A path with no directory part leaves the current directory as it is, with nothing to
            ' restore.
            If Not strDirectory.Equals(String.Empty) = True Then
                strCurrentDirectory = Environment.CurrentDirectory
                ' The current directory is process-wide, so other threads also see this folder
                ' until Finally restores it.
                Environment.CurrentDirectory = strDirectory
                blnRestore = True
            End If
            Execute(strPathName, IntPtr.Zero)
        Finally
            ' Restoring inside Finally, and only when the directory was changed, brings back the
            ' prior directory even when Execute throws.
            If blnRestore = True Then Environment.CurrentDirectory = strCurrentDirectory
        End Try
    End Sub

    Private Sub Execute(ByVal strPathName As String, ByVal hLoadedLib As IntPtr)
        Dim strBuilder As New System.Text.StringBuilder()
        Dim process As System.Diagnostics.Process
        If mRegistrationType = RegistrationType.Register Then
            strBuilder.Append(" /s ")
        Else
            strBuilder.Append(" /u /s ")
        End If

        ' Quoting keeps paths with spaces as one argument, e.g. Unregister on C:\My Libs\a.ocx
        ' gives ` /u /s "C:\My Libs\a.ocx"`.
        strBuilder.Append(Chr(34) & strPathName & Chr(34))

        process = Utils.StartProcess("regsvr32", strBuilder.ToString(), True, True, False, ProcessWindowStyle.Hidden, False, True)
        If process IsNot Nothing Then process.Dispose()
    End Sub

    Private Function DirectoryFromPathName(ByVal strPathName As String) As String
        Dim fiPathName As New System.IO.FileInfo(strPathName)
        Return fiPathName.DirectoryName
    End Function

#End Region

End Class

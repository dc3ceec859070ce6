Imports System
Imports System.Runtime.InteropServices

Public Class FileCopy

#Region " Copy Progress Routine Return Code "
    ''' <summary>
    ''' Return values the CopyFileEx progress callback may give; only PROGRESS_CONTINUE is returned
    ''' here.
    ''' </summary>
    Public Const PROGRESS_CONTINUE As Integer = 0
    Public Const PROGRESS_CANCEL As Integer = 1
    Public Const PROGRESS_STOP As Integer = 2
    Public Const PROGRESS_QUIET As Integer = 3
    ''' <summary>
    ''' Passed as dwCopyFlags so an interrupted copy can be restarted; without
    ''' COPY_FILE_FAIL_IF_EXISTS, existing destination files are overwritten.
    ''' </summary>
    Public Const COPY_FILE_RESTARTABLE As Integer = &H2
#End Region

#Region " Local Variables "
    ''' <summary>
    ''' Must be assigned before copying; CopyFile and the progress callback use its label and bars
    ''' without checks.
    ''' </summary>
    Public mfrmFileCopyProgress As FileCopyProgressForm
    Private mstrCopyFileProgressError As String
#End Region

#Region " DLL Import "
    ''' <summary>
    ''' The routine CopyFileEx calls back while it copies: the file's size and the bytes copied so
    ''' far, the same for the current stream, the stream number, why it calls, both file handles
    ''' and lpData. It answers with one of the PROGRESS_ codes.
    ''' </summary>
    Public Delegate Function CopyProgressRoutineDelegate(ByVal TotalFileSize As Long, ByVal TotalBytesTransferred As Long, _
                                                         ByVal StreamSize As Long, ByVal StreamBytesTransferred As Long, _
                                                         ByVal dwStreamNumber As Integer, ByVal dwCallbackReason As Integer, _
                                                         ByVal hSourceFile As IntPtr, ByVal hDestinationFile As IntPtr, _
                                                         ByVal lpData As Integer) As Integer

    Private Declare Function GetLastError Lib "kernel32" () As Integer

    Private Declare Ansi Function CopyFileEx Lib "kernel32.dll" Alias "CopyFileExA" ( _
      ByVal lpExistingFileName As String, _
      ByVal lpNewFileName As String, ByVal lpProgressRoutine As CopyProgressRoutineDelegate, _
      ByVal lpData As Integer, ByRef pbCancel As Integer, ByVal dwCopyFlags As Integer) As Boolean
#End Region

#Region " Public Copy Method "
    Public Sub CopyFile(ByVal strSrcPath As String, ByVal strDestPath As String, ByVal strSrcFileName As String)
        Dim intCancel As Integer = 0
        Dim blnCopy As Boolean

        ''Set display file name to control
        mfrmFileCopyProgress.mlblFileNameString.Text = strSrcFileName

        ''Copy file with progress notification
        blnCopy = CopyFileEx(strSrcPath & Chr(0), strDestPath & Chr(0), AddressOf CopyProgressRoutine, 0, intCancel, COPY_FILE_RESTARTABLE)
        ' Prefer the message captured in the callback; otherwise report a generic failure naming
        ' the source.
        If blnCopy = False Then
            If String.IsNullOrEmpty(mstrCopyFileProgressError) = True Then Throw New Exception("Failed to copy '" & strSrcPath & "'.")
            Throw New Exception(mstrCopyFileProgressError)
        End If
    End Sub

    Public Sub CopyDirectory(ByVal diSrc As System.IO.DirectoryInfo, ByVal diDest As System.IO.DirectoryInfo)
        ' Cleared on each call, recursive ones included, so an earlier failure's message is not
        ' reused.
        mstrCopyFileProgressError = String.Empty
        ' Subfolders are copied depth-first before this folder's files; existing destination
        ' folders are reused.
        For Each di As System.IO.DirectoryInfo In diSrc.GetDirectories()
            ''If destination directory not found then create destination directory
            Dim strDestinationDirectory As String = diDest.FullName & "\" & di.Name
            If Not System.IO.Directory.Exists(strDestinationDirectory) Then System.IO.Directory.CreateDirectory(strDestinationDirectory)

            ''Recursive call for copy directory content
            Dim diChildDirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(strDestinationDirectory)
            CopyDirectory(di, diChildDirectory)
        Next

        For Each fi As System.IO.FileInfo In diSrc.GetFiles()
            Dim strDestinationFile As String = diDest.FullName & "\" & fi.Name
            CopyFile(fi.FullName & Chr(0), strDestinationFile & Chr(0), fi.Name)
        Next
    End Sub
#End Region

#Region " CopyProgressRoutine Function "
    Private Function CopyProgressRoutine(ByVal TotalFileSize As Long, ByVal TotalBytesTransferred As Long, _
                                         ByVal StreamSize As Long, ByVal StreamBytesTransferred As Long, _
                                         ByVal dwStreamNumber As Integer, ByVal dwCallbackReason As Integer, _
                                         ByVal hSourceFile As IntPtr, ByVal hDestinationFile As IntPtr, _
                                         ByVal lpData As Integer) As Integer
        Try
            With mfrmFileCopyProgress.mProgressBar

                ''Set progress bar percentage value
                If (TotalFileSize > 0) Then
                    ' Percent of the current file, e.g. 250 of 1000 bytes gives 25.
                    .Value = CInt((TotalBytesTransferred / TotalFileSize) * 100)

                    ''If file byte copy completed then set overall progress bar percentage value
                    If (TotalBytesTransferred = TotalFileSize) Then
                        With mfrmFileCopyProgress.mOverallProgressBar
                            If .Value < .Maximum Then .Value += 1
                        End With
                    End If
                Else
                    ' Zero-byte files skip the division and do not advance the overall bar.
                    .Value = 0
                End If
            End With

            ''Not allowed freeze UI while doing any process
            Application.DoEvents()

            Return PROGRESS_CONTINUE
        Catch ex As Exception
            ' Kept so CopyFile can report it when CopyFileEx returns False.
            mstrCopyFileProgressError = ex.Message
            Throw ex
        End Try
    End Function
#End Region

End Class

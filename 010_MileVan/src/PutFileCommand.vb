Imports System.IO
Imports System.Threading
Imports OpenNETCF.Desktop.Communication
Imports Draderex.Utils
Imports C1.C1Zip
Imports System.Security.AccessControl

''' <summary>
''' Receives one file as a run of DATA messages (AgentMsg.MT_DATA) ended by an AgentMsg.MT_DATA_END message. It writes the
''' file to the destination, or to a temp file that is then copied to the device, and it can unzip a
''' single-entry zip first.
''' </summary>
Friend NotInheritable Class PutFileCommand
    Inherits FileIOCommand

    Private mMD As MobileDevice
    Private mstrZipFileName As String
    Private mstrUnzippedFileName As String
    Private mstrDestinationFileName As String
    Private mstrTempFile As String

    Public Sub New()
        MyBase.New("PUTFILE")
    End Sub

    Public Overrides ReadOnly Property CommandProcessorType() As CommandProcessor.Type
        Get
            Return CommandProcessor.Type.D
        End Get
    End Property

    Public Overrides Sub Execute()
        ExecuteCommon(mstrDestinationFileName)

        ' If we are creating the file then first make sure it doesn't already exist.
        If mFileModeOption = FileMode.CreateNew Then
            If mDoingMobileDevice Then
                mMD = New MobileDevice

                Try
                    ' Is the device attached/connected/powered on?
                    If mMD.IsDeviceAvailable Then
                        If mFileModeOption = FileMode.CreateNew Then
                            ' This call doesn't seem to be reliable - the file may
                            ' have been created recently by another thread or another
                            ' computer.

                            ' Is the file already PRESENT?
                            If mMD.Rapi.DeviceFileExists(mstrDestinationFileName) Then
                                Throw New FileCreateException("PutFileCommand.Execute")
                            End If

                            ' The device connection is released after the check. The final copy
                            ' opens a new MobileDevice.
                            mMD.Rapi.Disconnect()
                        End If
                    Else
                        Throw New Exception("DeviceNotAvailable")
                    End If
                Catch ex As Exception
                    ' Disconnects on every failure path, including when the file already exists,
                    ' so no connection is left open.
                    If Not (mMD.Rapi Is Nothing) Then
                        mMD.Rapi.Disconnect()
                    End If
                    Throw ex
                End Try
            Else
                ' Is the file already PRESENT?
                If File.Exists(mstrDestinationFileName) Then
                    Throw New FileCreateException("PutFileCommand.Execute")
                End If
            End If
        End If

        If mblnZipOption Then
            ' Have to put all the data bytes received so far into a zip file.
            SyncLock Me
                mTempFileCollection.AddExtension("zip")
            End SyncLock
            Dim id As IEnumerator = mTempFileCollection.GetEnumerator
            id.MoveNext()
            ' The zip path is read back as the first entry of the temp file collection.
            mstrZipFileName = id.Current
            ' We have to create this file now because if no DATA messages are
            ' received, then the FileStream object will not be created in
            ' PutNextMsg because that call is only made if DATA messages are
            ' received. And we need a FileStream object in ProcessingComplete.
            mFileStream = File.Open(mstrZipFileName, FileMode.Create)
        Else
            If mDoingMobileDevice Then
                Dim intLastIndexOfDirSep As Integer = _
                    mstrDestinationFileName.LastIndexOf("\")
                ' Only the file name is kept. For example, "\Windows\a.txt" becomes
                ' StartupPath\Users\a.txt. With no "\" at all, LastIndexOf gives -1 and the whole
                ' name is used.
                mstrTempFile = Application.StartupPath + "\Users\" + _
                    mstrDestinationFileName.Substring(intLastIndexOfDirSep + 1)
                ' A stale temp file from an earlier run would make a CreateNew open fail, or would
                ' leave old bytes in place under other modes.
                If File.Exists(mstrTempFile) Then
                    File.Delete(mstrTempFile)
                End If
                mFileStream = File.Open(mstrTempFile, mFileModeOption)
            Else
                mFileStream = File.Open(mstrDestinationFileName, mFileModeOption)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only for CreateNew. Files that were overwritten or appended keep their existing
    ''' permissions. Every error here is swallowed.
    ''' </summary>
    Public Overrides Sub OnProcessingComplete(ByVal blnOK As Boolean)
        Try
            If mFileModeOption.Equals(FileMode.CreateNew) Then
                If blnOK Then
                    ' There's a problem that files created from the agent should
                    ' have new permissions such that any user can delete/copy/move it.
                    Dim fi As FileInfo = New FileInfo(mstrDestinationFileName)
                    Try
                        ' Each grant has its own Try, so if one account name cannot be applied the
                        ' other is still tried.
                        Dim fs As FileSecurity = _
                            New FileSecurity(mstrDestinationFileName, AccessControlSections.Access)
                        fs.AddAccessRule( _
                            New FileSystemAccessRule( _
                            "Everyone", FileSystemRights.FullControl, AccessControlType.Allow))
                        fi.SetAccessControl(fs)
                    Catch ex As Exception
                    End Try
                    Try
                        ' The ACL is rebuilt from disk, so the Users rule is added on top of the
                        ' Everyone rule that was just written.
                        Dim fs As FileSecurity = _
                            New FileSecurity(mstrDestinationFileName, AccessControlSections.Access)
                        fs.AddAccessRule( _
                            New FileSystemAccessRule( _
                            "Users", FileSystemRights.FullControl, AccessControlType.Allow))
                        fi.SetAccessControl(fs)
                    Catch ex As Exception
                    End Try
                Else
                    ' CreateNew guaranteed the file did not exist before, so this deletes only
                    ' what this command wrote.
                    If mDoingMobileDevice Then
                        mMD = New MobileDevice
                        Try
                            If mMD.IsDeviceAvailable AndAlso mMD.Rapi.DeviceFileExists(mstrDestinationFileName) Then
                                mMD.Rapi.DeleteDeviceFile(mstrDestinationFileName)
                            End If
                        Finally
                            If Not (mMD.Rapi Is Nothing) Then
                                mMD.Rapi.Disconnect()
                            End If
                        End Try
                    Else
                        File.Delete(mstrDestinationFileName)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub PutNextMsg(ByVal msg As AgentMsg)
        ' Stream mode writes the bytes as sent. Otherwise each DATA message becomes one CR-LF
        ' terminated line. The end message always takes the stream path, which closes the file
        ' and then unzips it or copies it to the device.
        If mstrFileTypeOption = FTO_STREAM Or msg.Type = AgentMsg.MT_DATA_END Then
            PutNextStreamMsg(msg)
        Else
            PutNextCRLFMsg(msg)
        End If
    End Sub

    Protected Overrides Function GetHostedFileDlgTypeName() As String
        Return "GalnoDex.HostedSaveFileDlg"
    End Function

    Private Sub PutNextStreamMsg(ByVal msg As AgentMsg)
        If msg.Type = AgentMsg.MT_DATA Then
            ' Write this chunk to the file stream.
            Dim abData As Byte() = msg.Data
            ' Only a missing payload is rejected. A zero-length array is accepted and writes
            ' nothing.
            If abData Is Nothing Then
                Throw New AgentCoreException( _
                    "The number of bytes in a DATA message as part of a" + _
                    " PUTFILE+STREAM agent command must be greater than zero.", _
                    "PutFileCommand.PutNextCRLFMsg")
            End If
            mFileStream.Write(abData, 0, abData.Length)
        ElseIf msg.Type = AgentMsg.MT_DATA_END Then
            ' The name is taken before the stream is released, because mFileStream is set to
            ' Nothing below.
            Dim strFilename As String = mFileStream.Name
            ' Done receiving all bytes of the file; close and dispose of the file stream.
            mFileStream.Flush()
            mFileStream.Close()
            mFileStream.Dispose()
            mFileStream = Nothing
            Dim intTry As Integer = 0
            Const INT_MAX_TRIES As Integer = 40
            ' Polls at most 40 × 50 ms = 2 s, then continues whether or not the file has appeared.
            Do While Not File.Exists(strFilename) And intTry < INT_MAX_TRIES
                Thread.Sleep(50)
                intTry = intTry + 1
            Loop
            If mblnZipOption Then
                ' Only the first zip entry is used. Any other entries are ignored.
                mstrUnzippedFileName = GetUnzippedFilePath(GetFileNameFromZipFile())
                UnzipFile()
                intTry = 0
                Do While Not File.Exists(mstrUnzippedFileName) And intTry < INT_MAX_TRIES
                    Thread.Sleep(50)
                    intTry = intTry + 1
                Loop
                If mDoingMobileDevice Then
                    mMD = New MobileDevice
                    Try
                        mMD.Rapi.CopyFileToDevice(mstrUnzippedFileName, mstrDestinationFileName, True)
                        mMD.Rapi.Disconnect()
                    Catch ex As Exception
                        If Not (mMD.Rapi Is Nothing) Then
                            mMD.Rapi.Disconnect()
                        End If
                        Throw ex
                    End Try
                Else
                    ' File.Copy does not overwrite, so an existing destination is deleted first.
                    ' The whole attempt is retried up to 40 times, 50 ms apart. After the last
                    ' failure the unzipped copy is removed before the exception is rethrown.
                    Dim blnCopied As Boolean = False
                    intTry = 0
                    Do While Not blnCopied
                        Try
                            If File.Exists(mstrDestinationFileName) Then
                                ' In case the calling code didn't delete the file first.
                                File.Delete(mstrDestinationFileName)
                            End If
                            File.Copy(mstrUnzippedFileName, mstrDestinationFileName)
                            blnCopied = True
                        Catch ex As Exception
                            intTry += 1
                            If intTry < INT_MAX_TRIES Then
                                Thread.Sleep(50)
                            Else
                                File.Delete(mstrUnzippedFileName)
                                Throw ex
                            End If
                        End Try
                    Loop
                    File.Delete(mstrUnzippedFileName)
                End If
            Else
                ' Check for the flag to know whether or not to use the RAPI to send
                ' the file over.  If using the RAPI, the file was written to a
                ' temporary file first; use the RAPI call to copy the file into place.
                If mDoingMobileDevice Then
                    mMD = New MobileDevice
                    Try
                        If mMD.IsDeviceAvailable Then
                            ' Overwrites the device file. The temp file is deleted only after a
                            ' successful copy. If the device is gone, the temp file stays until
                            ' the next Execute deletes it.
                            mMD.Rapi.CopyFileToDevice(mstrTempFile, mstrDestinationFileName, True)
                            mMD.Rapi.Disconnect()
                        Else
                            Throw New Exception("DeviceNotAvailable")
                        End If
                        If File.Exists(mstrTempFile) Then
                            File.Delete(mstrTempFile)
                        End If
                    Catch ex As Exception
                        If Not (mMD.Rapi Is Nothing) Then
                            mMD.Rapi.Disconnect()
                        End If
                        Throw ex
                    End Try
                End If
            End If
        Else
            ' Ignore any other messages.
        End If
    End Sub

    Private Sub PutNextCRLFMsg(ByVal msg As AgentMsg)
        If msg.Type = AgentMsg.MT_DATA Then
            ' Write this chunk to the file stream AND throw on a CR-LF.
            Dim abData As Byte() = msg.Data
            If Not abData Is Nothing Then
                mFileStream.Write(abData, 0, abData.Length)
            End If
            ' A CR-LF is appended even when the payload is Nothing, which gives an empty line. For
            ' example, messages "a" and "b" produce "a\r\nb\r\n".
            Dim abCRLF() As Byte = System.Text.Encoding.ASCII.GetBytes(vbCrLf)
            mFileStream.Write(abCRLF, 0, abCRLF.Length)
        ElseIf msg.Type = AgentMsg.MT_DATA_END Then
            Dim strFilename As String = mFileStream.Name
            ' Done receiving all bytes of the file; close the file stream.
            mFileStream.Flush()
            mFileStream.Close()
            mFileStream = Nothing
            ' Has no try limit: returns only once the file exists.
            Do While Not File.Exists(strFilename)
                Thread.Sleep(10)
            Loop
        Else
            ' Ignore any other messages.
        End If
    End Sub

    ''' <summary>
    ''' The archive must hold at least one entry. An empty archive or an unreadable zip is reported
    ''' as UnzipException.
    ''' </summary>
    Private Function GetFileNameFromZipFile() As String
        Try
            Dim zipfile As C1ZipFile = New C1ZipFile(mstrZipFileName)
            Return zipfile.Entries(0).FileName
        Catch ex As System.Exception
            Throw New UnzipException("PutFileCommand.GetFileNameFromZipFile" + _
             " error=" + ex.Message)
        End Try
    End Function

    Private Sub UnzipFile()
        Try
            Dim zipfile As C1ZipFile = New C1ZipFile(mstrZipFileName)
            ' Extracts to the same checked path that GetUnzippedFilePath returns for this entry,
            ' so it matches mstrUnzippedFileName.
            zipfile.Entries(0).Extract(GetUnzippedFilePath(zipfile.Entries(0).FileName))
        Catch ex As System.Exception
            Throw New UnzipException("PutFileCommand.UnzipFile" + _
             " error=" + ex.Message)
        End Try
    End Sub

    Private Function GetUnzipDirectory() As String
        Return mTempFileCollection.BasePath()
    End Function

    ''' <summary>
    ''' Rejects entry names that resolve outside the unzip directory. For example, with base C:\T\,
    ''' the entry "..\a.txt" resolves to C:\a.txt and throws. The entry name is appended to the base
    ''' exactly as given, with no separator added.
    ''' </summary>
    Private Function GetUnzippedFilePath(ByVal strEntryName As String) As String
        Dim strBase As String
        Dim strPath As String
        Try
            strBase = Path.GetFullPath(GetUnzipDirectory())
            strPath = Path.GetFullPath(GetUnzipDirectory() + strEntryName)
        Catch ex As System.Exception
            Throw New UnzipException("PutFileCommand.GetUnzippedFilePath" + _
             " error=" + ex.Message)
        End Try
        ' The prefix comparison ignores case, as Windows paths do.
        If Not strPath.StartsWith(strBase, StringComparison.OrdinalIgnoreCase) Then
            Throw New UnzipException("PutFileCommand.GetUnzippedFilePath" + _
             " error=" + strEntryName)
        End If
        Return strPath
    End Function
End Class

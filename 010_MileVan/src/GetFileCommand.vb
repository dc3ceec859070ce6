Imports System.IO
Imports System.Windows.Forms
Imports C1.C1Zip

''' <summary>
''' Streams a file back as a series of AgentMsg replies. Execute gets the file name, copies the file
''' to a local temporary file first when working against a mobile device, and can wrap it in a zip
''' archive; it leaves mFileStream open with its length recorded. Callers then call GetNextMsg
''' repeatedly. In stream mode it returns fixed-size raw chunks; otherwise it returns one message
''' per CR LF terminated line, keeping leftover bytes in mbytCRLF between calls. Both modes end with
''' an MT_DATA_END message, after which GetNextMsg returns Nothing, so Execute must run before the
''' first GetNextMsg.
''' </summary>
Friend NotInheritable Class GetFileCommand
    Inherits FileIOCommand

    Private mMD As MobileDevice

    ''' <summary>
    ''' Raw chunk size for GetNextStreamMsg; the line buffer adds two bytes, room for a 4092-byte
    ''' line plus its CR LF pair.
    ''' </summary>
    Private Const MAX_STREAM_BUFFER_SIZE As Integer = 4092 ' < 4k 
    Private Const MAX_CRLF_BUFFER_SIZE As Integer = MAX_STREAM_BUFFER_SIZE + 2

    ''' <summary>
    ''' Line-mode buffer, allocated on the first GetNextCRLFMsg call; mintCRLFAvailableBytes counts
    ''' the unconsumed bytes held at its start.
    ''' </summary>
    Private mbytCRLF() As Byte              ' Size = MAX_CRLF_BUFFER_SIZE
    Private mintCRLFAvailableBytes As Integer = 0
    ''' <summary>
    ''' Stays -1 until Execute opens the stream; GetNextCRLFMsg compares it with the stream position
    ''' to tell a final unterminated line from data with no line end.
    ''' </summary>
    Private mlngFileLength As Long = -1     ' Note: File.Length is Long type
    Private mblnEOF As Boolean = False      ' True at End of File; False otherwise.
    Private mblnDataEndSent As Boolean = False

    Public Sub New()
        MyBase.New("GETFILE")
    End Sub

#Region " IDisposable Support "
    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        If Not HasBeenDisposed Then
            Try
                If blnDisposing Then
                    If mbytCRLF IsNot Nothing Then
                        ' Zeroes the buffered file bytes before releasing the array; the base
                        ' Dispose still runs in Finally if this throws.
                        Array.Clear(mbytCRLF, 0, mbytCRLF.Length)
                        mbytCRLF = Nothing
                    End If
                End If
            Finally
                MyBase.Dispose(blnDisposing)
            End Try
        End If
    End Sub
#End Region ' IDisposable Support

    Public Overrides ReadOnly Property CommandProcessorType() As CommandProcessor.Type
        Get
            Return CommandProcessor.Type.C
        End Get
    End Property

    Public Overrides Sub Execute()

        Dim strFileName As String
        ' strFileName is only assigned through this call.
        ExecuteCommon(strFileName)

        If mDoingMobileDevice Then
            If mTempFileCollection2 Is Nothing Then
                ' Temporary copies go in a Users folder beside the executable.
                mTempFileCollection2 = New System.CodeDom.Compiler.TempFileCollection( _
                    Path.GetDirectoryName(Application.ExecutablePath) + "\Users")
                mTempFileCollection2.KeepFiles = False
            End If
            ' A GUID name is registered, and then the first name the collection enumerates is used
            ' as the local copy path.
            mTempFileCollection2.AddFile(Guid.NewGuid.ToString, False)
            Dim enumerator As IEnumerator = mTempFileCollection2.GetEnumerator()
            Call enumerator.MoveNext()
            Dim strTempFileName As String = CType(enumerator.Current, String)

            mMD = New mobiledevice
            Try
                If mMD.IsDeviceAvailable Then

                    If mMD.Rapi.DeviceFileExists(strFileName) Then
                        ' The device file is copied to the local path, and the RAPI link is closed
                        ' before the copy is read; a missing device file becomes
                        ' FileNotFoundException.
                        mMD.Rapi.CopyFileFromDevice(strTempFileName, strFileName)
                        mMD.Rapi.Disconnect()
                    Else
                        Throw New FileNotFoundException
                    End If

                    If mblnZipOption Then
                        Dim strZipPathName As String
                        strZipPathName = ZipFile(strTempFileName)
                        mFileStream = File.OpenRead(strZipPathName)
                    Else
                        mFileStream = File.OpenRead(strTempFileName)
                    End If
                    mlngFileLength = mFileStream.Length
                Else
                    Throw New Exception("DeviceNotAvailable")
                End If
            Catch ex As Exception
                ' Any failure, including an unavailable device, disconnects RAPI when a connection
                ' object exists and is then rethrown.
                If mMD.Rapi IsNot Nothing Then
                    mMD.Rapi.Disconnect()
                End If
                Throw ex
            End Try

        Else

            ' Local files are read in place, or through a zip archive of them when the zip option
            ' is set; the recorded length is that of the file actually streamed.
            If mblnZipOption Then
                Dim strZipPathName As String

                strZipPathName = ZipFile(strFileName)
                mFileStream = File.OpenRead(strZipPathName)
            Else
                mFileStream = File.OpenRead(strFileName)
            End If
            mlngFileLength = mFileStream.Length

        End If
    End Sub

    Protected Overrides Function GetHostedFileDlgTypeName() As String
        Return "GalnoDex.HostedOpenFileDlg"
    End Function

    Public Overrides Function GetNextMsg() As AgentMsg
        ' Once the end marker has gone out, no further messages are produced in either mode.
        If mblnDataEndSent Then
            Return Nothing
        End If

        ' FTO_STREAM sends raw chunks; any other file type option is handled as CR LF terminated
        ' lines.
        If mstrFileTypeOption = FTO_STREAM Then
            Return GetNextStreamMsg()
        Else
            Return GetNextCRLFMsg()
        End If
    End Function

    Private Function GetNextStreamMsg() As AgentMsg
        Dim intBytesRead As Integer
        Dim bytData() As Byte = New Byte(MAX_STREAM_BUFFER_SIZE - 1) {}

        ' Each call reads at most one chunk. A 5000-byte file yields 4092 bytes, then 908 bytes
        ' with the array trimmed, then MT_DATA_END when Read returns 0.
        intBytesRead = mFileStream.Read(bytData, 0, MAX_STREAM_BUFFER_SIZE)
        If intBytesRead > 0 Then
            If intBytesRead < MAX_STREAM_BUFFER_SIZE Then
                ReDim Preserve bytData(intBytesRead - 1)
            End If
            Return New AgentMsg(AgentMsg.MT_DATA, bytData)
        Else
            mblnDataEndSent = True
            Return New AgentMsg(AgentMsg.MT_DATA_END)
        End If
    End Function

    ' Note: Files are composed of CR and LF characters (alone or together),
    ' where the CR followed by an LF constitutes a file line termination. 
    ' Bytes are read from the FileStream until a CRLF is found, enough 
    ' for a full AgentMsg or the stream is emptied and no full CRLF 
    ' sequence is found.
    Private Function GetNextCRLFMsg() As AgentMsg ' throws CRLFException
        Dim ReadData() As Byte
        Dim intBytesRead As Integer
        Dim intLength As Integer
        Dim intIndex As Integer
        Dim agtmsg As AgentMsg
        Dim s As String

        ' On the first call the buffer is allocated and the full 4094 bytes are requested. Later
        ' calls read only into the space after the bytes still held. A zero-byte read marks end of
        ' file.
        If Not mblnEOF Then
            If mbytCRLF Is Nothing Then
                mbytCRLF = New Byte(MAX_CRLF_BUFFER_SIZE - 1) {}
                intLength = MAX_CRLF_BUFFER_SIZE
            Else
                intLength = MAX_CRLF_BUFFER_SIZE - mintCRLFAvailableBytes
            End If
            intBytesRead = mFileStream.Read(mbytCRLF, mintCRLFAvailableBytes, intLength)
            If intBytesRead = 0 Then
                mblnEOF = True
            Else
                mintCRLFAvailableBytes += intBytesRead
            End If
        End If

        ' The end marker goes out only when the file is exhausted and nothing is left in the
        ' buffer.
        If mblnEOF And mintCRLFAvailableBytes = 0 Then
            If Not mblnDataEndSent Then
                mblnDataEndSent = True
                Return New AgentMsg(AgentMsg.MT_DATA_END)
            End If
        End If

        ' ASCII decoding yields one character per byte, so the character index of CR LF is also
        ' its byte offset in mbytCRLF.
        s = Text.Encoding.ASCII.GetString(mbytCRLF, 0, mintCRLFAvailableBytes)
        intIndex = s.IndexOf(vbCrLf) 'index of CRLF, or -1 if not found

        ' Example: the buffer holds A B CR LF C D (6 bytes), so the index is 2 and the message
        ' carries A B. An index of 0 means an empty line, which is sent as MT_DATA with no
        ' payload.
        If intIndex > 0 Then
            ReDim Preserve ReadData(intIndex - 1)
            Array.Copy(mbytCRLF, 0, ReadData, 0, intIndex)
            agtmsg = New AgentMsg(AgentMsg.MT_DATA, ReadData)
        ElseIf intIndex = 0 Then
            agtmsg = New AgentMsg(AgentMsg.MT_DATA)
        Else
            ' No CR LF is among the buffered bytes. If the stream has been fully read, they form a
            ' last unterminated line, which is sent whole with the buffer emptied. Otherwise
            ' CRLFException is raised.
            If mlngFileLength = mFileStream.Position Then
                ReDim Preserve ReadData(mintCRLFAvailableBytes - 1)
                Array.Copy(mbytCRLF, 0, ReadData, 0, mintCRLFAvailableBytes)
                agtmsg = New AgentMsg(AgentMsg.MT_DATA, ReadData)
                mblnEOF = True
                mintCRLFAvailableBytes = 0
                Return agtmsg
            Else
                Throw New CRLFException("GetFileCommand.GetNextCRLFMsg")
            End If
        End If

        ' Drops the line and its two terminator bytes and shifts any remainder to the front. In
        ' the example, 4 < 6, so C D move to offset 0 and two bytes remain.
        If (intIndex + 2) < mintCRLFAvailableBytes Then
            mintCRLFAvailableBytes -= (intIndex + 2)
            Array.Copy(mbytCRLF, intIndex + 2, mbytCRLF, 0, mintCRLFAvailableBytes)
        Else
            mintCRLFAvailableBytes = 0
        End If

        Return agtmsg
    End Function

    Private Function ZipFile(ByVal strPathName As String) As String
        Dim enumerator As IEnumerator

        SyncLock Me
            ' The extension is added while locking this instance, and the first name
            ' mTempFileCollection enumerates then serves as the archive path.
            mTempFileCollection.AddExtension("zip")
        End SyncLock

        enumerator = mTempFileCollection.GetEnumerator()
        Call enumerator.MoveNext()
        Dim strZipPathName As String = CType(enumerator.Current, String)

        Try
            Dim zip As New C1ZipFile
            zip.Create(strZipPathName)
            Try
                ' The archive is closed even if adding the entry fails, and any error is rethrown
                ' as ZipException carrying the original message.
                zip.Entries.Add(strPathName, 0)
            Finally
                zip.Close()
            End Try
        Catch ex As Exception
            Throw New ZipException("GetFileCommand.ZipFile error=" + ex.Message)
        End Try

        Return strZipPathName
    End Function


End Class

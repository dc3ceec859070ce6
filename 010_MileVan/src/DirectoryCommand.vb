Imports System.IO
Imports OpenNETCF.Desktop.Communication

''' <summary>
''' Lists a directory on the local file system or, when mDoingMobileDevice is set, on a connected
''' device through Rapi, then hands out one message per listed entry.
''' </summary>
Friend NotInheritable Class DirectoryCommand
    Inherits FileSystemInfoFormatCommand

    ''' <summary>
    ''' A new MobileDevice is created for each device step, and its Rapi connection is disconnected
    ''' after that step.
    ''' </summary>
    Private mMD As MobileDevice
    ''' <summary>
    ''' Index of the next entry for GetNextMsg; it advances past the end as well, so DataEnd is sent
    ''' once.
    ''' </summary>
    Private mintNextMsgIndex As Integer = 0
    Private mblnDataEndSent As Boolean = False

    Public Sub New()
        MyBase.New("DIR")
    End Sub

    Public Overrides ReadOnly Property CommandProcessorType() As CommandProcessor.Type
        Get
            Return CommandProcessor.Type.C
        End Get
    End Property

    Public Overrides Sub Execute()
        Dim blnIncludeAttributes As Boolean = False
        Dim infos As FileSystemInfo()
        Dim infoDirectory As DirectoryInfo
        Dim infosMobile As FileList
        Dim intLastBackslash As Integer
        If IsNothing(mstrArguments) Then Throw New CommandArgumentsException(CommandType & ": no command arguments were specified.", "DirectoryCommand.Execute")
        ' mstrArguments(0) is the path; a second argument must equal CT_ATTRIBUTES after
        ' upper-casing and turns on the extra fields; longer lists go to ValidateArgumentCount.
        Select Case mstrArguments.Length - 1
            Case 0
            Case 1
                If mstrArguments(1).ToUpper.Equals(CT_ATTRIBUTES) Then
                    blnIncludeAttributes = True
                Else
                    Throw New CommandArgumentsException(CommandType & ": ATTR expected as command parameter.  Received " & mstrArguments(1) & ".", "DirectoryCommand.Execute")
                End If
            Case Else
                ValidateArgumentCount(1, True)
        End Select
        ' We wish to get both the directory and the file name.  If no file name was specified, 
        ' show everything in the specified directory
        Dim strPathName As String = FileOrDirectoryNameToPathName(0)
        Dim intLen As Integer = strPathName.Length
        Dim strDirectory As String
        Dim strFileOrWildcard As String
        ' A '*' or '?' marks a pattern, split at the last backslash: "C:\Logs\*.txt" gives
        ' "C:\Logs" and "*.txt", while "C:\*.txt" gives "C:", which gets its backslash back so the
        ' root is listed.
        If ((strPathName.IndexOf("*") >= 0) OrElse (strPathName.IndexOf("?") >= 0)) Then
            ' File name is a wildcard
            intLastBackslash = strPathName.LastIndexOf("\")
            If intLastBackslash >= 0 Then
                strDirectory = strPathName.Substring(0, intLastBackslash)
                If strDirectory.Length = 2 Then strDirectory &= "\"
                strFileOrWildcard = strPathName.Substring(intLastBackslash + 1, intLen - (intLastBackslash + 1))
            End If
        ElseIf mDoingMobileDevice Then
            'Might be a file but it doesn't matter.
            strDirectory = strPathName
            strFileOrWildcard = String.Empty
        Else
            ' An existing local file is split into folder and name, so the pattern overload
            ' returns just that file.
            If File.Exists(strPathName) Then
                strDirectory = System.IO.Path.GetDirectoryName(strPathName)
                strFileOrWildcard = System.IO.Path.GetFileName(strPathName)
            Else  'Assume it's a directory
                strDirectory = strPathName
                strFileOrWildcard = String.Empty
            End If
        End If

        ' The directory's existence is checked before listing, so a missing folder raises
        ' DirectoryNotFoundException rather than giving an empty result.
        If mDoingMobileDevice Then
            mMD = New MobileDevice
            Try
                If mMD.IsDeviceAvailable Then
                    If Not mMD.Rapi.DeviceFileExists(strDirectory) Then Throw New DirectoryNotFoundException
                    mMD.Rapi.Disconnect()
                Else
                    Throw New System.Exception("DeviceNotFound")
                End If
            Catch ex As Exception
                ' Rapi is disconnected on failure as well before rethrowing, so each device step
                ' disconnects whether or not it succeeds.
                If Not mMD.Rapi Is Nothing Then mMD.Rapi.Disconnect()
                Throw ex
            End Try
        Else
            infoDirectory = New DirectoryInfo(strDirectory)
            If Not infoDirectory.Exists Then Throw New DirectoryNotFoundException
        End If
        If strFileOrWildcard.Equals(String.Empty) Then
            If mDoingMobileDevice Then
                mMD = New MobileDevice
                Try
                    ' Get the specified directory's files
                    If mMD.IsDeviceAvailable Then
                        infosMobile = mMD.Rapi.EnumFiles(strDirectory)
                    Else
                        Throw New System.Exception("DeviceNotAvailable")
                    End If
                    mMD.Rapi.Disconnect()
                Catch ex As Exception
                    If Not mMD.Rapi Is Nothing Then mMD.Rapi.Disconnect()
                    Throw ex
                End Try
            Else
                infos = infoDirectory.GetFileSystemInfos   ' Get the specified directory's files
            End If
        Else  'We have a wildcard of specific file name
            If mDoingMobileDevice Then
                mMD = New MobileDevice
                Try
                    ' Get the specified directory's files
                    If mMD.IsDeviceAvailable Then
                        infosMobile = mMD.Rapi.EnumFiles(strDirectory & "\" & strFileOrWildcard)
                    Else
                        Throw New System.Exception("DeviceNotAvailable")
                    End If
                    mMD.Rapi.Disconnect()
                Catch ex As Exception
                    If Not mMD.Rapi Is Nothing Then mMD.Rapi.Disconnect()
                    Throw ex
                End Try
            Else
                infos = infoDirectory.GetFileSystemInfos(strFileOrWildcard)   ' Get files matching the pattern in the specified directory
            End If
        End If

        If mDoingMobileDevice Then
            If infosMobile.Count > 0 Then
                ' One StringBuilder per entry; with no entries msbFormatted is not allocated here,
                ' which GetNextMsg treats as no matches.
                ReDim msbFormatted(infosMobile.Count - 1)
                For intIdx As Integer = 0 To infosMobile.Count - 1
                    msbFormatted(intIdx) = New System.Text.StringBuilder
                    AddFormattedName(infosMobile(intIdx), intIdx)
                    If blnIncludeAttributes Then
                        ' A null character separates the name from the date, size and attribute
                        ' text appended next.
                        msbFormatted(intIdx).Append(ControlChars.NullChar)
                        AddFormattedDateTimeSize(infosMobile(intIdx), intIdx)
                        AddFormattedAttributes(infosMobile(intIdx), intIdx)
                    End If
                Next

            End If
        Else
            If infos.Length > 0 Then
                ReDim msbFormatted(infos.Length - 1)
                For intIdx As Integer = 0 To infos.Length - 1
                    msbFormatted(intIdx) = New System.Text.StringBuilder
                    ' The cast selects the AddFormattedName overload for a file or for a
                    ' directory.
                    If TypeOf infos(intIdx) Is FileInfo Then
                        AddFormattedName(CType(infos(intIdx), FileInfo), intIdx)
                    Else
                        AddFormattedName(CType(infos(intIdx), DirectoryInfo), intIdx)
                    End If
                    If blnIncludeAttributes Then
                        msbFormatted(intIdx).Append(ControlChars.NullChar)
                        AddFormattedDateTimeSize(infos(intIdx), intIdx)
                        AddFormattedAttributes(infos(intIdx), intIdx)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns one DataFromClient message per formatted entry in order, then a single DataEnd, then
    ''' Nothing. With two entries, calls one and two send indexes 0 and 1, call three finds the
    ''' index equal to the length and sends DataEnd, and call four returns Nothing.
    ''' </summary>
    Public Overrides Function GetNextMsg() As AgentMsg
        Dim msgReturn As AgentMsg
        If mblnDataEndSent Then
            Return Nothing
        ElseIf msbFormatted Is Nothing Then   'No files match the specified pattern
            mblnDataEndSent = True
            msgReturn = New AgentMsg(AgentMsg.Leader.DataEnd)
        ElseIf mintNextMsgIndex < msbFormatted.Length Then
            msgReturn = New AgentMsg(AgentMsg.Leader.DataFromClient, msbFormatted(mintNextMsgIndex).ToString)
        ElseIf mintNextMsgIndex = msbFormatted.Length Then
            mblnDataEndSent = True
            msgReturn = New AgentMsg(AgentMsg.Leader.DataEnd)
        End If
        mintNextMsgIndex += 1
        Return msgReturn
    End Function
End Class

''' <summary>
''' One agent command as the server sends it in a command message: the mnemonic, then the arguments,
''' separated by blanks; an argument holding blanks is put in double quotes, e.g.
'''     GETFILE "C:\My Files\a.txt" CRLF
'''     PUTFILE Users\ADMIN\Inbox\r.pdf NEW ZIPPED EXT:pdf;txt
''' A file or folder name that begins with MobileDevice.Token ("&amp;") names a path on the mobile
''' device; a name that is not rooted is taken in the agent's application folder.
''' A command is made by Create, run by the CommandProcessor its CommandProcessorType names and
''' disposed after it.
''' </summary>
Friend MustInherit Class Command
    Inherits Disposable

    ''' <summary>The DIR option that adds date, time, size and attributes to each entry.</summary>
    Protected Const CT_ATTRIBUTES As String = "ATTR"

    Private ReadOnly mstrCommandType As String

    ''' <summary>The arguments after the mnemonic; Nothing when none came.</summary>
    Protected mstrArguments() As String
    ''' <summary>The connection the command came on.</summary>
    Friend mClientTask As ClientTask
    ''' <summary>True when the first argument names a path on the mobile device.</summary>
    Protected mDoingMobileDevice As Boolean

    Protected Sub New(ByVal strCommandType As String)
        mstrCommandType = strCommandType
    End Sub

    ''' <summary>The mnemonic.</summary>
    Public ReadOnly Property CommandType() As String
        Get
            Return mstrCommandType
        End Get
    End Property

    ''' <summary>
    ''' How the command talks to the server: A answers a status; B one data message; C data messages
    ''' ended by a data-end message; D a status, then takes the server's data, then a status.
    ''' </summary>
    Public Overridable ReadOnly Property CommandProcessorType() As CommandProcessor.Type
        Get
            Return CommandProcessor.Type.A
        End Get
    End Property

    ''' <summary>Does the command's work; an exception becomes the error status sent to the server.</summary>
    Public MustOverride Sub Execute()

    ''' <summary>The next message for the server (types B and C); Nothing when there is no more.</summary>
    Public Overridable Function GetNextMsg() As AgentMsg
        Return Nothing
    End Function

    ''' <summary>A data, data-end or status message from the server (type D).</summary>
    Public Overridable Sub PutNextMsg(ByVal msg As AgentMsg)
    End Sub

    ''' <summary>Called once the command has been processed; blnOK is False when processing broke off.</summary>
    Public Overridable Sub OnProcessingComplete(ByVal blnOK As Boolean)
    End Sub

    ''' <summary>
    ''' Throws CommandArgumentsException unless there are exactly intCount arguments (blnExact) or at
    ''' least intCount.
    ''' </summary>
    Protected Sub ValidateArgumentCount(ByVal intCount As Integer, ByVal blnExact As Boolean)
        Dim intGiven As Integer = 0
        If mstrArguments IsNot Nothing Then intGiven = mstrArguments.Length
        If intGiven = intCount OrElse (Not blnExact AndAlso intGiven > intCount) Then Return
        Throw New CommandArgumentsException(String.Format("{0}: {1}{2} argument(s) expected, {3} received.", _
            CommandType, If(blnExact, "", "at least "), intCount, intGiven), "Command.ValidateArgumentCount")
    End Sub

    ''' <summary>
    ''' The path the argument names: a device path without its token, a rooted path as it is, any other
    ''' name in the application folder.
    ''' </summary>
    Protected Function FileOrDirectoryNameToPathName(ByVal intIndex As Integer) As String
        If mstrArguments Is Nothing OrElse intIndex >= mstrArguments.Length Then
            Throw New CommandArgumentsException(CommandType & ": no file or folder name was given.", _
                                                "Command.FileOrDirectoryNameToPathName")
        End If
        Dim strName As String = mstrArguments(intIndex)
        If strName.StartsWith(MobileDevice.Token) Then Return strName.Substring(1)
        If Path.IsPathRooted(strName) Then Return strName
        Return Path.Combine(New AMSApplicationDirectory().Directory, strName)
    End Function

    ''' <summary>
    ''' Makes the command a command message's text names (mnemonic and arguments), ready to run on the
    ''' client task. Throws InvalidMnemonicException for an empty text or an unknown mnemonic.
    ''' </summary>
    Friend Shared Function Create(ByVal strCommandText As String, ByVal ct As ClientTask) As Command
        Dim strWords As List(Of String) = SplitArguments(strCommandText)
        If strWords.Count = 0 Then Throw New InvalidMnemonicException("Command.Create")
        Dim cmd As Command = CommandFactory.CreateCommand(strWords(0))
        cmd.mClientTask = ct
        If strWords.Count > 1 Then
            cmd.mstrArguments = strWords.GetRange(1, strWords.Count - 1).ToArray()
            cmd.mDoingMobileDevice = cmd.mstrArguments(0).StartsWith(MobileDevice.Token)
        End If
        Return cmd
    End Function

    ''' <summary>The words of the text: runs of characters between blanks, or the text between double quotes.</summary>
    Private Shared Function SplitArguments(ByVal strText As String) As List(Of String)
        Dim strWords As New List(Of String)
        Dim sbWord As New System.Text.StringBuilder
        Dim blnInQuotes As Boolean = False
        Dim blnInWord As Boolean = False
        For Each ch As Char In If(strText, String.Empty)
            If ch = """"c Then
                blnInQuotes = Not blnInQuotes
                blnInWord = True
            ElseIf Char.IsWhiteSpace(ch) AndAlso Not blnInQuotes Then
                If blnInWord Then strWords.Add(sbWord.ToString())
                sbWord.Length = 0
                blnInWord = False
            Else
                sbWord.Append(ch)
                blnInWord = True
            End If
        Next
        If blnInWord Then strWords.Add(sbWord.ToString())
        Return strWords
    End Function

End Class

''' <summary>Makes the command object for a mnemonic.</summary>
Friend NotInheritable Class CommandFactory

    Private Sub New()
    End Sub

    Public Shared Function CreateCommand(ByVal strMnemonic As String) As Command
        Select Case strMnemonic.ToUpperInvariant()
            Case "CONNECTTO" : Return New ConnectToCommand
            Case "HOSTNAME" : Return New HostnameCommand
            Case "VERSION" : Return New VersionCommand
            Case "DIR" : Return New DirectoryCommand
            Case "GETFILE" : Return New GetFileCommand
            Case "PUTFILE" : Return New PutFileCommand
            Case "PRINT" : Return New PrintCommand
            Case "PRINTEX" : Return New PrintExCommand
            Case "DELDIR" : Return New DeleteDirectoryCommand
            Case "DELFILE" : Return New DeleteFileCommand
            Case "MAKEDIR" : Return New MakeDirectoryCommand
            Case "OPENDB" : Return New OpenDBCommand
            Case "COMMITTRANS" : Return New CommitTransactionCommand
            Case "ROLLBACKTRANS" : Return New RollbackTransactionCommand
        End Select
        Throw New InvalidMnemonicException("CommandFactory.CreateCommand")
    End Function

End Class

' Supplies two base classes for commands that work with files. FileIOCommand reads the options
' that follow the file name argument, creates a temp-file collection when ZIPPED is given, and
' then gets the path in one of two ways. With a DIALOG option, ShowDialogThread loads a dialog
' type from an executable in the application directory, shows it on a worker thread and signals an
' event when done; without one, the path comes from argument 0. FileSystemInfoFormatCommand builds
' tab-separated lines in a StringBuilder array, one per entry, from either System.IO or OpenNETCF
' file information. Each line holds a type letter, name, date, time, size and a 20-character
' attribute field.
Imports System.IO
Imports System.CodeDom
Imports System.Threading
Imports Draderex.Utils

Friend MustInherit Class FileIOCommand
    Inherits Command

#Region " Declarations "

    ''' <summary>
    ''' The file name is always argument 0, so ProcessOptions starts reading options at index 1.
    ''' </summary>
    Protected Const FILENAME_ARGUMENT_INDEX As Integer = 0
    Protected Const FTO_STREAM As String = "STREAM"
    Protected Const FTO_CRLF As String = "CRLF"
    Protected Const ZO_ZIPPED As String = "ZIPPED"

    ''' <summary>
    ''' These mode keywords become FileMode values in ProcessOptions: NEW gives CreateNew, OVERWRITE
    ''' gives Truncate and APPEND gives Append.
    ''' </summary>
    Protected Const FMO_NEW As String = "NEW"
    Protected Const FMO_OVERWRITE As String = "OVERWRITE"
    Protected Const FMO_APPEND As String = "APPEND"

    ''' <summary>
    ''' Closed and released in Dispose.
    ''' </summary>
    Protected mFileStream As FileStream
    Protected mDialogOption As DialogOption = New DialogOption
    Protected mFileExtension As FileExtensionOption = New FileExtensionOption
    Protected mShowDialogThread As ShowDialogThread
    ''' <summary>
    ''' Defaults used when no option overrides them: STREAM file type, not zipped, and
    ''' FileMode.Create.
    ''' </summary>
    Protected mstrFileTypeOption As String = FTO_STREAM
    Protected mblnZipOption As Boolean = False
    Protected mFileModeOption As FileMode = FileMode.Create
    ''' <summary>
    ''' Created lazily by ExecuteCommon when ZIPPED is given. Both collections have their files
    ''' deleted in Dispose.
    ''' </summary>
    Protected mTempFileCollection As Compiler.TempFileCollection
    Protected mTempFileCollection2 As Compiler.TempFileCollection

#End Region

#Region " Constructors "

    Protected Sub New(ByVal strCommandType As String)
        MyBase.New(strCommandType)
    End Sub

#End Region

#Region " Dispose() "

    ''' <summary>
    ''' HasBeenDisposed makes repeat calls return at once. The Finally block runs the base Dispose
    ''' even if closing the stream or deleting temp files throws.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        If HasBeenDisposed Then Return

        Try
            If blnDisposing Then
                'If we have an open file, close it.
                If mFileStream IsNot Nothing Then
                    mFileStream.Close()
                    mFileStream = Nothing
                End If

                'If we have temp files in \Users, delete them.
                If mTempFileCollection IsNot Nothing Then
                    mTempFileCollection.Delete()
                    mTempFileCollection = Nothing
                End If
                If mTempFileCollection2 IsNot Nothing Then
                    mTempFileCollection2.Delete()
                    mTempFileCollection2 = Nothing
                End If
                If mShowDialogThread IsNot Nothing Then
                    mShowDialogThread.Dispose()
                    mShowDialogThread = Nothing
                End If

                mFileExtension.Dispose()
                mFileExtension = Nothing
                mDialogOption = Nothing
            End If
        Finally
            MyBase.Dispose(blnDisposing)
        End Try
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Resolves argument 0 to a path through the base class helper. ShowDialogThread passes it to
    ''' the dialog as the initial file name.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            Return Me.FileOrDirectoryNameToPathName(FILENAME_ARGUMENT_INDEX)
        End Get
    End Property

    ''' <summary>
    ''' Each subclass names the type that ShowDialogThread creates from the hosted dialog
    ''' executable.
    ''' </summary>
    Protected MustOverride Function GetHostedFileDlgTypeName() As String

    ''' <summary>
    ''' The path is returned through strPathName. The order of steps is: read options, reject
    ''' invalid combinations, prepare temp files, then resolve the path by dialog or by argument.
    ''' </summary>
    Protected Overloads Sub ExecuteCommon(ByRef strPathName As String)
        Dim strMsg As String
        Dim aex As AMSCoreTerminateThreadException
        Dim ex As Exception

        'Reads the options
        ProcessOptions()

        ' ZIPPED combined with CRLF is rejected before any temp files or dialog are set up.
        If mblnZipOption AndAlso mstrFileTypeOption.Equals(FTO_CRLF) Then _
            Throw New ZipCRLFException("FileIOCommand.ExecuteCommon")

        ' An error while creating the temp-file collection is shown and swallowed. Execution then
        ' continues with mTempFileCollection still Nothing.
        Try
            If mblnZipOption Then
                If mTempFileCollection Is Nothing Then
                    ' The temp files go in a Users folder beside the running executable.
                    mTempFileCollection = New Compiler.TempFileCollection( _
                        Path.GetDirectoryName(Application.ExecutablePath) & _
                        "\Users")
                    mTempFileCollection.KeepFiles = False
                End If
            End If
        Catch ex
            GarreFenDlg.ShowError("An exception occurred in Agent.ExecuteCommon.", ex)
            'Swallows this exception
        End Try

        If mDialogOption.Dialog Then
            Try
                ' Choosing the dialog resets the mode to Create, which discards any NEW, OVERWRITE
                ' or APPEND option read just before.
                mFileModeOption = FileMode.Create
                ' GetFileCommand gets "Open File" and every other subclass gets "Save File". This
                ' is only the default title; RunThread uses it when DIALOG: gave no title.
                If TypeOf Me Is GetFileCommand Then
                    strMsg = "Open File"
                Else
                    strMsg = "Save File"
                End If

                mShowDialogThread = New ShowDialogThread(strMsg, Me)

                ' The call blocks with no timeout until RunThread's Finally sets
                ' DialogThreadDoneEvent. That happens on success, cancel and error alike, so the
                ' wait always ends once the thread finishes. The return value of the wait is
                ' ignored.
                mShowDialogThread.StartThread("")
                If mShowDialogThread.WaitForEvent( _
                        mShowDialogThread.DialogThreadDoneEvent, System.Threading.Timeout.Infinite) = 1 Then
                    'Shouldn't time out.
                End If

                ' An exception captured on the worker thread, including the cancel exception
                ' RunThread throws, is rethrown here on the calling thread.
                If mShowDialogThread.RunThreadException IsNot Nothing Then
                    Throw mShowDialogThread.RunThreadException
                End If
                ' A second guard: an empty selection with no captured exception still counts as a
                ' cancel.
                If mShowDialogThread.FileNameSelected.Equals(String.Empty) Then _
                    Throw New DialogBoxCanceledException("FileIOCommand.Execute")
                strPathName = mShowDialogThread.FileNameSelected

            Catch aex
                ' Only AMSCoreTerminateThreadException is caught. The dialog thread is aborted and
                ' given up to 10000 ms to signal completion. Any error during this cleanup is
                ' shown and swallowed, so the original exception is always the one rethrown.
                Try
                    mShowDialogThread.Abort()
                    If mShowDialogThread.WaitForEvent( _
                            mShowDialogThread.DialogThreadDoneEvent, _
                            10000) = 1 Then
                        'Don't care.
                    End If

                Catch ex
                    GarreFenDlg.ShowError( _
                        "An exception occurred in Agent.ExecuteCommon's exception handler!")
                    'Swallows this exception
                End Try
                Throw aex
            End Try
        Else
            ' With no dialog option, the path comes straight from argument 0.
            strPathName = Me.FileOrDirectoryNameToPathName(FILENAME_ARGUMENT_INDEX)
        End If

    End Sub

    ''' <summary>
    ''' Each argument after the file name is matched against the keywords, and a later option
    ''' overwrites an earlier one of the same kind. For example, {"a.txt", "CRLF", "APPEND",
    ''' "EXT:txt;csv"} gives file type CRLF, FileMode.Append and extensions {"txt", "csv"}. Anything
    ''' that is neither a keyword nor an EXT: option goes to DialogOption, which throws unless it is
    ''' a DIALOG form.
    ''' </summary>
    Protected Sub ProcessOptions()
        Dim strDelims(0) As Char
        Dim intI As Integer
        Dim strOption As String

        strDelims(0) = ";"
        ' With only the file name present, the loop is skipped and the field defaults stay.
        If mstrArguments.Length - 1 >= 1 Then
            For intI = 1 To mstrArguments.Length - 1
                strOption = mstrArguments(intI)

                Select Case strOption
                    Case FTO_STREAM, FTO_CRLF
                        mstrFileTypeOption = strOption
                    Case ZO_ZIPPED
                        mblnZipOption = True
                    Case FMO_NEW, FMO_OVERWRITE, FMO_APPEND
                        ' File mode options are rejected for GetFileCommand and accepted only for
                        ' other commands.
                        If TypeOf Me Is GetFileCommand Then
                            Throw New InvalidCommandOptionException("Command.ProcessOptions")
                        Else
                            Select Case strOption
                                Case FMO_NEW
                                    mFileModeOption = FileMode.CreateNew
                                Case FMO_OVERWRITE
                                    mFileModeOption = FileMode.Truncate
                                Case FMO_APPEND
                                    mFileModeOption = FileMode.Append
                            End Select
                        End If
                    Case Else
                        If FileExtensionOption.ExtensionKeyword(strOption) Then
                            mFileExtension.Value() = strOption
                        Else
                            mDialogOption.Value() = strOption
                        End If
                End Select
            Next intI
        End If
    End Sub

    ''' <summary>
    ''' Does nothing here; the shared work is in ExecuteCommon.
    ''' </summary>
    Public Overrides Sub Execute()
        'Do nothing.
    End Sub

#End Region

#Region " Nested Classes "

    ''' <summary>
    ''' Holds whether a dialog was requested and its optional title, parsed from a DIALOG or
    ''' DIALOG:title argument.
    ''' </summary>
    Protected Class DialogOption
        Private Const DO_DIALOG As String = "DIALOG"
        Private Const DO_DIALOG_WITH_TITLE As String = "DIALOG:"

        Private mblnDialog As Boolean
        Private mstrTitle As String = String.Empty

        Public Sub New()
            mblnDialog = False
        End Sub

        Public WriteOnly Property Value() As String
            Set(ByVal Value As String)
                ' The title is everything after the seven-character "DIALOG:" keyword; for
                ' example, "DIALOG:Pick a file" gives the title "Pick a file".
                If Value.IndexOf(DO_DIALOG_WITH_TITLE) >= 0 Then
                    mblnDialog = True
                    mstrTitle = Value.Substring(DO_DIALOG_WITH_TITLE.Length)
                ElseIf (Value.IndexOf(DO_DIALOG) >= 0) _
                        And (Value.Length = DO_DIALOG.Length) Then
                    mblnDialog = True
                Else
                    Throw New InvalidCommandOptionException("FileIOCommand.Value", Value)
                End If
            End Set
        End Property

        Public ReadOnly Property Dialog() As Boolean
            Get
                Return mblnDialog
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return mstrTitle
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Parses and stores the list of extensions from an EXT: option. The list is passed to the
    ''' dialog in RunThread.
    ''' </summary>
    Protected Class FileExtensionOption
        Inherits Disposable
        Private Const FEO_EXT As String = "EXT:"
        Private Const WILDCARD_FILE_TYPE As String = "***"

        Private mstrFileExtensions() As String

        Public Shared Function ExtensionKeyword(ByVal strOption As String) As Boolean
            ' Returns True only when "EXT:" starts at position 0, so an option containing it
            ' elsewhere is not treated as an extension list.
            If strOption.IndexOf(FEO_EXT) = 0 Then
                Return True
            Else
                Return False
            End If
        End Function


        Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
            If HasBeenDisposed Then Return

            Try
                If blnDisposing Then
                    If mstrFileExtensions IsNot Nothing Then
                        Array.Clear(mstrFileExtensions, 0, mstrFileExtensions.Length)
                        mstrFileExtensions = Nothing
                    End If

                End If
            Finally
                MyBase.Dispose(blnDisposing)
            End Try
        End Sub

        Public ReadOnly Property FileExtensions() As String()
            Get
                Return mstrFileExtensions
            End Get
        End Property

        ''' <summary>
        ''' Checks the prefix first, then parses. Each valid assignment replaces the previous
        ''' extension list.
        ''' </summary>
        Public WriteOnly Property Value() As String
            Set(ByVal Value As String)
                'EXT:(file extensions)
                If ExtensionKeyword(Value) Then
                    ParseExtensions(Value)
                Else
                    Throw New InvalidCommandOptionException("FileIOCommand.Value", Value)
                End If
            End Set
        End Property

        Private Sub ParseExtensions(ByVal strOption As String)
            Dim strDelims() As Char
            Dim intI As Integer
            Dim intJ As Integer

            If strOption.IndexOf(FEO_EXT) = 0 Then
                strDelims = ";".ToCharArray
                ' Substring(4) skips "EXT:", and the rest is split on semicolons. For example,
                ' "EXT:txt;doc" gives {"txt", "doc"}.
                mstrFileExtensions = strOption.Substring(4).Split(strDelims(0))

                If mstrFileExtensions.Length = 0 Then _
                    Throw New InvalidCommandOptionException( _
                        "FileExtensionOption.ParseExtensions", strOption)

                For intI = 0 To mstrFileExtensions.Length - 1
                    'Not 3 letters.  Checks for the wildcard chars.
                    If mstrFileExtensions(intI).Length <> 3 Then
                        If Not mstrFileExtensions(intI).StartsWith(WILDCARD_FILE_TYPE, _
                                StringComparison.Ordinal) Then
                            Throw New InvalidCommandOptionException( _
                                "FileExtensionOption.ParseExtensions", strOption)
                        End If
                    Else
                        'File extension is 3 letters.  Insures 3 letters.
                        For intJ = 0 To 2
                            If Not Char.IsLetter(mstrFileExtensions(intI), intJ) Then
                                Throw New InvalidCommandOptionException( _
                                    "FileExtensionOption.ParseExtensions", strOption)
                            End If
                        Next intJ
                    End If
                Next intI

            Else
                Throw New InvalidCommandOptionException( _
                    "FileExtensionOption.ParseExtensions", strOption)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Runs the hosted file dialog on its own AMSThread. The caller waits on DialogThreadDoneEvent,
    ''' then reads FileNameSelected and RunThreadException.
    ''' </summary>
    Protected Class ShowDialogThread
        Inherits AMSThread

        Private mstrDefaultTitle As String
        Private mFileIOCommand As FileIOCommand
        Private mstrFileNameSelected As String = String.Empty
        ''' <summary>
        ''' Starts unsignaled, and RunThread sets it exactly once in its Finally block. Being
        ''' auto-reset, it releases a single wait and then clears.
        ''' </summary>
        Private mDialogThreadDoneEvent As AutoResetEvent = _
            New AutoResetEvent(False)
        Private mRunThreadException As Exception

        Public Sub New(ByVal strDefaultTitle As String, ByVal cmd As FileIOCommand)
            MyBase.New()

            mstrDefaultTitle = strDefaultTitle
            mFileIOCommand = cmd
        End Sub

        Public ReadOnly Property DialogThreadDoneEvent() As AutoResetEvent
            Get
                Return mDialogThreadDoneEvent
            End Get
        End Property

        Public ReadOnly Property RunThreadException() As Exception
            Get
                Return mRunThreadException
            End Get
        End Property

        Public ReadOnly Property FileNameSelected() As String
            Get
                Return mstrFileNameSelected
            End Get
        End Property

        ''' <summary>
        ''' Aborts the underlying thread held by the AMSThread base. It is used only from
        ''' ExecuteCommon's termination handler.
        ''' </summary>
        Public Sub Abort()
            mThread.Abort()
        End Sub

        ''' <summary>
        ''' First checks that the executable exists in the application directory, then creates the
        ''' subclass's named type from it. The dialog is driven late-bound through Object, setting
        ''' Title, FileName and optionally Extensions before ShowDialog. Only DialogResult.OK
        ''' produces a file name; any other result throws, so cancellation reaches the caller
        ''' through RunThreadException.
        ''' </summary>
        Protected Overrides Sub RunThread()
            Const S_AMSAGENT_HOSTEDFILEDLG_EXE As String = _
                "\GalnoDex.exe"
            Dim dr As DialogResult
            Dim ai As AMSApplicationDirectory
            Dim strDllPathName As String
            Dim obj As Object

            Try
                ai = New AMSApplicationDirectory
                strDllPathName = ai.Directory + S_AMSAGENT_HOSTEDFILEDLG_EXE

                If Not File.Exists(strDllPathName) Then _
                    Throw New AgentCoreException( _
                        "Couldn't find required AMS Agent file: " + strDllPathName + ".", _
                        "ShowDialogThread.RunThread")
                obj = AppDomain.CurrentDomain.CreateInstanceFromAndUnwrap( _
                    ai.Directory + S_AMSAGENT_HOSTEDFILEDLG_EXE, _
                    mFileIOCommand.GetHostedFileDlgTypeName())
                ' The title from the DIALOG: option wins. The default "Open File" or "Save File"
                ' is used only when that title is empty.
                If mFileIOCommand.mDialogOption.Title.Equals(String.Empty) Then
                    obj.Title() = mstrDefaultTitle
                Else
                    obj.Title() = mFileIOCommand.mDialogOption.Title
                End If
                obj.FileName() = mFileIOCommand.FileName
                ' Extensions are passed only when an EXT: option was given; otherwise the dialog
                ' keeps its own default.
                If mFileIOCommand.mFileExtension.FileExtensions IsNot Nothing Then _
                    obj.Extensions() = mFileIOCommand.mFileExtension.FileExtensions
                dr = obj.ShowDialog()

                If dr = DialogResult.OK Then
                    mstrFileNameSelected = obj.FileName
                Else
                    mstrFileNameSelected = String.Empty
                    'Throwing dialog box cancel here.
                    Throw New AMSCoreException( _
                        "User Cancelled:The dialog box was cancelled.  " + _
                        "No file was selected.", _
                        "ShowDialogThread.RunThread")
                End If

            Catch aex As Threading.ThreadAbortException
                ' The abort is stored like any other error. The runtime re-raises
                ' ThreadAbortException after this block, but the Finally below still signals the
                ' event first.
                mRunThreadException = aex

            Catch ex As Exception
                mRunThreadException = ex

            Finally
                mDialogThreadDoneEvent.Set()
            End Try
        End Sub
    End Class

#End Region

End Class


''' <summary>
''' Subclasses fill msbFormatted with one line per file-system entry by calling the Add methods in
''' field order. Each element at intIndex must already hold a StringBuilder before an Add method is
''' called on it.
''' </summary>
Friend MustInherit Class FileSystemInfoFormatCommand
    Inherits Command

#Region " Declarations "

    Protected msbFormatted() As System.Text.StringBuilder

#End Region

#Region " Constructors "

    Public Sub New(ByVal strCommandType As String)
        MyBase.New(strCommandType)
    End Sub

#End Region

#Region " Dispose "

    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        If Not (HasBeenDisposed) Then
            Try
                If blnDisposing Then
                    If msbFormatted IsNot Nothing Then
                        Array.Clear(msbFormatted, 0, msbFormatted.Length)
                        msbFormatted = Nothing
                    End If
                End If
            Finally
                MyBase.Dispose(blnDisposing)
            End Try
        End If
    End Sub

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Appends the type letter, a tab and the name. FileInfo gives "F" and anything else gives "D",
    ''' so a file named a.txt becomes "F&lt;tab&gt;a.txt".
    ''' </summary>
    Protected Sub AddFormattedName(ByVal fsi As System.IO.FileSystemInfo, _
            ByVal intIndex As Integer)
        If TypeOf fsi Is System.IO.FileInfo Then
            Me.msbFormatted(intIndex).Append("F")
        Else
            Me.msbFormatted(intIndex).Append("D")
        End If

        Me.msbFormatted(intIndex).Append(ControlChars.Tab)
        Me.msbFormatted(intIndex).Append(fsi.Name)
    End Sub

    ''' <summary>
    ''' Accepts OpenNETCF file information as well as System.IO entries.
    ''' </summary>
    Protected Sub AddFormattedName(ByVal fi As OpenNETCF.Desktop.Communication.FileInformation, _
            ByVal intIndex As Integer)
        'All folders were filtered out of the list, hence the "F".
        Me.msbFormatted(intIndex).Append("F")

        Me.msbFormatted(intIndex).Append(ControlChars.Tab)
        Me.msbFormatted(intIndex).Append(fi.FileName)
    End Sub

    ''' <summary>
    ''' Puts a tab between the name and the date. AddFormattedDateTime adds no leading tab, so it is
    ''' meant to start a line.
    ''' </summary>
    Protected Sub AddFormattedNameDateTime(ByVal fsi As System.IO.FileSystemInfo, _
            ByVal intIndex As Integer)
        Dim dt As Date

        AddFormattedName(fsi, intIndex)
        Me.msbFormatted(intIndex).Append(ControlChars.Tab)
        dt = fsi.LastWriteTime
        FormatLocalDateTime(dt, Me.msbFormatted(intIndex))
    End Sub

    Protected Sub AddFormattedDateTime(ByVal fsi As System.IO.FileSystemInfo, _
            ByVal intIndex As Integer)
        FormatLocalDateTime(fsi.LastWriteTime, Me.msbFormatted(intIndex))
    End Sub

    Protected Sub AddFormattedDateTime(ByVal fi As OpenNETCF.Desktop.Communication.FileInformation, _
            ByVal intindex As Integer)
        FormatLocalDateTime(fi.LastWriteTime, Me.msbFormatted(intindex))
    End Sub

    ''' <devdoc>
    ''' Formats the local date/time passed in into MMddyy HHmmss mainframe style.
    ''' </devdoc>
    Private Sub FormatLocalDateTime(ByVal dt As Date, ByVal sb As System.Text.StringBuilder)
        With sb
            .Append(dt.ToString("MMddyy"))
            .Append(ControlChars.Tab)
            .Append(dt.ToString("HHmmss"))
        End With
    End Sub

    Protected Sub AddFormattedNameDateTimeSize(ByVal fsi As System.IO.FileSystemInfo, _
            ByVal intIndex As Integer)
        ' Produces name, date, time and size, all tab-separated.
        AddFormattedNameDateTime(fsi, intIndex)
        AddFormattedSize(fsi, intIndex)
    End Sub

    Protected Sub AddFormattedDateTimeSize(ByVal fsi As System.IO.FileSystemInfo, _
            ByVal intIndex As Integer)
        AddFormattedDateTime(fsi, intIndex)
        AddFormattedSize(fsi, intIndex)
    End Sub

    Protected Sub AddFormattedDateTimeSize(ByVal fi As OpenNETCF.Desktop.Communication.FileInformation, _
            ByVal intindex As Integer)
        AddFormattedDateTime(fi, intindex)
        AddFormattedSize(fi, intindex)
    End Sub

    ''' <summary>
    ''' Appends a tab, then the byte length for a FileInfo. Directories and other entries always
    ''' report "0".
    ''' </summary>
    Private Sub AddFormattedSize(ByVal fsi As System.IO.FileSystemInfo, _
            ByVal intIndex As Integer)
        With fsi
            Me.msbFormatted(intIndex).Append(ControlChars.Tab)
            If TypeOf fsi Is System.IO.FileInfo Then
                Me.msbFormatted(intIndex).Append(CStr(CType(fsi, System.IO.FileInfo).Length))
            Else
                Me.msbFormatted(intIndex).Append(CStr(0))
            End If
        End With
    End Sub

    ''' <summary>
    ''' The OpenNETCF FileSize is appended as is, after a tab.
    ''' </summary>
    Private Sub AddFormattedSize(ByVal fi As OpenNETCF.Desktop.Communication.FileInformation, _
            ByVal intIndex As Integer)
        With fi
            Me.msbFormatted(intIndex).Append(ControlChars.Tab)
            Me.msbFormatted(intIndex).Append(fi.FileSize)
        End With
    End Sub

    ''' <summary>
    ''' Appends a tab and a 20-character field. Every position starts as the same filler byte and is
    ''' then overwritten at fixed positions according to the attribute flags. When Normal is set,
    ''' only position 6 changes and all other flags are skipped. Otherwise positions 0 to 5 and 7 to
    ''' 13 each follow one flag, and positions 14 to 19 always keep the filler. Position 7 changes
    ''' when NotContentIndexed is absent, unlike the others, which change when their flag is
    ''' present. The bytes are turned into text with ASCII encoding.
    ''' </summary>
    Protected Sub AddFormattedAttributes(ByVal fsi As System.IO.FileSystemInfo, _
            ByVal intIndex As Integer)
        Dim bytAttributes() As Byte
        Dim intI As Integer
        Dim fa As System.IO.FileAttributes

        ReDim bytAttributes(19)
        For intI = 0 To bytAttributes.Length - 1
            bytAttributes(intI) = &H2E
        Next intI

        Me.msbFormatted(intIndex).Append(ControlChars.Tab)
        fa = fsi.Attributes
        If (fa And System.IO.FileAttributes.Normal) = _
                System.IO.FileAttributes.Normal Then
            bytAttributes(6) = &H4E
        Else
            If (fa And System.IO.FileAttributes.Archive) = _
                    System.IO.FileAttributes.Archive Then
                bytAttributes(0) = &H41
            End If
            If (fa And System.IO.FileAttributes.Compressed) = _
                    System.IO.FileAttributes.Compressed Then
                bytAttributes(1) = &H43
            End If
            If (fa And System.IO.FileAttributes.Device) = _
                    System.IO.FileAttributes.Device Then
                bytAttributes(2) = &H56
            End If
            If (fa And System.IO.FileAttributes.Directory) = _
                    System.IO.FileAttributes.Directory Then
                bytAttributes(3) = &H44
            End If
            If (fa And System.IO.FileAttributes.Encrypted) = _
                    System.IO.FileAttributes.Encrypted Then
                bytAttributes(4) = &H45
            End If
            If (fa And System.IO.FileAttributes.Hidden) = _
                    System.IO.FileAttributes.Hidden Then
                bytAttributes(5) = &H48
            End If
            If (fa And System.IO.FileAttributes.NotContentIndexed) <> _
                    System.IO.FileAttributes.NotContentIndexed Then
                bytAttributes(7) = &H49
            End If

            If (fa And System.IO.FileAttributes.Offline) = _
                    System.IO.FileAttributes.Offline Then
                bytAttributes(8) = &H4F
            End If
            If (fa And System.IO.FileAttributes.ReadOnly) = _
                    System.IO.FileAttributes.ReadOnly Then
                bytAttributes(9) = &H52
            End If
            If (fa And System.IO.FileAttributes.ReparsePoint) = _
                    System.IO.FileAttributes.ReparsePoint Then
                bytAttributes(10) = &H50
            End If
            If (fa And System.IO.FileAttributes.SparseFile) = _
                    System.IO.FileAttributes.SparseFile Then
                bytAttributes(11) = &H58
            End If
            If (fa And System.IO.FileAttributes.System) = _
                    System.IO.FileAttributes.System Then
                bytAttributes(12) = &H53
            End If
            If (fa And System.IO.FileAttributes.Temporary) = _
                    System.IO.FileAttributes.Temporary Then
                bytAttributes(13) = &H54
            End If
        End If

        Me.msbFormatted(intIndex).Append(System.Text.Encoding.ASCII.GetString(bytAttributes))
    End Sub

    ''' <summary>
    ''' Builds the same 20-position layout as the System.IO overload, using the integer OpenNETCF
    ''' attribute flags instead.
    ''' </summary>
    Protected Sub AddFormattedAttributes(ByVal fi As OpenNETCF.Desktop.Communication.FileInformation, _
            ByVal intIndex As Integer)
        Dim bytAttributes() As Byte
        Dim intI As Integer
        Dim fa As Integer

        ReDim bytAttributes(19)
        For intI = 0 To bytAttributes.Length - 1
            bytAttributes(intI) = &H2E
        Next intI

        Me.msbFormatted(intIndex).Append(ControlChars.Tab)
        fa = fi.FileAttributes
        If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Normal) = _
                OpenNETCF.Desktop.Communication.FileAttributes.Normal Then
            bytAttributes(6) = &H4E
        Else
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Archive) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.Archive Then
                bytAttributes(0) = &H41
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Compressed) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.Compressed Then
                bytAttributes(1) = &H43
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Device) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.Device Then
                bytAttributes(2) = &H56
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Directory) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.Directory Then
                bytAttributes(3) = &H44
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Encrypted) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.Encrypted Then
                bytAttributes(4) = &H45
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Hidden) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.Hidden Then
                bytAttributes(5) = &H48
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.NotContentIndexed) <> _
                    OpenNETCF.Desktop.Communication.FileAttributes.NotContentIndexed Then
                bytAttributes(7) = &H49
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Offline) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.Offline Then
                bytAttributes(8) = &H4F
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.ReadOnly) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.ReadOnly Then
                bytAttributes(9) = &H52
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.ReparsePoint) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.ReparsePoint Then
                bytAttributes(10) = &H50
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.SparseFile) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.SparseFile Then
                bytAttributes(11) = &H58
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.System) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.System Then
                bytAttributes(12) = &H53
            End If
            If (fa And OpenNETCF.Desktop.Communication.FileAttributes.Temporary) = _
                    OpenNETCF.Desktop.Communication.FileAttributes.Temporary Then
                bytAttributes(13) = &H54
            End If
        End If

        Me.msbFormatted(intIndex).Append(System.Text.Encoding.ASCII.GetString(bytAttributes))
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Does nothing at this level.
    ''' </summary>
    Public Overrides Sub Execute()
        'Do nothing.
    End Sub

#End Region

End Class

''' <summary>Maximum number of connection attempts has been reached.</summary>
Friend Class MaxConnectionAttemptsException : Inherits AgentCoreException
    ''' <summary>
    ''' Supplies the fixed message text and hands the caller's source string on to the
    ''' AgentCoreException constructor, with no inner exception attached.
    ''' </summary>
    Public Sub New(ByVal strSource As String)
        MyBase.New("The maximum number of connection attempts has been reached.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        ' Same fixed message as the one-argument form, but exInner is passed along so the failure
        ' from the last attempt stays chained to this exception.
        MyBase.New("The maximum number of connection attempts has been reached.", _
                   strSource, exInner)
    End Sub
End Class

''' <summary>Failed to create/open a file.</summary>
Friend Class FileCreateException : Inherits AgentCoreException
    ''' <summary>
    ''' The message covers both creating a file and opening it for reading and writing, so this type
    ''' fits a failed open-or-create call as well as a plain create.
    ''' </summary>
    Public Sub New(ByVal strSource As String)
        MyBase.New("Failed to create/open for read/write a file.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        ' Chains the underlying error, such as the I/O exception raised while creating the file,
        ' behind the fixed message.
        MyBase.New("Failed to create/open for read/write a file.", strSource, _
                    exInner)
    End Sub
End Class

''' <summary>Failed to open a file.</summary>
Friend Class FileOpenException : Inherits AgentCoreException
    ''' <summary>
    ''' This type derives straight from AgentCoreException, as do FileCreateException and
    ''' FileIOException, so a Catch for one of these three does not receive the others.
    ''' </summary>
    Public Sub New(ByVal strSource As String)
        MyBase.New("Failed to open a file.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Failed to open a file.", strSource, exInner)
    End Sub
End Class

''' <summary>Failed to read from/write to a file.</summary>
Friend Class FileIOException : Inherits AgentCoreException
    ''' <summary>
    ''' Meant for failures after a file is open; opening problems have FileOpenException and
    ''' FileCreateException.
    ''' </summary>
    Public Sub New(ByVal strSource As String)
        MyBase.New("Failed to read/write from/to a file.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        ' Keeps the lower-level read or write exception as the inner exception under the shared
        ' fixed text.
        MyBase.New("Failed to read/write from/to a file.", strSource, exInner)
    End Sub
End Class

''' <summary>Failed to read from or write to the registry.</summary>
Friend Class RegistryException : Inherits AgentCoreException
    ''' <summary>
    ''' One type serves both registry reads and writes; the source string is the only part the
    ''' caller sets.
    ''' </summary>
    Public Sub New(ByVal strSource As String)
        MyBase.New("Failed to read/write from/to the registry.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Failed to read/write from/to the registry.", strSource, exInner)
    End Sub
End Class

''' <summary>Database exception.</summary>
Friend Class DatabaseException : Inherits AgentCoreException
    ''' <summary>
    ''' Here the caller chooses the whole message. The subclasses below fix their own text and reach
    ''' the base through this overload or the three-argument one.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal strSource As String)
        MyBase.New(strMessage, strSource)
    End Sub

    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strMessage As String, ByVal strSource As String, _
                   ByVal exInner As Exception)
        ' Message, source and inner exception all come from the caller; subclasses with a fixed
        ' message use this form for their inner-exception constructors.
        MyBase.New(strMessage, strSource, exInner)
    End Sub

    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        ' Chosen when the second argument is an Exception rather than a String. For example,
        ' New("Open", ex) gives the message "Database error." with source "Open", while New("Bad
        ' path", "Open") goes to the message-first overload above.
        MyBase.New("Database error.", strSource, exInner)
    End Sub
End Class

''' <summary>Invalid database pathname.</summary>
Friend Class InvalidDBPathNameException : Inherits DatabaseException
    Public Sub New(ByVal strSource As String)
        ' Because this class inherits DatabaseException, a Catch for DatabaseException also
        ' receives it. The same holds for the other database types below.
        MyBase.New("Invalid database pathname.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Invalid database pathname.", strSource, exInner)
    End Sub
End Class

''' <summary>The database is already open.</summary>
Friend Class DatabaseAlreadyOpenException : Inherits DatabaseException
    Public Sub New(ByVal strSource As String)
        ' Fixed text goes through DatabaseException's (message, source) overload, not the generic
        ' "Database error." one.
        MyBase.New("The database is already open.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("The database is already open.", strSource, exInner)
    End Sub
End Class

''' <summary>No records from query.</summary>
Friend Class DatabaseNoRecordsAvailableException : Inherits DatabaseException
    Public Sub New(ByVal strSource As String)
        ' Signals that a query returned nothing, as opposed to a query that failed outright.
        MyBase.New("No records available from database query.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("No records available from database query.", strSource, exInner)
    End Sub
End Class

''' <summary>A transaction has already started.</summary>
Friend Class DatabaseTransactionAlreadyStartedException : Inherits DatabaseException
    Public Sub New(ByVal strSource As String)
        ' Fixed text for starting a transaction while one is already under way.
        MyBase.New("A database transaction has already started.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("A database transaction has already started.", strSource, exInner)
    End Sub
End Class

''' <summary>Database is not open.</summary>
Friend Class DatabaseNotOpenException : Inherits DatabaseException
    Public Sub New(ByVal strSource As String)
        ' The fixed text speaks of closing, so the message reads the same whichever caller raises
        ' it.
        MyBase.New("A database which is not open can't be closed.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("A database which is not open can't be closed.", strSource, _
                   exInner)
    End Sub
End Class

''' <summary>Invalid message type.</summary>
Friend Class MsgTypeException : Inherits AgentCoreException
    Public Sub New(ByVal strSource As String)
        ' Derives from AgentCoreException, not DatabaseException, so database handlers do not
        ' catch it.
        MyBase.New("Invalid message type.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Invalid message type", strSource, exInner)
    End Sub
End Class

''' <summary>Invalid command type.</summary>
Friend Class CommandTypeException : Inherits AgentCoreException
    Public Sub New(ByVal strSource As String)
        ' Fixed text only; the caller's source string is the sole detail carried.
        MyBase.New("Invalid command type.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Invalid command type.", strSource, exInner)
    End Sub
End Class

''' <summary>Invalid mnemonic.</summary>
Friend Class InvalidMnemonicException : Inherits AgentCoreException
    Public Sub New(ByVal strSource As String)
        ' No field holds the rejected mnemonic, so the source string is the only context attached.
        MyBase.New("Invalid mnemonic.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Invalid mnemonic.", strSource, exInner)
    End Sub
End Class

''' <summary>Invalid command arguments.</summary>
Friend Class CommandArgumentsException : Inherits AgentCoreException
    ''' <summary>
    ''' Unlike most types here, the caller writes the message, and it comes first, ahead of the
    ''' source.
    ''' </summary>
    Public Sub New(ByVal strError As String, ByVal strSource As String)
        MyBase.New(strError, strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strError As String, ByVal strSource As String, _
                    ByVal exInner As Exception)
        ' Same message-first order, with the inner exception last.
        MyBase.New(strError, strSource, exInner)
    End Sub
End Class

''' <summary>Invalid command option.</summary>
Friend Class InvalidCommandOptionException : Inherits AgentCoreException
    Public Sub New(ByVal strSource As String)
        ' Generic form used when the bad option text is not given.
        MyBase.New("Invalid command option.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Invalid command option.", strSource, exInner)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal strOption As String)
        ' The second string is the offending option and is appended after a colon and a space, so
        ' strOption "-q" gives "Invalid command option: -q". The source comes first here, the
        ' reverse of CommandArgumentsException.
        MyBase.New("Invalid command option: " & strOption, strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception, _
                   ByVal strOption As String)
        ' The inner exception sits second and the option third, so the option is appended to the
        ' message just as in the two-string overload.
        MyBase.New("Invalid command option: " & strOption, strSource, exInner)
    End Sub
End Class

''' <summary>Bad server status received.</summary>
Friend Class BadServerStatusException : Inherits AgentCoreException
    Public Sub New(ByVal strSource As String)
        ' Fixed text; any detail about the status value has to travel in the inner exception or
        ' the source.
        MyBase.New("Bad status received from server.", strSource)
    End Sub
    ' ---------------------------------------------------------------------------

    Public Sub New(ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New("Bad status received from server.", strSource, exInner)
    End Sub
End Class

''' <summary>Dialog box was canceled.  No file selected.</summary>
Friend Class DialogBoxCanceledException : Inherits AgentCoreException
    Public Sub New(ByVal strSource As String)
        ' Only constructor of this type, so it can never wrap an inner exception.
        MyBase.New("Dialog box was canceled.  No file selected.", strSource)
    End Sub
End Class

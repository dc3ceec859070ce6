''' <summary>
''' Exposes a native routine, AddAccessRights, imported from the AMSFileSecurity library, plus
''' Windows access-right, share-mode and ACE inheritance flag constants. Callers pass a file path,
''' an account name and an Integer mask built by Or-ing these constants, and get back a Boolean.
''' Composite masks are computed at compile time: FILE_GENERIC_READ is &amp;H20000 Or &amp;H1 Or
''' &amp;H80 Or &amp;H8 Or &amp;H100000, giving &amp;H120089, and FILE_ALL_ACCESS is &amp;HF0000 Or
''' &amp;H100000 Or &amp;H1FF, giving &amp;H1F01FF. Several names share one bit, such as
''' FILE_READ_DATA and FILE_LIST_DIRECTORY, so a bit's meaning depends on whether the target is a
''' file or a directory.
''' </summary>
Module FileSecurity
    Public Declare Function AddAccessRights Lib "AMSFileSecurity" (ByVal strFileName As String, ByVal strAccountName As String, ByVal dwAccessMask As Integer) As Boolean

    ' Windows defined masks
    ' Standard Access Rights
    Public Const DELETE = &H10000
    Public Const READ_CONTROL = &H20000
    Public Const WRITE_DAC = &H40000
    Public Const WRITE_OWNER = &H80000
    Public Const SYNCHRONIZE = &H100000

    Public Const STANDARD_RIGHTS_REQUIRED = &HF0000

    Public Const STANDARD_RIGHTS_READ = &H20000
    Public Const STANDARD_RIGHTS_WRITE = &H20000
    Public Const STANDARD_RIGHTS_EXECUTE = &H20000

    Public Const STANDARD_RIGHTS_ALL = &H1F0000
    Public Const SPECIFIC_RIGHTS_ALL = &HFFFF

    Public Const ACCESS_SYSTEM_SECURITY = &H1000000
    Public Const MAXIMUM_ALLOWED = &H2000000

    'Generic Access Rights
    Public Const GENERIC_READ = &H80000000
    Public Const GENERIC_WRITE = &H40000000
    Public Const GENERIC_EXECUTE = &H20000000
    Public Const GENERIC_ALL = &H10000000

    ' Directory Specific Rights
    Public Const FILE_READ_DATA = (&H1)                          ' file & pipe

    Public Const FILE_LIST_DIRECTORY = (&H1)                       'directory

    Public Const FILE_WRITE_DATA = (&H2)                          'file & pipe

    Public Const FILE_ADD_FILE = (&H2)                        'directory

    Public Const FILE_APPEND_DATA = (&H4)                          'file
    Public Const FILE_ADD_SUBDIRECTORY = (&H4)                        'directory

    Public Const FILE_CREATE_PIPE_INSTANCE = (&H4)                          'named pipe


    Public Const FILE_READ_EA = (&H8)                          'file & directory

    Public Const FILE_WRITE_EA = (&H10)                         'file & directory

    Public Const FILE_EXECUTE = (&H20)                         'file
    Public Const FILE_TRAVERSE = (&H20)                         'directory

    Public Const FILE_DELETE_CHILD = (&H40)                         'directory

    Public Const FILE_READ_ATTRIBUTES = (&H80)                         'all

    Public Const FILE_WRITE_ATTRIBUTES = (&H100)                         'all


    Public Const FILE_ALL_ACCESS = (STANDARD_RIGHTS_REQUIRED Or SYNCHRONIZE Or &H1FF)


    Public Const FILE_GENERIC_READ = (STANDARD_RIGHTS_READ Or FILE_READ_DATA Or FILE_READ_ATTRIBUTES Or FILE_READ_EA Or SYNCHRONIZE)

    Public Const FILE_GENERIC_WRITE = (STANDARD_RIGHTS_WRITE Or FILE_WRITE_DATA Or FILE_WRITE_ATTRIBUTES Or FILE_WRITE_EA Or FILE_APPEND_DATA Or SYNCHRONIZE)

    Public Const FILE_GENERIC_EXECUTE = (STANDARD_RIGHTS_EXECUTE Or FILE_READ_ATTRIBUTES Or FILE_EXECUTE Or SYNCHRONIZE)

    ' Common constants
    Public Const FILE_SHARE_READ = &H1
    Public Const FILE_SHARE_WRITE = &H2
    Public Const FILE_SHARE_DELETE = &H4

    ' File Flags for ACE's
    Public Const OBJECT_INHERIT_ACE = &H1
    Public Const CONTAINER_INHERIT_ACE = &H2
    Public Const NO_PROPAGATE_INHERIT_ACE = &H4
    Public Const INHERIT_ONLY_ACE = &H8
    Public Const INHERITED_ACE = &H10

End Module

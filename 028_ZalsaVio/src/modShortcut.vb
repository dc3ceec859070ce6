''' <summary>
''' Declares Windows shell entry points from Shell32 and kernel32, along with the constants, folder
''' ids and structures that their arguments use. Within this module they are only declarations;
''' nothing here calls them.
''' </summary>
Module modShortcut

    Private Const MAX_PATH = 260
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Private Declare Function SHGetSpecialFolderLocation Lib "Shell32.dll" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByVal pidl As ITEMIDLIST) As Integer
    ''' <summary>
    ''' Binds the same SHGetSpecialFolderLocation export, but takes ppidl ByRef as Integer, so the
    ''' call writes the item ID list pointer back into that variable.
    ''' </summary>
    Private Declare Function SHGetSpecialFolderLocationD Lib "Shell32.dll" Alias "SHGetSpecialFolderLocation" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByRef ppidl As Integer) As Integer
    Private Declare Function SHAddToRecentDocs Lib "Shell32.dll" (ByVal dwflags As Integer, ByVal dwdata As String) As Integer
    ''' <summary>
    ''' The "A" alias selects the ANSI export, so String fields and arguments are marshalled as ANSI
    ''' text; SHGetPathFromIDList below does the same.
    ''' </summary>
    Private Declare Function SHFileOperation Lib "Shell32.dll" Alias "SHFileOperationA" (ByVal lpFileOp As SHFILEOPSTRUCT) As Integer
    Private Declare Function SHChangeNotify Lib "Shell32.dll" (ByVal wEventID As Integer, ByVal uFlags As Integer, ByVal dwItem1 As Integer, ByVal dwItem2 As Integer) As Integer
    Private Declare Function SHGetPathFromIDList Lib "Shell32.dll" Alias "SHGetPathFromIDListA" (ByVal pidl As Integer, ByVal pszPath As String) As Integer
    Private Const FO_MOVE As Integer = &H1
    Private Const FO_RENAME As Integer = &H4
    ''' <summary>
    ''' FOF_SILENT shares the value &amp;H4 with FO_RENAME without conflict, because operation codes
    ''' go in wFunc and option flags go in fFlags.
    ''' </summary>
    Private Const FOF_SILENT As Integer = &H4
    Private Const FOF_NOCONFIRMATION As Integer = &H10
    Private Const FOF_RENAMEONCOLLISION As Integer = &H8
    Private Const SHARD_PATH As Integer = &H2
    Private Const SHCNF_IDLIST As Integer = &H0
    Private Const SHCNE_ALLEVENTS As Integer = &H7FFFFFFF

    ''' <summary>
    ''' These values are passed as nFolder to SHGetSpecialFolderLocation to choose which shell
    ''' folder to resolve.
    ''' </summary>
    Enum CSIDL_FOLDERS
        CSIDL_DESKTOP = &H0
        CSIDL_PROGRAMS = &H2
        CSIDL_CONTROLS = &H3
        CSIDL_PRINTERS = &H4
        CSIDL_DOCUMENTS = &H5
        CSIDL_FAVORITES = &H6
        CSIDL_STARTUP = &H7
        CSIDL_RECENT = &H8
        CSIDL_SENDTO = &H9
        CSIDL_BITBUCKET = &HA
        CSIDL_STARTMENU = &HB
        CSIDL_DESKTOPFOLDER = &H10
        CSIDL_DRIVES = &H11
        CSIDL_NETWORK = &H12
        CSIDL_NETHOOD = &H13
        CSIDL_FONTS = &H14
        CSIDL_SHELLNEW = &H15
    End Enum

    Private Structure ITEMIDLIST
        Dim mkid As SHITEMID
    End Structure

    Private Structure SHFILEOPSTRUCT
        Dim hwnd As Long
        Dim wFunc As Long
        Dim pFrom As String
        Dim pTo As String
        Dim fFlags As Integer
        Dim fAborted As Boolean
        Dim hNameMaps As Long
        Dim sProgress As String
    End Structure

    Private Structure SHITEMID
        Dim cb As Long
        Dim abID As Byte
    End Structure


End Module

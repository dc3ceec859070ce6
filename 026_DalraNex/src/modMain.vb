' Gathers program-wide constants, a pair of error helpers, a lookup among a control's direct
' children, and Declare statements for user32 and kernel32 calls covering menus, redrawing,
' carets, key state and system error text. ShowWin32Error pairs Marshal.GetLastWin32Error with the
' FormatMessage declaration below to display the text for the last Win32 error. ErrorString maps
' the module's own error enum to a message. The MF_ and RDW_ constants are bit flags that are
' combined with Or and passed to the matching menu and RedrawWindow declarations.
Imports DevExpress.XtraEditors
Imports Draderex.Utils

<CLSCompliant(True)> Public Module modMain
    '------------------------ Public Constants ------------------------
    Private Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Integer = &H100
    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Private Const LANG_NEUTRAL As Integer = &H0
    Private Const SUBLANG_DEFAULT As Integer = &H1
    Private Const FORMAT_MESSAGE_FROM_STRING As Integer = &H400
    Public Const ScrnControlVersion As String = "1.00"

    ''' <summary>
    ''' The three separators are non-printing ASCII control codes 31, 28 and 30, used to mark unit,
    ''' field and row boundaries in text.
    ''' </summary>
    Public Const UNIT_SEP As Char = Chr(31)
    Public Const FIELD_SEP As Char = Chr(28)
    Public Const ROW_SEP As Char = Chr(30)         'the screen control sends this from the grid

    Public Const ENVIRON_KEY As String = "Software\Draderex\General\Logons\"

    Public Const WM_CLOSE As Int32 = 16
    Public Const MF_BYPOSITION As Int32 = &H400
    Public Const MF_ENABLED As Int32 = &H0
    Public Const MF_GRAYED As Int32 = &H1
    Public Const MF_DISABLED As Int32 = &H2
    Public Const MF_REMOVE As Int32 = &H1000
    ''' <summary>
    ''' MF_BYCOMMAND and MF_STRING are zero, so they describe the call whenever no position or state
    ''' bit is set. For example, MF_BYPOSITION Or MF_GRAYED gives &amp;H401.
    ''' </summary>
    Public Const MF_BYCOMMAND As Int32 = &H0
    Public Const MF_STRING As Int32 = &H0

    'Redraw Window constants
    Public Const RDW_INVALIDATE As Int32 = &H1
    ''' <summary>
    ''' Values are distinct single bits, so any combination made with Or can be taken apart again
    ''' bit by bit.
    ''' </summary>
    Public Const RDW_VALIDATE As Int32 = &H8
    Public Const RDW_UPDATENOW As Int32 = &H100
    Public Const RDW_INTERNALPAINT As Int32 = &H2
    Public Const RDW_FRAME As Int32 = &H400
    Public Const RDW_ALLCHILDREN As Int32 = &H80
    Public Const RDW_ERASE As Int32 = &H4
    Public Const RDW_ERASENOW As Int32 = &H200
    Public Const RDW_NOCHILDREN As Int32 = &H40
    Public Const RDW_NOERASE As Int32 = &H20
    Public Const RDW_NOFRAME As Int32 = &H800
    Public Const RDW_NOINTERNALPAINT As Int32 = &H10

    'Screen Control error constants
    Public Enum eDraderexScrnErrors
        ''' <summary>
        ''' Read as a signed 32-bit hex literal this is -2147220991, which is BASE_ERR_NUM plus one.
        ''' </summary>
        FormNotFound = &H80040201
    End Enum

    ''' <summary>
    ''' This is &amp;H80040200 read as a signed 32-bit value. It is declared Long, so Integer codes
    ''' compared with it are widened.
    ''' </summary>
    Public Const BASE_ERR_NUM As Long = -2147220992

    '------------------------ Global Variables ------------------------
    Private ErrBuff As String = ""
    ''' <summary>
    ''' Computed once, when the module is first used, from the current directory at that moment; for
    ''' example, "C:\work" gives "C:\". Later directory changes do not update it.
    ''' </summary>
    Public CurDrive As String = System.IO.Path.GetPathRoot(CurDir())

    '------------------------ public Functions ------------------------
    Public Sub ShowWin32Error()
        ' Pads ErrBuff with 200 spaces and passes 200 as the size, then requests the system
        ' message for the last Win32 error. A message box appears only if the buffer is not blank
        ' after trimming; exceptions go to the shared error dialog.
        Try
            ErrBuff = Space(200)
            FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, Nothing, System.Runtime.InteropServices.Marshal.GetLastWin32Error(), LANG_NEUTRAL, ErrBuff, 200, 0)
            If ErrBuff.TrimEnd.Length > 0 Then
                XtraMessageBox.Show(ErrBuff, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexScrnProj.ModMain.ShowWind32Error", ex)
        End Try
    End Sub

    Public Function ErrorString(ByVal errNum As eDraderexScrnErrors) As String
        ' Any value other than FormNotFound, including integers cast to the enum, falls through to
        ' "Unknown Error!".
        Select Case errNum
            Case eDraderexScrnErrors.FormNotFound
                Return "Form Not Found!"
            Case Else
                Return "Unknown Error!"
        End Select
    End Function

    '------------------------ API Calls ------------------------

    Friend Function zzFindControl(ByVal ctlParent As Control, ByVal ctlName As String) As Control
        ' Checks only the direct children of ctlParent, not controls inside nested containers.
        ' Both names are upper-cased, so the match ignores case; it returns the first match or
        ' Nothing.
        For Each locCtl As Control In ctlParent.Controls
            If locCtl.Name.ToUpper = ctlName.ToUpper Then
                Return locCtl
            End If
        Next
        Return Nothing
    End Function

    Public Function zzFindToolTip(ByVal ctlParent As Form) As ToolTip
        Dim stopHere As Control = Nothing
        If ctlParent.Contains(stopHere) Then XtraMessageBox.Show("got it")
        Return Nothing
    End Function

    Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short

    Declare Function GetLastError Lib "kernel32" Alias "GetLastError" () As Integer
    Declare Sub SetLastError Lib "kernel32" Alias "SetLastError" (ByVal dwErrCode As Integer)

    Declare Unicode Function FormatMessage Lib "kernel32" Alias "FormatMessageW" (ByVal dwFlags As Integer, ByRef lpSource As Object, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer

    Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    ' Menu utilities
    Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
    ''' <summary>
    ''' The A alias binds the ANSI export, so this string is marshaled as ANSI, whereas
    ''' FormatMessage and ModifyMenu bind the W exports.
    ''' </summary>
    Declare Function GetMenuString Lib "user32" Alias "GetMenuStringA" (ByVal hMenu As Integer, ByVal wIDItem As Integer, ByVal lpString As String, ByVal nMaxCount As Integer, ByVal wFlag As Integer) As Integer
    Declare Function GetMenuItemID Lib "user32" (ByVal hMenu As Integer, ByVal nPos As Integer) As Integer
    Declare Function RemoveMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer
    Declare Function EnableMenuItem Lib "user32" (ByVal hMenu As Integer, ByVal wIDEnableItem As Integer, ByVal wEnable As Integer) As Integer
    Declare Function DrawMenuBar Lib "user32" (ByVal hwnd As Integer) As Integer

        'RedrawWindow API Specs
        'rectangle structure
        Public Structure RECT
            ''' <summary>
            ''' Fields run Left, Top, Right, Bottom in the same order as the Win32 RECT layout,
            ''' which RedrawWindow reads through its ByRef argument.
            ''' </summary>
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

    ''' <summary>
    ''' fuRedraw takes an Or of the RDW_ constants above; for example, RDW_INVALIDATE Or
    ''' RDW_ALLCHILDREN gives &amp;H81.
    ''' </summary>
    Declare Auto Function RedrawWindow Lib "user32" (ByVal hwnd As Integer, ByRef lprcUpdate As RECT, ByVal hrgnUpdate As Integer, ByVal fuRedraw As Integer) As Integer

    Declare Auto Function ModifyMenu Lib "user32" Alias "ModifyMenuW" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer, ByVal wIDNewItem As Integer, ByVal lpString As String) As Integer

    Declare Function CreateCaret Lib "user32" (ByVal hWnd As Integer, ByVal hBitmap As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer

    Declare Function ShowCaret Lib "user32" (ByVal hWnd As Integer) As Integer

    Declare Function DestroyCaret Lib "user32" (ByVal hWnd As Integer) As Integer

End Module

' Wraps the native rebar control in a Windows Forms UserControl and forwards each operation as a
' SendMessage call to the native window held in mhWndRebar. The nested RebarBand class keeps one
' REBARBANDINFO buffer per band. Callers set its properties, build the mask with SetMaskPerData or
' Mask, then push the buffer with Insert or SetBandInfo; every later band call finds the band's
' current native index by matching its wID. Inserted bands go into one Shared list across all
' Rebar instances, so hit tests can map a native index back to its RebarBand. Notifications reach
' OnNotifyMessage, which copies each WM_NOTIFY payload out of native memory and raises the
' matching event, while most members pass exceptions to GarreFenDlg.ShowError.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Draderex.Utils

''' <summary>
''' ToolboxBitmap takes the designer toolbox icon from an embedded resource named Rebar.ICO, found
''' relative to the Rebar type's namespace.
''' </summary>
<ToolboxBitmap(GetType(Rebar), "Rebar.ICO")> _
Public Class Rebar
    Inherits System.Windows.Forms.UserControl

    'COMMON CONTROL FUNCTION AND MESSAGE DEFINITIONS

    'Required parameters for InitCommonControlsEx (need static initialization in .NET)

    Private Structure InitCommonControlsExStruct
        ''' <summary>
        ''' dwSize must hold the structure's byte size and dwICC the class flags to load, such as
        ''' ICC_COOL_CLASSES, which registers the rebar window class.
        ''' </summary>
        Public dwSize As Integer
        Public dwICC As Integer
    End Structure

    ''' <summary>
    ''' ByRef passes the structure's address, matching the pointer parameter that
    ''' InitCommonControlsEx expects.
    ''' </summary>
    Private Declare Sub InitCommonControlsEx Lib "comctl32" ( _
            ByRef icex As Rebar.InitCommonControlsExStruct)

    'Declares and Constants for windows APIs

    Private Declare Ansi Function CreateWindowEx Lib "user32" Alias "CreateWindowExA" ( _
        ByVal dwExStyle As Integer, _
        ByVal lpClassName As String, _
        ByVal lpWindowName As String, _
        ByVal dwStyle As Integer, _
        ByVal x As Integer, _
        ByVal y As Integer, _
        ByVal nWidth As Integer, _
        ByVal nHeight As Integer, _
        ByVal hWndParent As IntPtr, _
        ByVal hMenu As IntPtr, _
        ByVal hInstance As IntPtr, _
        ByVal lpParam As Integer) As Integer

    ''' <summary>
    ''' Takes the window handle as a 32-bit Integer, so Destroy converts mhWndRebar with ToInt32
    ''' before the call.
    ''' </summary>
    <DllImport("user32", EntryPoint:="DestroyWindow", CharSet:=CharSet.Auto)> _
    Public Shared Function DestroyWindow( _
            ByVal hWnd As Integer) As Integer
    End Function

    ''' <summary>
    ''' This general form passes wParam and lParam as plain integers and serves every message whose
    ''' arguments are numbers, handles or COLORREF values rather than structure pointers.
    ''' </summary>
    Private Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" ( _
        ByVal hwnd As IntPtr, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByVal lParam As Integer) As Integer

    'Messges overloaded by type of lparam
    Private Declare Ansi Function SendRebarBandInfoMessage Lib "user32" Alias "SendMessageA" ( _
        ByVal hwnd As IntPtr, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByRef rbbi As REBARBANDINFO) As Integer

    ''' <summary>
    ''' The same SendMessageA entry point, declared with a ByRef REBARINFO so the structure's
    ''' address goes out as lParam and the control's changes come back; RB_GETBARINFO and
    ''' RB_SETBARINFO use it.
    ''' </summary>
    Private Declare Ansi Function SendRebarInfoMessage Lib "user32" Alias "SendMessageA" ( _
        ByVal hwnd As IntPtr, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByRef rbi As REBARINFO) As Integer

    ''' <summary>
    ''' ByRef W32RECT form used by RB_GETRECT, RB_GETBANDBORDERS and RB_SIZETORECT, each of which
    ''' reads or fills the rectangle through lParam.
    ''' </summary>
    Private Declare Ansi Function SendRectMessage Lib "user32" Alias "SendMessageA" ( _
        ByVal hwnd As IntPtr, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByRef rectWin32 As W32RECT) As Integer

    ''' <summary>
    ''' ByRef RBHITTESTINFO form: the caller fills pt, and the control writes flags and iBand back
    ''' into the same structure.
    ''' </summary>
    Private Declare Ansi Function SendHitTestMessage Lib "user32" Alias "SendMessageA" ( _
            ByVal hwnd As IntPtr, _
            ByVal wMsg As Integer, _
            ByVal wParam As Integer, _
            ByRef rbhti As RBHITTESTINFO) As Integer

    Private Declare Ansi Function ShowWindow Lib "user32" ( _
            ByVal hwnd As IntPtr, _
            ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' OnResize calls this with bRepaint True, so the native rebar redraws at its new size.
    ''' </summary>
    Private Declare Ansi Function MoveWindow Lib "user32" ( _
            ByVal hwnd As IntPtr, _
            ByVal x As Integer, _
            ByVal y As Integer, _
            ByVal nWidth As Integer, _
            ByVal nHeight As Integer, _
            ByVal bRepaint As Boolean) As Integer

    'Declares for converting in and out of unmanaged memory

    Private Declare Ansi Sub CopyNMHDR Lib "kernel32" Alias "RtlMoveMemory" ( _
        ByRef Destination As NMHDR, _
        ByVal Source As Integer, _
        ByVal Length As Integer)

    ''' <summary>
    ''' Each Copy declaration aliases RtlMoveMemory with a differently typed ByRef destination, so a
    ''' raw notification address passed as Source lands in that structure; callers pass Len of the
    ''' destination as Length, which keeps the copy inside the structure's own size.
    ''' </summary>
    Private Declare Ansi Sub CopyNMOBJECTNOTIFY Lib "kernel32" Alias "RtlMoveMemory" ( _
        ByRef Destination As NMOBJECTNOTIFY, _
        ByVal Source As Integer, _
        ByVal Length As Integer)

    Private Declare Ansi Sub CopyNMREBAR Lib "kernel32" Alias "RtlMoveMemory" ( _
        ByRef Destination As NMREBAR, _
        ByVal Source As Integer, _
        ByVal Length As Integer)

    Private Declare Ansi Sub CopyNMREBARAUTOBREAK Lib "kernel32" Alias "RtlMoveMemory" ( _
        ByRef Destination As NMREBARAUTOBREAK, _
        ByVal Source As Integer, _
        ByVal Length As Integer)

    Private Declare Ansi Sub CopyNMRBAUTOSIZE Lib "kernel32" Alias "RtlMoveMemory" ( _
        ByRef Destination As NMRBAUTOSIZE, _
        ByVal Source As Integer, _
        ByVal Length As Integer)

    Private Declare Ansi Sub CopyNMREBARCHILDSIZE Lib "kernel32" Alias "RtlMoveMemory" ( _
        ByRef Destination As NMREBARCHILDSIZE, _
        ByVal Source As Integer, _
        ByVal Length As Integer)

    Private Declare Ansi Sub CopyNMREBARCHEVRON Lib "kernel32" Alias "RtlMoveMemory" ( _
        ByRef Destination As NMREBARCHEVRON, _
        ByVal Source As Integer, _
        ByVal Length As Integer)

    'Constants for elements of common dialog messages

    Private Const WM_USER As Integer = &H400
    ''' <summary>
    ''' WM_NOTIFY carries in lParam the address of a structure that starts with an NMHDR;
    ''' OnNotifyMessage handles only this message.
    ''' </summary>
    Private Const WM_NOTIFY As Integer = &H4E
    Private Const SW_HIDE As Integer = 0
    Private Const SW_SHOW As Integer = 5
    Private Const WS_VISIBLE As Integer = &H10000000
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_CHILD As Integer = &H40000000
    Private Const WS_CLIPCHILDREN As Integer = &H2000000
    Private Const WS_CLIPSIBLINGS As Integer = &H4000000
    ''' <summary>
    ''' Flag for InitCommonControlsExStruct.dwICC that selects the rebar window class.
    ''' </summary>
    Private Const ICC_COOL_CLASSES As Integer = &H400
    Private Const CCS_NODIVIDER As Integer = &H40
    Private Const CCS_NOPARENTALIGN As Integer = &H8
    Private Const CCM_FIRST As Integer = &H2000
    Private Const CCM_SETBKCOLOR As Integer = CCM_FIRST + 1
    Private Const CCM_SETCOLORSCHEME As Integer = CCM_FIRST + 2
    Private Const CCM_GETCOLORSCHEME As Integer = CCM_FIRST + 3
    Private Const CCM_GETDROPTARGET As Integer = CCM_FIRST + 4
    Private Const CCM_SETUNICODEFORMAT As Integer = CCM_FIRST + 5
    Private Const CCM_GETUNICODEFORMAT As Integer = CCM_FIRST + 6
    ''' <summary>
    ''' Both names hold the same class string, the registered window class of the rebar control.
    ''' </summary>
    Private Const REBARCLASSNAMEA As String = "ReBarWindow32"
    Private Const REBARCLASSNAME As String = "ReBarWindow32"
    Private Const RBIM_IMAGELIST As Integer = &H1

    'Messages for manipulating rebar controls:

    Private Const RB_INSERTBANDA As Integer = (WM_USER + 1)
    ''' <summary>
    ''' The A variant matches the Ansi declares, so lpText in REBARBANDINFO is marshaled as an ANSI
    ''' string that the control reads as such.
    ''' </summary>
    Private Const RB_INSERTBAND As Integer = RB_INSERTBANDA
    Private Const RB_DELETEBAND As Integer = (WM_USER + 2)
    Private Const RB_GETBARINFO As Integer = (WM_USER + 3)
    Private Const RB_SETBARINFO As Integer = (WM_USER + 4)
    Private Const RB_SETBANDINFOA As Integer = (WM_USER + 6)
    Private Const RB_SETBANDINFO As Integer = RB_SETBANDINFOA
    Private Const RB_SETPARENT As Integer = (WM_USER + 7)
    Private Const RB_HITTEST As Integer = (WM_USER + 8)
    Private Const RB_GETRECT As Integer = (WM_USER + 9)
    Private Const RB_INSERTBANDW As Integer = (WM_USER + 10)
    Private Const RB_SETBANDINFOW As Integer = (WM_USER + 11)
    Private Const RB_GETBANDCOUNT As Integer = (WM_USER + 12)
    Private Const RB_GETROWCOUNT As Integer = (WM_USER + 13)
    Private Const RB_GETROWHEIGHT As Integer = (WM_USER + 14)
    Private Const RB_IDTOINDEX As Integer = (WM_USER + 16)
    Private Const RB_GETTOOLTIPS As Integer = (WM_USER + 17)
    Private Const RB_SETTOOLTIPS As Integer = (WM_USER + 18)
    Private Const RB_SETBKCOLOR As Integer = (WM_USER + 19)
    Private Const RB_GETBKCOLOR As Integer = (WM_USER + 20)
    Private Const RB_SETTEXTCOLOR As Integer = (WM_USER + 21)
    Private Const RB_GETTEXTCOLOR As Integer = (WM_USER + 22)
    Private Const RB_SIZETORECT As Integer = (WM_USER + 23)
    ''' <summary>
    ''' The color scheme messages reuse the shared common-control CCM_ codes rather than a WM_USER
    ''' offset.
    ''' </summary>
    Private Const RB_SETCOLORSCHEME As Integer = CCM_SETCOLORSCHEME
    Private Const RB_GETCOLORSCHEME As Integer = CCM_GETCOLORSCHEME
    Private Const RB_BEGINDRAG As Integer = (WM_USER + 24)
    Private Const RB_ENDDRAG As Integer = (WM_USER + 25)
    Private Const RB_DRAGMOVE As Integer = (WM_USER + 26)
    Private Const RB_GETBARHEIGHT As Integer = (WM_USER + 27)
    Private Const RB_GETBANDINFOW As Integer = (WM_USER + 28)
    Private Const RB_GETBANDINFOA As Integer = (WM_USER + 29)
    ''' <summary>
    ''' RB_GETBANDINFO resolves to the ANSI variant for the same reason as RB_INSERTBAND.
    ''' </summary>
    Private Const RB_GETBANDINFO As Integer = RB_GETBANDINFOA
    Private Const RB_MINIMIZEBAND As Integer = (WM_USER + 30)
    Private Const RB_MAXIMIZEBAND As Integer = (WM_USER + 31)
    Private Const RB_GETBANDBORDERS As Integer = (WM_USER + 34)
    Private Const RB_SHOWBAND As Integer = (WM_USER + 35)
    Private Const RB_SETPALETTE As Integer = (WM_USER + 37)
    Private Const RB_GETPALETTE As Integer = (WM_USER + 38)
    Private Const RB_MOVEBAND As Integer = (WM_USER + 39)

    'Window notification messages


    Private Const RBN_FIRST As Integer = (0 - 831)
    Private Const RBN_LAST As Integer = (0 - 859)
    Private Const RBN_HEIGHTCHANGE As Integer = RBN_FIRST ' 0-831  - no lParam
    Private Const RBN_GETOBJECT As Integer = (RBN_FIRST - 1) ' 0-832  - NMOBJECTNOTIFY * lParam
    Private Const RBN_LAYOUTCHANGED As Integer = (RBN_FIRST - 2) ' 0-833  - no lParam
    Private Const RBN_AUTOSIZE As Integer = (RBN_FIRST - 3) ' 0-834  - NMRBAUTOSIZE* lParam
    Private Const RBN_BEGINDRAG As Integer = (RBN_FIRST - 4) ' 0-835  - NMREBAR * lParam
    Private Const RBN_ENDDRAG As Integer = (RBN_FIRST - 5) ' 0-836  - NMREBAR * lParam
    Private Const RBN_DELETINGBAND As Integer = (RBN_FIRST - 6) ' 0-837  - Uses NMREBAR - NMREBAR * lParam
    Private Const RBN_DELETEDBAND As Integer = (RBN_FIRST - 7) ' 0-838  - Uses NMREBAR - NMREBAR * lParam
    Private Const RBN_CHILDSIZE As Integer = (RBN_FIRST - 8) ' 0-839  - NMREBARCHILDSIZE * lParam
    Private Const RBN_CHEVRONPUSHED As Integer = (RBN_FIRST - 10) ' 0-841  - NMREBARCHEVRON * lParam
    ''' <summary>
    ''' OnNotifyMessage reads only the header for this code and raises MinMax with no data.
    ''' </summary>
    Private Const RBN_MINMAX As Integer = (RBN_FIRST - 21) '0-852 various messages
    Private Const RBN_AUTOBREAK As Integer = (RBN_FIRST - 22) ' 0-853 - NMREBARAUTOBREAK * lParam

    'Rebar style flags

    Public Enum RebarStyle
        ''' <summary>
        ''' Rebar window style bits; they sit in the low word of a window style value and can be
        ''' OR'ed together.
        ''' </summary>
        RBS_TOOLTIPS = 256
        RBS_VARHEIGHT = 512
        RBS_BANDBORDERS = 1024
        RBS_FIXEDORDER = 2048
        RBS_REGISTERDROP = 4096
        RBS_AUTOSIZE = 8192
        RBS_VERTICALGRIPPER = 16384
        RBS_DBLCLKTOGGLE = 32768
    End Enum

    ''' <summary>
    ''' Values that RB_HITTEST writes to RBHITTESTINFO.flags; HitTestFlag exposes them publicly.
    ''' </summary>
    Private Const RBHT_NOWHERE As Integer = 1
    Private Const RBHT_CAPTION As Integer = 2
    Private Const RBHT_CLIENT As Integer = 3
    Private Const RBHT_GRABBER As Integer = 4
    Private Const RBHT_CHEVRON As Integer = 8

    'Hit test codes with corresponding constants

    Public Enum HitTestFlag
        NoWhere = RBHT_NOWHERE
        Caption = RBHT_CAPTION
        Client = RBHT_CLIENT
        Grabber = RBHT_GRABBER
        ''' <summary>
        ''' Chevron is 8 while the others run 1 to 4, so flags are compared as whole values rather
        ''' than as a range.
        ''' </summary>
        Chevron = RBHT_CHEVRON
    End Enum

    'Mask indicating what data to set or retrieve in NMREBAR

    Private Const RBNM_ID As Integer = &H1
    ''' <summary>
    ''' Bits of NMREBAR.dwMask that tell which of wID, fStyle and lParam hold valid data in a
    ''' notification.
    ''' </summary>
    Private Const RBNM_STYLE As Integer = &H2
    Private Const RBNM_LPARAM As Integer = &H4

    'Event linkages

    '1     
    Public Event InitializeRebarStyle( _
        ByRef intWindowStyle As Integer, _
        ByRef intWindowExtendedStyle As Integer)

    '2
    Public Event AutoBreak(ByRef nmRebarAutoBreak As NMREBARAUTOBREAK)

    '3: Resize the band to fit the entire width of the rebar and more clearly show the end of the band

    Public Event AutoSizeRebar(ByRef nmRebarAutoSize As NMRBAUTOSIZE)

    '4: Get the mouse capture and start a drag process. This process is canceled if the band is destroyed.
    Public Event BeginBandDrag(ByRef nmRebar As NMREBAR)

    '5: Set the control patterm e.g sizeable, and derive data for persistence.

    Public Event ChildSize(ByRef nmrbChildSize As NMREBARCHILDSIZE)

    '6: The band is deleted at this time. The system does not inform the parent of band changes until after the bands are added and removed from the rebar. 
    '   You can force update of the band state through RB_GETBANDINFO using OnDeletedBand. Set the control pattern, e.g. close the
    '   control (which is destroyed) and derive data for persistence.

    Public Event DeletedBand(ByRef nmRebar As NMREBAR)

    '7: During this event, the calling window can perform cleanup activities before the band is deleted. On notification, the calling 
    '   window can use RB_GETBANDINFO to retrieve any band information it needs prior to deletion. Perform and cleanup prior to shutdown.

    Public Event DeletingBand(ByRef nmRebar As NMREBAR)

    '8: Set the control pattern, e.g. containers display accordingly (drawing NEST). Release the mouse capture during this event.

    '9:  Used to reset the configuration, e.g. from NEST to RESIZEABLE

    Public Event EndBandDrag(ByRef nmRebar As NMREBAR)

    '10:

    Public Event GetObject(ByRef nmObjectNotify As NMOBJECTNOTIFY)

    '11: Messages the parent window that the height of the rebar control changed. 
    '    The rebar control is sending this message because the user changed the height of one or more rows of bands in the control.

    Public Event HeightChange(ByRef nmhdr As NMHDR)

    '12: Notifies the parent window that the layout of the bands in the rebar control is about to change.
    '    If you are writing code that needs to keep track of band indexes, idCommand IDs, or band data, 
    '    this message will let you know when these values are about to change so you can refresh any data structures or variables.
    '    This notification is not sent for bands that use the CCS_NORESIZE style or for the notification that occurs after a call to RB_SIZETORECT.

    Public Event LayoutChanged(ByRef nmhdr As NMHDR)

    '13: Notifies the parent window that the user has clicked the mouse on the chevron.
    '
    '    When responding to the RBN_CHEVRONPUSHED notification code, you should only use the values contained in the NMREBARCHEVRON 
    '    structure. Do not use any active cursor position when responding to this notification, as the user may have moved the mouse 
    '    slightly during the time it took Microsoft® Windows® to process and respond to the message.

    Public Event ChevronPushed(ByRef nmRebarChevron As NMREBARCHEVRON)

    '14:

    Public Event MinMax()


    'Rebar color scheme structure

    Public Structure COLORSCHEME
        ''' <summary>
        ''' The constructor fills dwSize with Len(Me) so the control can check the structure size it
        ''' receives.
        ''' </summary>
        Public dwSize As Integer
        Public clrBtnHighlight As Integer
        Public clrBtnShadow As Integer

        Public Sub New(ByVal clrHighlight As Integer, ByVal clrShadow As Integer)
            clrBtnHighlight = clrHighlight
            clrBtnShadow = clrShadow
            dwSize = Len(Me)
        End Sub
    End Structure

    'Band info struct

    Public Structure REBARBANDINFO
        ''' <summary>
        ''' cbSize must be set with Len before the structure is sent; RebarBand.New and BandIndex
        ''' both set it.
        ''' </summary>
        Dim cbSize As Integer
        ''' <summary>
        ''' fMask selects which of the following fields the control reads on insert and set, or
        ''' fills on get.
        ''' </summary>
        Dim fMask As Integer
        Dim fStyle As Integer
        Dim clrFore As Integer
        Dim clrBack As Integer
        ''' <summary>
        ''' Band label text; the Text property keeps cch equal to Len(lpText).
        ''' </summary>
        Dim lpText As String
        Dim cch As Integer
        Dim iImage As Integer
        ''' <summary>
        ''' hwndChild, and below it hbmBack, hold window and bitmap handles as 32-bit Integers.
        ''' </summary>
        Dim hwndChild As Integer
        Dim cxMinChild As Integer
        Dim cyMinChild As Integer
        Dim cx As Integer
        Dim hbmBack As Integer
        ''' <summary>
        ''' wID is the key that BandIndex matches, so two tracked bands with the same wID resolve to
        ''' the same native index.
        ''' </summary>
        Dim wID As Integer
        Dim cyChild As Integer
        Dim cyMaxChild As Integer
        Dim cyIntegral As Integer
        Dim cxIdeal As Integer
        Dim lParam As Integer
        Dim cxHeader As Integer
    End Structure

    'Rebar info struct

    Private Structure REBARINFO
        ''' <summary>
        ''' himl is read or written only when fMask carries RBIM_IMAGELIST.
        ''' </summary>
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim himl As IntPtr
    End Structure

    Public Structure NMRBAUTOSIZE
        Dim hdr As NMHDR
        ''' <summary>
        ''' A Boolean in a marshaled structure takes four bytes, matching a Win32 BOOL.
        ''' </summary>
        Dim fChanged As Boolean
        Dim rcTarget As W32RECT
        Dim rcActual As W32RECT
    End Structure

    'Chevron information structure

    Public Structure NMREBARCHEVRON
        Dim hdr As NMHDR
        Dim uBand As Integer
        Dim wID As Integer
        Dim lParam As Integer
        Dim rc As W32RECT
        Dim lParamNM As Integer
    End Structure

    'Structure that defines information for an RBN_AUTOBREAK notification message
    Public Structure NMREBARAUTOBREAK
        Dim hdr As NMHDR
        Dim uBand As Integer
        Dim wID As Integer
        Dim uMsg As Integer
        Dim fStyleCurrent As Integer
        Dim fAutoBreak As Boolean
    End Structure

    'OLE object notify struct

    Public Structure NMOBJECTNOTIFY
        Dim hdr As NMHDR
        Dim iItem As Integer
        Dim piid As Object
        Dim pObject As Object
        Dim hResult As Integer
    End Structure

    'Rebar notify header struct 

    Public Structure NMREBAR
        Dim hdr As NMHDR
        Dim dwMask As Integer
        Dim uBand As Integer
        Dim fStyle As Integer
        Dim wID As Integer
        Dim lParam As Integer
    End Structure

    Public Structure NMREBARCHILDSIZE
        Dim hdr As NMHDR
        Dim uBand As Integer
        Dim wID As Integer
        Dim rcChild As W32RECT
    End Structure

    'NMHDR structure for common control messages

    Public Structure NMHDR
        Dim hwndFrom As Integer
        Dim idFrom As Integer
        Dim code As Integer
    End Structure

    'Predeclared windows types
    'RECT and POINT have the same signature as .Net System.Drawing members,  
    'but are seperately prototyped so .Net marshalers can do the conversion.

    Public Structure W32RECT
        Dim left As Integer
        Dim top As Integer
        Dim right As Integer
        Dim bottom As Integer
    End Structure

    Public Structure W32POINT
        Dim x As Integer
        Dim y As Integer
    End Structure

    'Rebar hittest information struct

    Public Structure RBHITTESTINFO
        Dim pt As W32POINT
        Dim flags As Integer
        Dim iBand As Integer
    End Structure

    'Rebar event data structures

    Public Structure HitTestData
        ''' <summary>
        ''' pt is in the rebar's client coordinates, as RB_HITTEST expects.
        ''' </summary>
        Dim pt As Point
        Dim intLocation As HitTestFlag
        ''' <summary>
        ''' rbb is Nothing when the hit band was never inserted through RebarBand.Insert.
        ''' </summary>
        Dim rbb As RebarBand
    End Structure

    ''' <summary>
    ''' Handle of the native rebar window; it stays IntPtr.Zero until the native window exists, and
    ''' Destroy acts only when it is non-zero.
    ''' </summary>
    Private mhWndRebar As IntPtr = IntPtr.Zero

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' RebarBand never caches its native index: each operation recomputes it through BandIndex, so
    ''' a band moved by the user or by Move is still found by its wID.
    ''' </summary>
    Public Class RebarBand

        ''' <summary>
        ''' -1 marks a "not found" index result and is also the starting image index, which keeps
        ''' RBBIM_IMAGE out of the mask.
        ''' </summary>
        Private Const Unspecified As Integer = -1   'used for indexes and handles that are not specified

        'Storage support

        Private Shared mBands As New ArrayList
        ''' <summary>
        ''' Owning rebar; every message this band sends goes to its mhWndRebar.
        ''' </summary>
        Private mRebar As Rebar
        Private mChild As Control
        ''' <summary>
        ''' Local copy of the band settings; property setters change only this copy until Insert or
        ''' SetBandInfo sends it.
        ''' </summary>
        Private mrbbi As REBARBANDINFO


        'Constructors

        Public Sub New(ByVal rb As Rebar)
            Try
                mRebar = rb
                ' Len of the structure gives the size the control uses to tell which REBARBANDINFO
                ' layout it has received.
                mrbbi.cbSize = Len(mrbbi)
                ' New bands start with the rebar's current fore and back colors converted to
                ' COLORREF.
                mrbbi.clrFore = mRebar.ColorToCOLORREF(mRebar.ForeColor)
                mrbbi.clrBack = mRebar.ColorToCOLORREF(mRebar.BackColor)
                ' The default style draws an edge around the child and hides the band when the
                ' rebar is vertical.
                mrbbi.fStyle = REBARBANDSTYLE.RBBS_CHILDEDGE Or REBARBANDSTYLE.RBBS_NOVERT
                ' -1 keeps the image out of the mask until ImageIndex sets an index from 0 upward.
                mrbbi.iImage = Unspecified
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:New", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Finds the tracked band shown at a native index; after an exception it also returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function FromBand(ByVal rb As Rebar, ByVal intBandIndex As Integer) As RebarBand
            Try
                Dim rbb As RebarBand
                Dim intIndex As Integer

                ' Each BandIndex call can send one message per native band, so with 10 bands this
                ' loop can send up to 100 messages. Each band reports its index within its own
                ' rebar, so only the bands of rb are compared. The result is Nothing when no
                ' tracked band of rb sits at that index.
                For Each rbb In mBands
                    If rbb.mRebar IsNot rb Then Continue For
                    intIndex = rbb.BandIndex
                    If intIndex = intBandIndex Then Return rbb
                Next rbb

                Return Nothing
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:FromBand", ex)
            End Try
            Return Nothing
        End Function

        'Housekeeping functions

        Public Sub SetMaskPerData()
            Try
                ' Reset first so each bit is added at most once; since no two bits overlap, the
                ' sums equal a bitwise Or.
                mrbbi.fMask = 0
                ' Colors are always flagged because New fills both color fields.
                mrbbi.fMask += RebarBandMask.RBBIM_COLORS 'always

                'each clause set only if data present

                If mrbbi.fStyle <> 0 Then mrbbi.fMask += RebarBandMask.RBBIM_STYLE
                ' Example: a band with style 20 (RBBS_CHILDEDGE Or RBBS_NOVERT), a child, a
                ' minimum size taken from that child, a wID set from the child handle and the text
                ' "File" gets 2 + 1 + 16 + 32 + 256 + 4 = 311.
                If mrbbi.hwndChild <> 0 Then mrbbi.fMask += RebarBandMask.RBBIM_CHILD
                ' RBBIM_CHILDSIZE is also sent for a variable-height band whose minimum sizes are
                ' both zero, so cyChild, cyMaxChild and cyIntegral still reach the control.
                If mrbbi.cxMinChild > 0 Or mrbbi.cyMinChild > 0 Or (mrbbi.fStyle And RebarBandStyle.RBBS_VARIABLEHEIGHT) = RebarBandStyle.RBBS_VARIABLEHEIGHT Then mrbbi.fMask += RebarBandMask.RBBIM_CHILDSIZE
                If mrbbi.cxHeader > 0 Then mrbbi.fMask += RebarBandMask.RBBIM_HEADERSIZE
                If mrbbi.cxIdeal > 0 Then mrbbi.fMask += RebarBandMask.RBBIM_IDEALSIZE
                If mrbbi.wID <> 0 Then mrbbi.fMask += RebarBandMask.RBBIM_ID
                ' A negative image index does not set RBBIM_IMAGE, so only indexes from 0 upward
                ' are sent.
                If mrbbi.iImage >= 0 Then mrbbi.fMask += RebarBandMask.RBBIM_IMAGE
                If mrbbi.lParam <> 0 Then mrbbi.fMask += RebarBandMask.RBBIM_LPARAM
                ' 64 equals RebarBandMask.RBBIM_SIZE, flagging cx as the band length.
                If mrbbi.cx > 0 Then mrbbi.fMask += 64
                ' Text is flagged only when non-empty; Nothing and "" both leave RBBIM_TEXT out.
                If Not mrbbi.lpText Is Nothing Then
                    If Len(mrbbi.lpText) > 0 Then mrbbi.fMask += RebarBandMask.RBBIM_TEXT
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:SetMaskPerData", ex)
            End Try
        End Sub

        'Band setter (if intband not specified band is appended
        Public Function Insert(Optional ByVal intBand As Integer = -1) As Boolean
            ' Insert sends mrbbi with whatever fMask currently holds, which SetMaskPerData or Mask
            ' sets beforehand; the default intBand of -1 appends the band after the last one.
            Dim blnResult As Boolean = False
            Try
                'SyncLock uses Monitor to protect execution of the code path within the block as a critical region. Associate the object, Me, with the object that is locked. 
                SyncLock Me
                    ' Only a non-zero reply counts as success, and only then does the band join
                    ' the shared list that FromBand searches.
                    If SendRebarBandInfoMessage(mRebar.mhWndRebar, RB_INSERTBAND, intBand, mrbbi) <> 0 Then
                        blnResult = True
                        mBands.Add(Me)
                    End If
                End SyncLock
                ' After an exception the function ends without a Return and yields False.
                Return blnResult
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:Insert", ex)
            End Try
        End Function

        'Band accessors

        Public ReadOnly Property BandIndex() As Integer
            Get
                Try
                    ' A separate buffer is used so that the search does not overwrite mrbbi.
                    Dim rbbi As REBARBANDINFO
                    Dim intBand As Integer
                    rbbi.cbSize = Len(rbbi)
                    ' Only the ID is requested from each native band.
                    rbbi.fMask = RebarBandMask.RBBIM_ID

                    ' Linear scan: with five bands and this one at index 3, four RB_GETBANDINFO
                    ' messages go out before 3 is returned; with no bands, or no band carrying
                    ' this wID, the result is -1.
                    For intBand = 0 To mRebar.GetBandCount - 1
                        If mRebar.GetBandInfo(intBand, rbbi) Then
                            ' A wID of 0 matches the first native band whose ID is also 0.
                            If rbbi.wID = mrbbi.wID Then
                                Return intBand
                            End If
                        End If
                    Next intBand
                Catch ex As Exception
                    GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:BandIndex", ex)
                End Try
                Return Unspecified
            End Get
        End Property

        Public Function GetBandInfo() As Boolean

            Dim intBand As Integer

            Try
                ' The index is looked up first, so the request goes to wherever the band currently
                ' sits.
                intBand = BandIndex
                If intBand = Unspecified Then Return False
                ' The control fills the fields named in mrbbi's current fMask, replacing the local
                ' values with its own.
                If SendRebarBandInfoMessage(mRebar.mhWndRebar, RB_GETBANDINFO, intBand, mrbbi) = 0 Then Return False
                Return True
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetBandInfo", ex)
            End Try
        End Function

        Public Function SetBandInfo() As Boolean

            Dim intBand As Integer

            Try
                intBand = BandIndex
                If intBand = Unspecified Then Return False
                ' Pushes local edits to the control; the property setters alone change nothing on
                ' screen.
                If SendRebarBandInfoMessage(mRebar.mhWndRebar, RB_SETBANDINFO, intBand, mrbbi) = 0 Then Return False
                Return True
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:SetBandInfo", ex)
            End Try
        End Function

        Public Property ForeColor() As Color
            Get
                ' Each access converts between COLORREF and Color through the owning Rebar's
                ' helpers.
                Return mRebar.COLORREFToColor(mrbbi.clrFore)
            End Get
            Set(ByVal Value As Color)
                mrbbi.clrFore = mRebar.ColorToCOLORREF(Value)
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Return mRebar.COLORREFToColor(mrbbi.clrBack)
            End Get
            Set(ByVal Value As Color)
                mrbbi.clrBack = mRebar.ColorToCOLORREF(Value)
            End Set
        End Property

        ''' <summary>
        ''' intTo is the target native index; the other bands' indexes shift, but since each
        ''' RebarBand looks its index up by wID on every call, none of them goes stale.
        ''' </summary>
        Public Function Move(ByVal intTo As Integer) As Boolean
            Dim intBand As Integer
            Try

                intBand = BandIndex()
                If intBand = Unspecified Then Return False
                If SendMessage(mRebar.mhWndRebar, RB_MOVEBAND, intBand, intTo) = 0 Then Return False
                Return True
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:Move", ex)
            End Try
        End Function

        Public Function GetRect(ByRef r As Rectangle) As Boolean
            Dim rectWin32 As W32RECT
            Try
                ' Example: a band rectangle with left 10, top 0, right 210 and bottom 26 becomes X
                ' 10, Y 0, Width 200 and Height 26.
                If SendRectMessage(mRebar.mhWndRebar, RB_GETRECT, BandIndex, rectWin32) = 0 Then Return False
                r.X = rectWin32.left
                r.Y = rectWin32.top
                r.Width = rectWin32.right - rectWin32.left
                r.Height = rectWin32.bottom - rectWin32.top
                Return True
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetRect", ex)
            End Try
        End Function

        Public Sub Maximize()
            Dim intBand As Integer
            Try
                intBand = BandIndex
                If intBand = Unspecified Then Exit Sub
                ' lParam 0 asks the control to maximize the band to its largest size rather than
                ' to its ideal width.
                SendMessage(mRebar.mhWndRebar, RB_MAXIMIZEBAND, intBand, 0)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:Maximize", ex)
            End Try
        End Sub

        Public Sub Minimize()
            Dim intBand As Integer
            Try
                intBand = BandIndex
                If intBand = Unspecified Then Exit Sub
                SendMessage(mRebar.mhWndRebar, RB_MINIMIZEBAND, intBand, 0)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:Minimize", ex)
            End Try
        End Sub

        Public Function Show(Optional ByVal blnShow As Boolean = True) As Boolean
            Dim intBand As Integer
            Try
                intBand = BandIndex
                If intBand = Unspecified Then Return False
                ' CInt(True) is -1 in VB, so lParam is -1 to show and 0 to hide; any non-zero BOOL
                ' reads as true.
                If SendMessage(mRebar.mhWndRebar, RB_SHOWBAND, intBand, CInt(blnShow)) = 0 Then Return False
                Return True
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:Show", ex)
            End Try
        End Function

        Public Sub GetBorders(ByRef r As Rectangle)
            Dim intBand As Integer
            Dim rectWin32 As W32RECT
            Try
                intBand = BandIndex
                ' A band not found in the control gets X and Y of -1 and an empty size, which
                ' callers can tell apart from real border widths.
                If intBand = Unspecified Then
                    r.X = Unspecified
                    r.Y = Unspecified
                    r.Width = 0
                    r.Height = 0
                    Exit Sub
                End If
                ' Each side of rectWin32 holds the width of the band's border on that side, so X,
                ' Y, Width and Height carry the left, top, right and bottom borders.
                SendRectMessage(mRebar.mhWndRebar, RB_GETBANDBORDERS, intBand, rectWin32)
                r.X = rectWin32.left
                r.Y = rectWin32.top
                r.Width = rectWin32.right
                r.Height = rectWin32.bottom
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetBorders", ex)
            End Try
        End Sub

        ''' <summary>
        ''' The index lookup and the delete run inside one lock taken on this band object, and the
        ''' shared list loses the band only after a successful RB_DELETEBAND.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim blnResult As Boolean = False
            Dim intBand As Integer
            Try
                SyncLock Me
                    intBand = BandIndex
                    If intBand <> Unspecified Then
                        If SendMessage(mRebar.mhWndRebar, RB_DELETEBAND, intBand, 0) <> 0 Then
                            blnResult = True
                            ' Removing it keeps FromBand from returning a band the control no
                            ' longer holds.
                            mBands.Remove(Me)
                        End If
                    End If
                End SyncLock
                Return blnResult
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:Delete", ex)
            End Try
        End Function

        'Band data manager

        Public Property Child() As Control
            Get
                Return mChild
            End Get
            Set(ByVal value As Control)
                Try
                    ' Setting Nothing clears mChild but leaves hwndChild, the sizes and wID in
                    ' mrbbi unchanged.
                    mChild = value
                    If Not mChild Is Nothing Then
                        ' Reading Handle creates the child's window if it has none yet, so a real
                        ' handle goes out as hwndChild.
                        mrbbi.hwndChild = (mChild.Handle).ToInt32()
                        ' Minimum sizes come from the child only when not already positive, so a
                        ' size set earlier through ChildMinimumSize is kept.
                        If mrbbi.cxMinChild <= 0 Then mrbbi.cxMinChild = mChild.Width
                        If mrbbi.cyMinChild <= 0 Then mrbbi.cyMinChild = mChild.Height
                        'Set ID to match child id if not specified
                        If mrbbi.wID = 0 Then mrbbi.wID = mrbbi.hwndChild
                    End If
                Catch ex As Exception
                    GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:Child", ex)
                End Try
            End Set
        End Property

        Public Property ChildMinimumSize() As Size
            Get

                Dim sz As New Size(mrbbi.cxMinChild, mrbbi.cyMinChild)
                Return sz
            End Get
            Set(ByVal Value As Size)
                mrbbi.cxMinChild = Value.Width
                mrbbi.cyMinChild = Value.Height
            End Set
        End Property

        Public Property ID() As Integer
            Get
                Return mrbbi.wID
            End Get
            Set(ByVal Value As Integer)
                mrbbi.wID = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return mrbbi.lpText
            End Get
            Set(ByVal Value As String)
                ' Len(Nothing) is 0 in VB, so clearing the text also sets cch to 0.
                mrbbi.lpText = Value
                mrbbi.cch = Len(mrbbi.lpText)
            End Set
        End Property

        Public Property Style() As Integer
            Get
                Return mrbbi.fStyle
            End Get
            Set(ByVal Value As Integer)
                mrbbi.fStyle = Value
            End Set
        End Property

        ''' <summary>
        ''' Mask sets fMask directly instead of through SetMaskPerData; either way, Insert and the
        ''' get and set calls send what is stored here.
        ''' </summary>
        Public Property Mask() As Integer
            Get
                Return mrbbi.fMask
            End Get
            Set(ByVal value As Integer)
                mrbbi.fMask = value
            End Set
        End Property

        ''' <summary>
        ''' Values are OR'ed into Style; RBBS_VARIABLEHEIGHT also makes SetMaskPerData send the
        ''' child sizes.
        ''' </summary>
        Public Enum RebarBandStyle
            RBBS_BREAK = &H1        'Band is in a new row.
            RBBS_FIXEDSIZE = &H2    'Band cannot be sized.
            RBBS_CHILDEDGE = &H4    ' Edges around child window
            RBBS_HIDDEN = &H8       'Band is not visible.
            RBBS_NOVERT = &H10      'Don't show Band vertical
            RBBS_FIXEDBMP = &H20    'Band has bitmap image for background
            RBBS_VARIABLEHEIGHT = &H40  'Band sizes from intermediate height to maximum height as needed.
            RBBS_GRIPPERALWAYS = &H80   'Always show gripper for band
            RBBS_NOGRIPPER = &H100  'No gripper
            RBBS_USECHEVRON = &H200 ' Chevron displayed for band when resized
        End Enum

        ''' <summary>
        ''' Bits for fMask; SetMaskPerData combines them from the fields that hold data.
        ''' </summary>
        Public Enum RebarBandMask
            RBBIM_STYLE = &H1
            RBBIM_COLORS = &H2
            RBBIM_TEXT = &H4
            RBBIM_IMAGE = &H8
            RBBIM_CHILD = &H10
            RBBIM_CHILDSIZE = &H20      'Check values for MinWidth and MinHeight at least set
            RBBIM_SIZE = &H40
            RBBIM_BACKGROUND = &H80
            RBBIM_ID = &H100             'ID to match out window for storage
            RBBIM_IDEALSIZE = &H200
            RBBIM_LPARAM = &H400
            RBBIM_HEADERSIZE = &H800
        End Enum

        'Other accessors

        Public Property Length() As Integer
            Get
                ' cx is the band length; SetMaskPerData flags it only when it is positive.
                Return mrbbi.cx
            End Get
            Set(ByVal Value As Integer)
                mrbbi.cx = Value
            End Set
        End Property

        Public Property LParam() As Integer
            Get
                Return mrbbi.lParam
            End Get
            Set(ByVal Value As Integer)
                mrbbi.lParam = Value
            End Set
        End Property

        Public Property ImageIndex() As Integer
            Get
                Return mrbbi.iImage
            End Get
            Set(ByVal Value As Integer)
                mrbbi.iImage = Value
            End Set
        End Property

        Public Property InitialHeight() As Integer
            Get
                Return mrbbi.cyChild
            End Get
            Set(ByVal Value As Integer)
                mrbbi.cyChild = Value
            End Set
        End Property

        Public Property MaximumHeight() As Integer
            Get
                Return mrbbi.cyMaxChild
            End Get
            Set(ByVal Value As Integer)
                mrbbi.cyMaxChild = Value
            End Set
        End Property

        ''' <summary>
        ''' The handle is stored as a 32-bit Integer and wrapped in a new IntPtr on each read.
        ''' </summary>
        Public Property BackgroundBitmap() As IntPtr
            Get
                Dim hBitmap As New IntPtr(mrbbi.hbmBack)
                Return hBitmap
            End Get
            Set(ByVal Value As IntPtr)
                mrbbi.hbmBack = Value.ToInt32()
            End Set
        End Property

        ''' <summary>
        ''' cyIntegral is the step, in pixels, by which a variable-height band grows or shrinks.
        ''' </summary>
        Public Property ResizeStepSize() As Integer
            Get
                Return mrbbi.cyIntegral
            End Get
            Set(ByVal Value As Integer)
                mrbbi.cyIntegral = Value
            End Set
        End Property

        Public Property IdealWidth() As Integer
            Get
                Return mrbbi.cxIdeal
            End Get
            Set(ByVal Value As Integer)
                mrbbi.cxIdeal = Value
            End Set
        End Property

        Public Property HeaderSize() As Integer
            Get
                Return mrbbi.cxHeader
            End Get
            Set(ByVal Value As Integer)
                mrbbi.cxHeader = Value
            End Set
        End Property

    End Class

    'Standard .Net rebar operations

    Public Function GetBandCount() As Integer
        ' BandIndex calls this on every lookup; after an exception it returns 0, so the search
        ' loop runs no times.
        Try
            Return SendMessage(mhWndRebar, RB_GETBANDCOUNT, 0, 0)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetBandCount", ex)
        End Try
    End Function

    ''' <summary>
    ''' Rebar-level form used by BandIndex; rbbi must carry cbSize and fMask before the call, and
    ''' the control fills the requested fields.
    ''' </summary>
    Public Function GetBandInfo(ByVal intBand As Integer, ByRef rbbi As REBARBANDINFO) As Boolean
        Try
            If SendRebarBandInfoMessage(mhWndRebar, RB_GETBANDINFO, intBand, rbbi) = 0 Then Return False
            Return True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetBandInfo", ex)
        End Try
    End Function

    ''' <summary>
    ''' Height in pixels of the whole bar; OnHeightChange sizes this control to it.
    ''' </summary>
    Public Function GetBarHeight() As Integer
        Try
            Return SendMessage(mhWndRebar, RB_GETBARHEIGHT, 0, 0)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetBarHeight", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns IntPtr.Zero when GetBarInfo reports failure, including after an exception caught
    ''' inside GetBarInfo.
    ''' </summary>
    Public Function GetImageList() As IntPtr
        Dim rbi As REBARINFO
        rbi.cbSize = Len(rbi)
        rbi.fMask = RBIM_IMAGELIST
        If GetBarInfo(rbi) Then Return rbi.himl
        Return IntPtr.Zero
    End Function

    Private Function GetBarInfo(ByRef rbi As REBARINFO) As Boolean
        Try
            If SendRebarInfoMessage(mhWndRebar, RB_GETBARINFO, 0, rbi) = 0 Then Return False
            Return True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetBarInfo", ex)
        End Try
    End Function

    Public Function GetBkColor() As Integer
        Try
            ' The color comes back as a COLORREF integer, which COLORREFToColor can turn into a
            ' Color.
            Return SendMessage(mhWndRebar, RB_GETBKCOLOR, 0, 0)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetBkColor", ex)
        End Try
    End Function

    Public Function GetRowCount() As Integer
        Try
            Return SendMessage(mhWndRebar, RB_GETROWCOUNT, 0, 0)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetRowCount", ex)
        End Try
    End Function

    Public Function GetRowHeight(ByVal intRow As Integer) As Integer
        Try
            Return SendMessage(mhWndRebar, RB_GETROWHEIGHT, intRow, 0)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetRowHeight", ex)
        End Try
    End Function

    Public Function GetTextColor(ByVal intRow As Integer) As Integer
        Try
            Return SendMessage(mhWndRebar, RB_GETTEXTCOLOR, intRow, 0)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:GetTextColor", ex)
        End Try
    End Function

    ''' <summary>
    ''' Uses the control's own ID lookup; an ID that no band carries yields -1.
    ''' </summary>
    Public Function IDToBandIndex(ByVal intID As Integer) As Integer
        Try
            Return SendMessage(mhWndRebar, RB_IDTOINDEX, intID, 0)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:IDToBandIndex", ex)
        End Try
    End Function

    ''' <summary>
    ''' Only the image list changes, because fMask carries RBIM_IMAGELIST alone.
    ''' </summary>
    Public Function SetImageList(ByVal himl As IntPtr) As Boolean
        Dim rbi As REBARINFO
        Try
            rbi.cbSize = Len(rbi)
            rbi.fMask = RBIM_IMAGELIST
            rbi.himl = himl
            If SetBarInfo(rbi) Then Return True
            Return False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:SetImageList", ex)
        End Try
    End Function

    Private Function SetBarInfo(ByRef rbi As REBARINFO) As Boolean
        Try
            If SendRebarInfoMessage(mhWndRebar, RB_SETBARINFO, 0, rbi) = 0 Then Return False
            Return True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:SetBarInfo", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the previous background color that the control reports, as a COLORREF integer.
    ''' </summary>
    Public Function SetBkColor(ByVal intColorRef As Integer) As Integer
        Try
            Return SendMessage(mhWndRebar, RB_SETBKCOLOR, 0, intColorRef)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:SetBkColor", ex)
        End Try
    End Function

    Public Function SetParent(ByVal c As Control) As IntPtr
        Dim ip As IntPtr
        Dim rtn As Integer
        Try
            ' RB_SETPARENT names the window that receives the rebar's notifications; the reply is
            ' the previous one, returned as an IntPtr, or IntPtr.Zero when the reply is 0.
            rtn = SendMessage(mhWndRebar, RB_SETPARENT, c.Handle.ToInt32, 0)
            If rtn = 0 Then
                Return IntPtr.Zero
            Else
                ip = New IntPtr(rtn)
                Return ip
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:SetParent", ex)
        End Try
    End Function

    Public Function SetTextColor(ByVal intColorRef As Integer) As Integer
        Try
            Return SendMessage(mhWndRebar, RB_SETTEXTCOLOR, 0, intColorRef)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:SetTextColor", ex)
        End Try
    End Function

    ''' <summary>
    ''' A drag runs BeginDrag, then any number of DragMove calls, then EndDrag; intPos packs the
    ''' mouse coordinates, x in the low word and y in the high word.
    ''' </summary>
    Public Sub BeginDrag(ByVal intBand As Integer, ByVal intPos As Integer)
        Try
            SendMessage(mhWndRebar, RB_BEGINDRAG, intBand, intPos)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:BeginDrag", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the band picked by BeginDrag toward the new packed position.
    ''' </summary>
    Public Sub DragMove(ByVal intPos As Integer)
        Try
            SendMessage(mhWndRebar, RB_DRAGMOVE, 0, intPos)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:DragMove", ex)
        End Try
    End Sub

    Public Sub EndDrag()
        Try
            SendMessage(mhWndRebar, RB_ENDDRAG, 0, 0)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:EndDrag", ex)
        End Try
    End Sub

    Public Function HitTest(ByRef htr As HitTestData) As Boolean
        Dim rbhti As RBHITTESTINFO
        Try
            rbhti.pt.x = htr.pt.X
            rbhti.pt.y = htr.pt.Y
            ' The reply is the band index under the point, or -1 when there is none; a negative
            ' reply returns False and leaves htr untouched.
            If SendHitTestMessage(mhWndRebar, RB_HITTEST, 0, rbhti) < 0 Then Return False
            ' Example: a point over the second band's grabber gives flags 4 (Grabber) and iBand 1,
            ' which FromBand then maps to a tracked RebarBand.
            htr.intLocation = CType(rbhti.flags, HitTestFlag)
            ' FromBand yields Nothing when the band was not inserted through RebarBand.Insert.
            htr.rbb = RebarBand.FromBand(Me, rbhti.iBand)
            Return True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:HitTest", ex)
        End Try
    End Function


    Public Function SizeToRect(ByRef r As Rectangle) As Boolean
        Dim rectWin32 As W32RECT
        Try
            ' Rectangle edges become RECT edges: X 0, Y 0, Width 400 and Height 60 send left 0,
            ' top 0, right 400 and bottom 60.
            rectWin32.left = r.X
            rectWin32.top = r.Y
            rectWin32.right = r.Right
            rectWin32.bottom = r.Bottom
            If SendRectMessage(mhWndRebar, RB_SIZETORECT, 0, rectWin32) = 0 Then Return False
            ' The control can adjust the rectangle, so it is converted back into X, Y, Width and
            ' Height for the caller.
            r.X = rectWin32.left
            r.Y = rectWin32.top
            r.Width = rectWin32.right - rectWin32.left
            r.Height = rectWin32.bottom - rectWin32.top
            Return True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:SizeToRect", ex)
        End Try
    End Function

    'Control-level support

    Private Sub Destroy()
        ' The handle goes out as a 32-bit integer to match the DestroyWindow declaration.
        If Not mhWndRebar.Equals(IntPtr.Zero) Then DestroyWindow(mhWndRebar.ToInt32())
    End Sub

    'Utility Routines

    Private Function ColorToCOLORREF(ByVal clr As Color) As Integer
        Try
            Dim lngBGR As Long
            ' COLORREF puts red in the low byte: R 255, G 128 and B 0 give 255 + 128 * 256 = 33023
            ' (&H80FF); alpha is dropped.
            lngBGR = clr.R + clr.G * 256 + clr.B * 65536
            ' Long to UInt32 to Int32; sums never exceed &HFFFFFF, so the result is never
            ' negative.
            Return Convert.ToInt32(Convert.ToUInt32(lngBGR))
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:ColorToCOLORREF", ex)
        End Try
    End Function

    Private Function COLORREFToColor(ByVal clrRef As Integer) As Color
        Try
            Dim intR, intG, intB As Integer

            ' Whatever the names say, intB takes the low byte, which holds red, so
            ' Color.FromArgb(red, green, blue) gets the bytes in order: &H80FF gives 255, 128 and
            ' 0.
            intB = clrRef And &HFF
            intG = (clrRef And &HFF00) \ &H100
            intR = (clrRef And &HFF0000) \ &H10000

            ' The three-argument FromArgb sets alpha to 255.
            Return Color.FromArgb(intB, intG, intR)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:COLORREFToColor", ex)
        End Try
    End Function

    'Control events

    Protected Overrides Sub OnCreateControl()
        Try
            MyBase.OnCreateControl()
            ' Create is handed this control's window handle only when that handle is non-zero.
            If Not Me.Handle.Equals(IntPtr.Zero) Then Create(Me.Handle)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel.Rebar:OnCreateControl", ex)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            MyBase.OnLoad(e)
            ' EnableNotifyMessage makes Windows Forms pass each message this control receives to
            ' OnNotifyMessage.
            Me.SetStyle(ControlStyles.EnableNotifyMessage, True)
            ' Sends RB_SETPARENT with this control, so the rebar's notifications arrive here as
            ' WM_NOTIFY.
            SetParent(Me)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel.Rebar:OnLoad", ex)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Try
            MyBase.OnResize(e)
            ' The native rebar fills this control from its top-left corner; changes in bar height
            ' come back through OnHeightChange.
            MoveWindow(mhWndRebar, 0, 0, Me.Size.Width, Me.Size.Height, True)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel.Rebar:OnResize", ex)
        End Try
    End Sub

    Protected Overrides Sub OnNotifyMessage(ByVal m As Message)

        Dim lngTemp As Integer
        Dim nmHeader As NMHDR
        Dim nmrbChildSize As NMREBARCHILDSIZE
        Dim nmRebarData As NMREBAR
        Dim nmAutoBreak As NMREBARAUTOBREAK
        Dim nmRebarAutoSize As NMRBAUTOSIZE
        Dim nmChevron As NMREBARCHEVRON

        ' OnNotifyMessage only observes the message; it cannot change how the message is handled
        ' or its result.
        MyBase.OnNotifyMessage(m)

        Try
            If m.Msg = WM_NOTIFY Then
                ' lParam holds the notification's address; only the NMHDR is copied first to read
                ' the code, then the full structure for that code.
                lngTemp = m.LParam.ToInt32()
                CopyNMHDR(nmHeader, lngTemp, Len(nmHeader))

                ' Each case copies from the same address into the structure that its code carries;
                ' handlers get that copy, so changes they make to it do not reach native memory.
                Select Case nmHeader.code
                    Case RBN_AUTOBREAK
                        CopyNMREBARAUTOBREAK(nmAutoBreak, lngTemp, Len(nmAutoBreak))
                        OnAutoBreak(nmAutoBreak)
                    Case RBN_AUTOSIZE
                        CopyNMRBAUTOSIZE(nmRebarAutoSize, lngTemp, Len(nmRebarAutoSize))
                        OnAutoSize(nmRebarAutoSize)
                    Case RBN_BEGINDRAG
                        CopyNMREBAR(nmRebarData, lngTemp, Len(nmRebarData))
                        OnBeginBandDrag(nmRebarData)
                    Case RBN_ENDDRAG
                        CopyNMREBAR(nmRebarData, lngTemp, Len(nmRebarData))
                        OnEndBandDrag(nmRebarData)
                    Case RBN_DELETINGBAND
                        CopyNMREBAR(nmRebarData, lngTemp, Len(nmRebarData))
                        OnDeletingBand(nmRebarData)
                    Case RBN_CHILDSIZE
                        CopyNMREBARCHILDSIZE(nmrbChildSize, lngTemp, Len(nmrbChildSize))
                        OnChildSize(nmrbChildSize)
                    Case RBN_LAYOUTCHANGED
                        ' Layout and height notifications carry nothing past the header, so
                        ' nmHeader is passed on as is.
                        OnLayoutChanged(nmHeader)
                    Case RBN_DELETEDBAND
                        CopyNMREBAR(nmRebarData, lngTemp, Len(nmRebarData))
                        OnDeletedBand(nmRebarData)
                    Case RBN_CHEVRONPUSHED
                        CopyNMREBARCHEVRON(nmChevron, lngTemp, Len(nmChevron))
                        OnChevronPushed(nmChevron)
                    Case RBN_MINMAX
                        OnMinMax()
                    Case RBN_HEIGHTCHANGE
                        OnHeightChange(nmHeader)
                End Select
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Rebar:OnNotifyMessage", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handlers can change both style values through ByRef, and the caller of this method sees the
    ''' changed values.
    ''' </summary>
    Protected Overridable Sub OnInitializeRebarStyle( _
        ByRef intWindowStyle As Integer, _
        ByRef intWindowExtendedStyle As Integer)
        'Created to avoid warning message BC40012: 'InitializeRebarStyleEventHandler' is an event, and cannot be called directly. Use a 'RaiseEvent' statement to raise an event. 
        RaiseEvent InitializeRebarStyle(intWindowStyle, intWindowExtendedStyle)
    End Sub

    Protected Overridable Sub OnGetObject(ByRef nmObjectNotify As NMOBJECTNOTIFY)
        RaiseEvent GetObject(nmObjectNotify)
    End Sub

    Protected Overridable Sub OnHeightChange(ByRef nmhdr As NMHDR)
        Dim intHeight As Integer
        Dim sz As Size
        Try
            ' Handlers run first; then this control takes the bar's reported height and keeps its
            ' width, and the resize reaches OnResize, which moves the native window to match.
            RaiseEvent HeightChange(nmhdr)
            intHeight = GetBarHeight()
            sz.Width = Me.Width
            sz.Height = intHeight
            Me.Size = sz
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel.Rebar:OnHeightChange", ex)
        End Try
    End Sub

    Protected Overridable Sub OnEndBandDrag(ByRef nmRebar As NMREBAR)
        RaiseEvent EndBandDrag(nmRebar)
    End Sub

    Protected Overridable Sub OnDeletingBand(ByRef nmRebar As NMREBAR)
        'Called when RBN_DELETINGBAND message received
        RaiseEvent DeletingBand(nmRebar)
    End Sub

    Protected Overridable Sub OnDeletedBand(ByRef nmRebar As NMREBAR)
        'Called when RBN_DELETEDBAND message received
        RaiseEvent DeletedBand(nmRebar)
    End Sub

    Protected Overridable Sub OnChildSize(ByRef nmrbChildSize As NMREBARCHILDSIZE)
        'Called when RBN_CHILDSIZE message received
        RaiseEvent ChildSize(nmrbChildSize)
    End Sub

    Protected Overridable Sub OnBeginBandDrag(ByRef nmRebar As NMREBAR)
        'Called when RBN_BEGINDRAG message received
        RaiseEvent BeginBandDrag(nmRebar)
    End Sub

    Protected Overridable Sub OnAutoBreak(ByRef nmRebarAutoBreak As NMREBARAUTOBREAK)
        RaiseEvent AutoBreak(nmRebarAutoBreak)
    End Sub

    Protected Overridable Sub OnLayoutChanged(ByRef nmhdr As NMHDR)
        RaiseEvent LayoutChanged(nmhdr)
    End Sub

    Protected Overridable Sub OnAutoSize(ByRef nmRebarAutoSize As NMRBAUTOSIZE)
        RaiseEvent AutoSizeRebar(nmRebarAutoSize)
    End Sub

    Protected Overridable Sub OnChevronPushed(ByRef nmRebarChevron As NMREBARCHEVRON)
        RaiseEvent ChevronPushed(nmRebarChevron)
    End Sub

    Protected Overridable Sub OnMinMax()
        'Called when a RBN_MINMAX message received 
        RaiseEvent MinMax()
    End Sub

End Class

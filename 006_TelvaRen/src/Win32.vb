' Collects Win32 constants, interop structures and Declare signatures used for window and menu
' control, plus classes that wrap window messages whose LParam points at a native structure. A
' message wrapper is built from a Message, GetData copies the pointed-to structure into a public
' field, the caller edits that field, and SetData writes it back to the same native memory, so
' GetData must come first. Win32Error turns the last recorded Win32 error code into exception text
' through FormatMessage. Failures inside the wrappers are passed to GarreFenDlg.ShowError instead
' of being thrown to the caller.
#Region "Imports"

Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

#End Region

Friend Module Win32

#Region "Public Const"

    ''' <summary>
    ''' RDW_ bits are combined with Or and passed as fuRedraw to RedrawWindow or
    ''' RedrawWindowWithRectangleHandle, for example RDW_INVALIDATE Or RDW_UPDATENOW Or
    ''' RDW_ALLCHILDREN gives &amp;H181.
    ''' </summary>
    Public Const RDW_ALLCHILDREN As Integer = &H80
    Public Const RDW_ERASE As Integer = &H4
    Public Const RDW_ERASENOW As Integer = &H200
    Public Const RDW_FRAME As Integer = &H400
    Public Const RDW_INTERNALPAINT As Integer = &H2
    Public Const RDW_INVALIDATE As Integer = &H1
    Public Const RDW_NOCHILDREN As Integer = &H40
    Public Const RDW_NOERASE As Integer = &H20
    Public Const RDW_NOFRAME As Integer = &H800
    Public Const RDW_NOINTERNALPAINT As Integer = &H10
    Public Const RDW_UPDATENOW As Integer = &H100
    Public Const RDW_VALIDATE As Integer = &H8

    ''' <summary>
    ''' GW_ values are the wCmd argument of GetWindow, used to step through sibling windows in
    ''' z-order starting from the handle GetTopWindow returns.
    ''' </summary>
    Public Const GW_HWNDNEXT As Integer = 2
    Public Const GW_HWNDPREV As Integer = 3

    ''' <summary>
    ''' Index values for GetWindowLong and SetWindowLong; the WS_ and WS_EX_ bits below are tested
    ''' or changed in the Integer those calls read and write.
    ''' </summary>
    Public Const GWL_EXSTYLE As Integer = -20
    Public Const GWL_STYLE As Integer = (-16)

    Public Const WS_EX_CLIENTEDGE As Integer = &H200

    Public Const WS_THICKFRAME As Integer = &H40000
    Public Const WS_MAXIMIZEBOX As Integer = &H10000
    Public Const WS_MINIMIZEBOX As Integer = &H20000

    Public Const WS_HSCROLL As Integer = &H100000
    Public Const WS_VSCROLL As Integer = &H200000

    Public Const WS_DLGFRAME As Integer = &H400000
    Public Const WS_SYSMENU As Integer = &H80000

    Public Const WS_BORDER As Integer = &H800000

    Public Const WS_CAPTION As Integer = &HC00000     '  /* WS_BORDER Or WS_DLGFRAME  */

    ''' <summary>
    ''' MF_BYCOMMAND and MF_BYPOSITION choose whether uItem in DeleteMenu or RemoveMenu is a command
    ''' ID or a zero-based position; MF_BYCOMMAND and MF_ENABLED are zero, so they add no bits and
    ''' act as the defaults.
    ''' </summary>
    Public Const MF_BYCOMMAND As Integer = &H0
    Public Const MF_ENABLED As Integer = &H0
    Public Const MF_DISABLED As Integer = &H2
    Public Const MF_BYPOSITION As Integer = &H400

    ''' <summary>
    ''' MFS_ values go in MENUITEMINFO.fState; MFS_DISABLED is defined as MFS_GRAYED, so both
    ''' produce the same state.
    ''' </summary>
    Public Const MFS_GRAYED As Integer = &H3
    Public Const MFS_ENABLED As Integer = MF_ENABLED
    Public Const MFS_DISABLED As Integer = MFS_GRAYED

    ''' <summary>
    ''' MIIM_ bits go in MENUITEMINFO.fMask and tell GetMenuItemInfo and SetMenuItemInfo which
    ''' fields to read or write, e.g. MIIM_STATE alone touches only fState.
    ''' </summary>
    Public Const MIIM_STATE As Integer = &H1
    Public Const MIIM_ID As Integer = &H2

    Public Const IDCLOSE As Int32 = 8

    ''' <summary>
    ''' Index values for GetSystemMetrics, which returns the size in pixels for the current display
    ''' settings.
    ''' </summary>
    Public Const SM_CXFRAME As Int32 = 32
    Public Const SM_CYFRAME As Int32 = 33

    Public Const SM_CYCAPTION As Int32 = 4
    Public Const SM_CYMENU As Int32 = 15

    ''' <summary>
    ''' HWND_ values become the hWndInsertAfter handle of SetWindowPos or DeferWindowPos once
    ''' wrapped, e.g. New IntPtr(HWND_TOPMOST).
    ''' </summary>
    Public Const HWND_BOTTOM As Integer = 1
    Public Const HWND_NOTOPMOST As Integer = -2
    Public Const HWND_TOPMOST As Integer = -1
    Public Const HWND_TOP As Integer = 0

    ''' <summary>
    ''' SWP_ flags are combined for SetWindowPos and DeferWindowPos; SWP_DRAWFRAME equals
    ''' SWP_FRAMECHANGED and SWP_NOREPOSITION equals SWP_NOOWNERZORDER, so each pair sets the same
    ''' bit.
    ''' </summary>
    Public Const SWP_DRAWFRAME As Integer = &H20
    Public Const SWP_FRAMECHANGED As Integer = &H20
    Public Const SWP_HIDEWINDOW As Integer = &H80
    Public Const SWP_NOACTIVATE As Integer = &H10
    Public Const SWP_NOCOPYBITS As Integer = &H100
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const SWP_NOOWNERZORDER As Integer = &H200
    Public Const SWP_NOREDRAW As Integer = &H8
    Public Const SWP_NOREPOSITION As Integer = &H200
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOZORDER As Integer = &H4
    Public Const SWP_SHOWWINDOW As Integer = &H40
    Public Const SWP_NOSENDCHANGING As Integer = &H400
    Public Const SWP_ASYNCWINDOWPOS As Integer = &H4000

    ''' <summary>
    ''' HT values are the hit-test codes a WM_NCHITTEST handler returns in Message.Result or finds
    ''' in WParam of non-client mouse messages.
    ''' </summary>
    Public Const HTCLIENT As Integer = 1
    Public Const HTMINBUTTON As Integer = 8
    Public Const HTMAXBUTTON As Integer = 9
    Public Const HTCLOSE As Integer = 20

    ''' <summary>
    ''' Message numbers compared against Message.Msg; the S suffix on the MDI values makes Short
    ''' literals, which widen to the same Integer because both are below 32768.
    ''' </summary>
    Public Const WM_CREATE As Integer = &H1
    Public Const WM_MOVE As Integer = &H3
    Public Const WM_ACTIVATE As Int32 = &H6
    ''' <summary>
    ''' WA_ values are found in the low word of WParam for WM_ACTIVATE.
    ''' </summary>
    Public Const WA_ACTIVE As Integer = 1
    Public Const WA_INACTIVE As Integer = 0
    Public Const WM_SETREDRAW As Integer = &HB
    Public Const WM_PAINT As Integer = &HF
    Public Const WM_CLOSE As Integer = 16
    Public Const WM_SHOWWINDOW As Integer = &H18
    Public Const WM_MOUSEACTIVATE As Integer = 33
    Public Const WM_CHILDACTIVATE As Integer = 34
    Public Const WM_GETMINMAXINFO As Integer = &H24
    Public Const WM_NCLBUTTONDBLCLK As Integer = &HA3
    Public Const WM_WINDOWPOSCHANGING As Integer = 70
    Public Const WM_WINDOWPOSCHANGED As Integer = 71
    Public Const WM_NCCALCSIZE As Integer = &H83
    Public Const WM_MDIACTIVATE As Integer = &H222S
    Public Const WM_MDIRESTORE As Integer = &H223S
    Public Const WM_NCPAINT As Integer = &H85
    Public Const WM_NCACTIVATE As Integer = &H86
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1
    Public Const WM_NCLBUTTONUP As Integer = &HA2
    Public Const WM_SYSCOMMAND As Integer = &H112
    Public Const WM_LBUTTONDOWN As Int32 = &H201
    Public Const MK_LBUTTON As Int32 = &H1
    Public Const WM_LBUTTONDBLCLK As Long = &H203
    Public Const WM_PARENTNOTIFY As Integer = &H210
    Public Const WM_MDICREATE As Int32 = &H220
    Public Const WM_MDINEXT As Int32 = &H224
    Public Const WM_MDIMAXIMIZE As Int32 = &H225
    Public Const WM_MDIGETACTIVE As Int32 = &H229
    Public Const WM_SIZE As Int32 = &H5
    Public Const WM_NCHITTEST As Int32 = &H84

    Public Const WS_MAXIMIZE As Integer = &H1000000
    Public Const WS_MINIMIZE As Integer = &H20000000

    ''' <summary>
    ''' SC_ values are the command codes carried in WParam of WM_SYSCOMMAND and the IDs of system
    ''' menu items when used with MF_BYCOMMAND.
    ''' </summary>
    Public Const SC_SIZE As Integer = &HF000
    Public Const SC_MOVE As Integer = &HF010
    Public Const SC_MINIMIZE As Integer = &HF020
    Public Const SC_MAXIMIZE As Integer = &HF030
    Public Const SC_NEXTWINDOW As Integer = &HF040
    Public Const SC_PREVWINDOW As Integer = &HF050
    Public Const SC_CLOSE As Integer = &HF060
    Public Const SC_VSCROLL As Integer = &HF070
    Public Const SC_HSCROLL As Integer = &HF080
    Public Const SC_MOUSEMENU As Integer = &HF090
    Public Const SC_KEYMENU As Integer = &HF100
    Public Const SC_ARRANGE As Integer = &HF110
    Public Const SC_RESTORE As Integer = &HF120
    Public Const SC_TASKLIST As Integer = &HF130
    Public Const SC_SCREENSAVE As Integer = &HF140
    Public Const SC_HOTKEY As Integer = &HF150

    Public Const VK_LWIN As Integer = 91
    Public Const VK_RWIN As Integer = 92

#End Region

#Region "Public Structures"

    ''' <summary>
    ''' Field order and types follow the native MENUITEMINFO layout; cbSize must be set to
    ''' Marshal.SizeOf of this structure before GetMenuItemInfo or SetMenuItemInfo, and dwTypeData
    ''' marshals as an ANSI string to match the A aliases used below.
    ''' </summary>
    Public Structure MENUITEMINFO

        Dim cbSize As Integer
        Dim fMask As Integer
        Dim fType As Integer
        Dim fState As Integer
        Dim wID As Integer
        Dim hSubMenu As IntPtr
        Dim hbmpChecked As IntPtr
        Dim hbmpUnchecked As IntPtr
        Dim dwItemData As Integer
        Dim dwTypeData As String
        Dim cch As Integer
        Dim hbmpItem As IntPtr

    End Structure

    ''' <summary>
    ''' Native RECT layout with edges in pixels; used by RedrawWindow, InvalidateRect and the
    ''' NCCalcSizeMessage client rectangle.
    ''' </summary>
    Public Structure W32RECT

        Dim left As Int32
        Dim top As Int32
        Dim right As Int32
        Dim bottom As Int32

    End Structure

    Public Structure W32POINT

        Dim x As Int32
        Dim y As Int32

    End Structure

    ''' <summary>
    ''' Mirrors the native WINDOWPOS read from LParam of WM_WINDOWPOSCHANGING and
    ''' WM_WINDOWPOSCHANGED; flags holds SWP_ bits.
    ''' </summary>
    Public Structure WINDOWPOS

        Dim hwnd As IntPtr
        Dim hWndInsertAfter As IntPtr
        Dim x, y, cx, cy, flags As Int32

    End Structure

#End Region

#Region "Public Class"

    Public Class Win32Error

#Region "Public Const"

        Public Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Integer = &H100
        Public Const FORMAT_MESSAGE_ARGUMENT_ARRAY As Integer = &H2000
        Public Const FORMAT_MESSAGE_FROM_HMODULE As Integer = &H800
        Public Const FORMAT_MESSAGE_FROM_STRING As Integer = &H400
        Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
        Public Const FORMAT_MESSAGE_IGNORE_INSERTS As Integer = &H200
        Public Const FORMAT_MESSAGE_MAX_WIDTH_MASK As Integer = &HFF
        Public Const LANG_USER_DEFAULT As Integer = &H400

#End Region

#Region "Public Declare Function"

        ''' <summary>
        ''' With FORMAT_MESSAGE_ALLOCATE_BUFFER, lpBuffer receives the address of a system-allocated
        ''' text buffer rather than the text itself, and the return value is the character count
        ''' without the terminator, or 0 on failure.
        ''' </summary>
        Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As IntPtr, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As IntPtr, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The last error is the one recorded after the most recent Declare call on this thread, so
        ''' this must run directly after the call being checked; a Nothing source or a code of 0
        ''' returns without throwing.
        ''' </summary>
        Public Shared Sub ThrowExceptionOnError(ByVal strErrorSource As String)

            If (strErrorSource Is Nothing) Then Exit Sub

            Dim intErrorCode As Integer = Marshal.GetLastWin32Error()

            If (intErrorCode = 0) Then Exit Sub

            Throw New Win32ErrorException(strErrorSource, intErrorCode)

        End Sub

        ''' <summary>
        ''' Returns the system text for intErrorCode, or String.Empty when the code is 0,
        ''' FormatMessage fails or an exception occurs.
        ''' </summary>
        Public Shared Function FormatErrorMessage(ByVal intErrorCode As Integer) As String

            Try

                If (intErrorCode = 0) Then

                    Return String.Empty
                End If

                Dim intSize As Integer
                Dim strMessage As String

                ' A pointer-sized slot is enough because FormatMessage writes only the address of
                ' its own buffer into it.
                Dim ptrBuffer As IntPtr = Marshal.AllocHGlobal(IntPtr.Size)
                intSize = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM Or _
                                        FORMAT_MESSAGE_IGNORE_INSERTS Or _
                                        FORMAT_MESSAGE_ALLOCATE_BUFFER, _
                                        IntPtr.Zero, intErrorCode, LANG_USER_DEFAULT, ptrBuffer, 0, 0)
                ' The text address is read before the slot is freed; the slot belongs to
                ' AllocHGlobal, the text buffer belongs to the system and is released later with
                ' LocalFree.
                Dim ptrText As IntPtr = Marshal.ReadIntPtr(ptrBuffer)
                Marshal.FreeHGlobal(ptrBuffer)

                ' On failure the returned text address is never read or freed.
                If (intSize = 0) Then
                    Return String.Empty
                End If

                ' Copying exactly intSize characters leaves out the terminating null.
                strMessage = Marshal.PtrToStringAnsi(ptrText, intSize)

                ' LocalFree returns a null handle on success and the original handle on failure.
                Dim ptrLocal As IntPtr = LocalFree(ptrText)

                If (Not ptrLocal.Equals(IntPtr.Zero)) Then

                End If

                Return strMessage

            Catch ex As Exception

                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in TelvaRen.Win32.FormatErrorMessage2", ex)

            End Try

            Return String.Empty

        End Function

        ''' <summary>
        ''' Reads the last recorded error and delegates to the overload above; call it right after
        ''' the failing Declare call so the code still refers to it.
        ''' </summary>
        Public Shared Function FormatErrorMessage() As String

            Try
                Dim intErrorCode As Integer = Marshal.GetLastWin32Error()
                Return FormatErrorMessage(intErrorCode)


            Catch ex As Exception

                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in TelvaRen.Win32.FormatErrorMessage2", ex)

            End Try

            Return String.Empty

        End Function

        ''' <summary>
        ''' The message is strErrorSource followed directly by the system text with no separator, so
        ''' a source like "MoveWindow: " with code 5 becomes "MoveWindow: " plus the text
        ''' FormatMessage returns for 5.
        ''' </summary>
        Public Class Win32ErrorException
            Inherits Exception

            Public Sub New(ByVal strErrorSource As String, ByVal intErrorCode As Integer)

                MyBase.New(strErrorSource + FormatErrorMessage(intErrorCode))

            End Sub

        End Class

#End Region

    End Class

    ''' <summary>
    ''' Message is a structure, so mMsg is a copy: changes to mMsg.Result do not reach the caller,
    ''' but LParam still points at the same native memory, which is why SetData edits are seen by
    ''' the system.
    ''' </summary>
    Public MustInherit Class Win32Message

        Public mMsg As Message

        Sub New(ByVal m As Message)

            mMsg = m

        End Sub

        ''' <summary>
        ''' Base versions do nothing; subclasses read the LParam structure in GetData and write it
        ''' back in SetData.
        ''' </summary>
        Public Overridable Sub GetData()

        End Sub

        Public Overridable Sub SetData()

        End Sub

    End Class

    ''' <summary>
    ''' Wraps WM_GETMINMAXINFO so a handler can read and change the size limits the system is about
    ''' to apply.
    ''' </summary>
    Public Class GetMinMaxInfoMessage
        Inherits Win32Message

        Public mMinMaxInfo As MINMAXINFO

        Public Sub New(ByVal m As Message)

            MyBase.New(m)

        End Sub

        ''' <summary>
        ''' Field order must match the native MINMAXINFO, because PtrToStructure and StructureToPtr
        ''' copy the fields sequentially.
        ''' </summary>
        Public Structure MINMAXINFO

            Public ptReserved As W32POINT
            Public ptMaxSize As W32POINT
            Public ptMaxPosition As W32POINT
            Public ptMinTrackSize As W32POINT
            Public ptMaxTrackSize As W32POINT

        End Structure

        ''' <summary>
        ''' A zero LParam leaves mMinMaxInfo at its all-zero default; assigning the Object from
        ''' PtrToStructure to the field depends on implicit conversion, so it needs Option Strict
        ''' Off.
        ''' </summary>
        Public Overrides Sub GetData()

            Try


                If (mMsg.LParam.Equals(IntPtr.Zero)) Then
                    Exit Sub
                End If

                mMinMaxInfo = Marshal.PtrToStructure(mMsg.LParam, GetType(MINMAXINFO))

            Catch ex As Exception

                Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in TelvaRen.Win32.GetData.", ex)

            End Try

        End Sub

        ''' <summary>
        ''' Expects the LParam that GetData read; a zero pointer makes StructureToPtr throw, which
        ''' is caught and reported. False for fDeleteOld suits a native block with no managed
        ''' references to release.
        ''' </summary>
        Public Overrides Sub SetData()

            Try
                Marshal.StructureToPtr(mMinMaxInfo, mMsg.LParam, False)

            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in TelvaRen.SetData.", ex)

            End Try

        End Sub

    End Class

    ''' <summary>
    ''' Wraps both WM_WINDOWPOSCHANGING and WM_WINDOWPOSCHANGED, which carry the same WINDOWPOS;
    ''' SetData during CHANGING changes the position or size the system is about to apply.
    ''' </summary>
    Public Class WindowPosChangingOrChangedMessage
        Inherits Win32Message

        Public mWINDOWPOS As WINDOWPOS

        Public Sub New(ByVal m As Message)

            MyBase.New(m)

        End Sub

        Public Overrides Sub GetData()

            Try

                If (mMsg.LParam.Equals(IntPtr.Zero)) Then
                    Exit Sub
                End If

                mWINDOWPOS = Marshal.PtrToStructure(mMsg.LParam, GetType(WINDOWPOS))

            Catch ex As Exception

                Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in TelvaRen.GetData.", ex)

            End Try

        End Sub

        Public Overrides Sub SetData()

            Try

                Marshal.StructureToPtr(mWINDOWPOS, mMsg.LParam, False)

            Catch ex As Exception

                Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in TelvaRen.setData.", ex)

            End Try

        End Sub

    End Class

    Public Class NCCalcSizeMessage
        Inherits Win32Message

#Region "Public Const"

        ''' <summary>
        ''' WVR_ values are returned in Message.Result when WParam is nonzero; WVR_REDRAW is
        ''' WVR_HREDRAW Or WVR_VREDRAW, &amp;H100 Or &amp;H200 = &amp;H300.
        ''' </summary>
        Public Const WVR_ALIGNBOTTOM As Integer = &H40
        Public Const WVR_ALIGNLEFT As Integer = &H20
        Public Const WVR_ALIGNRIGHT As Integer = &H80
        Public Const WVR_ALIGNTOP As Integer = &H10
        Public Const WVR_HREDRAW As Integer = &H100
        Public Const WVR_REDRAW As Integer = &H300
        Public Const WVR_VALIDRECTS As Integer = &H400
        Public Const WVR_VREDRAW As Integer = &H200

#End Region

        ''' <summary>
        ''' Only one of these two fields is filled per message, picked by WParam in GetData; the
        ''' other keeps its previous value.
        ''' </summary>
        Public mNCCALCSIZE_PARAMS As NCCALCSIZE_PARAMS

        Public mW32RECT As W32RECT

        Public Sub New(ByVal m As Message)

            MyBase.New(m)

        End Sub

        ''' <summary>
        ''' rgrc holds three rectangles inline in the native layout, VBFixedArray covers VB file I/O
        ''' and MarshalAs ByValArray covers interop, while lppos points at a native WINDOWPOS.
        ''' </summary>
        Public Structure NCCALCSIZE_PARAMS

            <VBFixedArray(3), MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Dim rgrc() As W32RECT

            Dim lppos As IntPtr

        End Structure

        Public Overrides Sub GetData()

            Try

                Dim ptrLParam As IntPtr = mMsg.LParam

                If (ptrLParam.Equals(IntPtr.Zero)) Then

                    Exit Sub
                End If

                Dim ptrWParam As IntPtr = mMsg.WParam

                ' Nonzero WParam means LParam points at NCCALCSIZE_PARAMS; zero means it points at
                ' a single RECT holding the proposed window rectangle.
                If (ptrWParam.ToInt32 <> 0) Then
                    mNCCALCSIZE_PARAMS = Marshal.PtrToStructure(mMsg.LParam, GetType(NCCALCSIZE_PARAMS))

                Else
                    mW32RECT = Marshal.PtrToStructure(mMsg.LParam, GetType(W32RECT))

                End If

            Catch ex As Exception

                Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in TelvaRen.NCCalcSizeMessage.GetData.", ex)

            End Try

        End Sub

        Public Overrides Sub SetData()

            Try

                ' Uses the same WParam test as GetData so the structure written back matches the
                ' layout LParam points to; rgrc must still hold three elements, as GetData leaves
                ' it.
                If (mMsg.WParam.ToInt32 <> 0) Then
                    Marshal.StructureToPtr(mNCCALCSIZE_PARAMS, mMsg.LParam, False)

                Else

                    Marshal.StructureToPtr(mW32RECT, mMsg.LParam, False)

                End If

            Catch ex As Exception

                Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in TelvaRen.NCCalcSizeMessage.SetData.", ex)

            End Try

        End Sub

    End Class

#End Region

#Region "Public Declare Function"

    ''' <summary>
    ''' With bRevert False this returns the window's system menu handle, whose items can then be
    ''' changed with the menu calls below and redrawn with DrawMenuBar.
    ''' </summary>
    Declare Function GetSystemMenu Lib "user32" (ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr

    Declare Function GetMenuItemCount Lib "user32" (ByVal hMenu As IntPtr) As Integer

    Declare Function GetMenuItemInfo Lib "user32" Alias "GetMenuItemInfoA" (ByVal hMenu As IntPtr, ByVal uItem As Integer, ByVal fByPosition As Boolean, ByRef lpMenuItemInfo As MENUITEMINFO) As Boolean

    Declare Function SetMenuItemInfo Lib "user32" Alias "SetMenuItemInfoA" (ByVal hMenu As IntPtr, ByVal uItem As Integer, ByVal fByPosition As Boolean, ByRef lpcMenuItemInfo As MENUITEMINFO) As Boolean

    Declare Function DeleteMenu Lib "user32" (ByVal hMenu As IntPtr, ByVal uItem As Integer, ByVal uFlags As Integer) As Boolean

    Declare Function RemoveMenu Lib "user32" (ByVal hMenu As IntPtr, ByVal uItem As Integer, ByVal uFlags As Integer) As Boolean

    Declare Function DrawMenuBar Lib "user32" (ByVal hMenu As IntPtr) As Boolean

    ''' <summary>
    ''' The window handle is taken as an Integer here, so callers convert it, for example with
    ''' Handle.ToInt32.
    ''' </summary>
    Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer) As Integer

    Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Declare Function MoveWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean

    Declare Function GetTopWindow Lib "user32" (ByVal hwnd As IntPtr) As IntPtr

    Declare Function GetWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal wCmd As Integer) As IntPtr

    ''' <summary>
    ''' Two declarations of the same RedrawWindow entry point: a ByRef structure cannot be passed as
    ''' null, so the second one passes IntPtr.Zero to cover the whole client area.
    ''' </summary>
    Declare Function RedrawWindow Lib "user32" (ByVal hwnd As IntPtr, ByRef lprcUpdate As W32RECT, ByVal hrgnUpdate As IntPtr, ByVal fuRedraw As Integer) As Boolean

    Declare Function RedrawWindowWithRectangleHandle Lib "user32" Alias "RedrawWindow" (ByVal hwnd As IntPtr, ByVal hNull As IntPtr, ByVal hrgnUpdate As IntPtr, ByVal fuRedraw As Integer) As Boolean

    Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' BeginDeferWindowPos, DeferWindowPos and EndDeferWindowPos form one sequence: each
    ''' DeferWindowPos returns the handle to pass to the next call, and EndDeferWindowPos applies
    ''' all the queued moves together.
    ''' </summary>
    Declare Function BeginDeferWindowPos Lib "user32" (ByVal nNumWindows As Integer) As IntPtr

    Declare Function DeferWindowPos Lib "user32" (ByVal hWinPosInfo As IntPtr, ByVal hwnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As IntPtr

    Declare Function EndDeferWindowPos Lib "user32" (ByVal hWinPosInfo As IntPtr) As Boolean

    Declare Function GetLastError Lib "kernel32" () As Integer

    Public Declare Function InvalidateRect Lib "user32" (ByVal hwnd As IntPtr, ByVal lpRect As W32RECT, ByVal bErase As Boolean) As Boolean

    ''' <summary>
    ''' Runs the target's window procedure before returning; the Boolean is that procedure's result
    ''' reduced to zero or nonzero.
    ''' </summary>
    Declare Unicode Function SendMessage Lib "User32" _
        (ByVal hWnd As IntPtr, _
        ByVal msg As Int32, _
        ByVal wParam As Int32, _
        ByVal lParam As Int32) As Boolean

    ''' <summary>
    ''' Queues the message for the target thread and returns at once without waiting for it to be
    ''' handled.
    ''' </summary>
    Public Declare Unicode Function PostMessage Lib "User32" _
       (ByVal hWnd As IntPtr, _
       ByVal msg As Int32, _
       ByVal wParam As Int32, _
       ByVal lParam As Int32) As Boolean

    Declare Function SetWindowPos Lib "user32" (ByVal hwnd As IntPtr, _
                                                ByVal hWndInsertAfter As IntPtr, _
                                                ByVal x As Integer, _
                                                ByVal y As Integer, ByVal cx As Integer, _
                                                ByVal cy As Integer, ByVal wFlags As Integer) As Boolean
    ''' <summary>
    ''' Frees buffers allocated by the system, such as the text FormatErrorMessage gets from
    ''' FormatMessage.
    ''' </summary>
    Declare Function LocalFree Lib "kernel32" (ByVal hLocal As IntPtr) As IntPtr

#End Region

End Module

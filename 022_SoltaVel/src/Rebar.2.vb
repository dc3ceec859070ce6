Imports System.Runtime.InteropServices

Partial Public Class Rebar

    ''' <summary>
    ''' Creates the native rebar window as a child of hWndParent (this control's window): loads
    ''' the cool-bar classes, lets InitializeRebarStyle adjust the window styles, and keeps the
    ''' new window's handle in mhWndRebar. A rebar that already exists is kept.
    ''' </summary>
    Private Sub Create(ByVal hWndParent As IntPtr)
        If Not mhWndRebar.Equals(IntPtr.Zero) Then Exit Sub

        Dim icex As InitCommonControlsExStruct
        icex.dwSize = Marshal.SizeOf(icex)
        icex.dwICC = ICC_COOL_CLASSES
        InitCommonControlsEx(icex)

        Dim intStyle As Integer = WS_VISIBLE Or WS_CHILD Or WS_CLIPCHILDREN Or WS_CLIPSIBLINGS Or _
            CCS_NODIVIDER Or CCS_NOPARENTALIGN Or RebarStyle.RBS_VARHEIGHT Or RebarStyle.RBS_BANDBORDERS
        Dim intExStyle As Integer = 0
        OnInitializeRebarStyle(intStyle, intExStyle)

        mhWndRebar = New IntPtr(CreateWindowEx(intExStyle, REBARCLASSNAME, Nothing, intStyle, _
            0, 0, Me.Width, Me.Height, hWndParent, IntPtr.Zero, IntPtr.Zero, 0))
    End Sub

End Class

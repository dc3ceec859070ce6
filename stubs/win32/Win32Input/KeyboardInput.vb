' Stand-in for Windows' input queue (outside code: user32.dll's keyboard hooks, SendInput and
' PostMessage), the managed half of stubs/win32/user32.c. Under Mono there is no Windows input
' queue: the keys and posted messages live in Mono's WinForms message queue. libuser32.so loads this
' assembly the first time a keyboard hook is set or input is sent and calls Install, which hands it
' the entry points below. From then on every key message the message loop takes (Application.Run,
' a modal loop, DoEvents) passes the hooks first, as on Windows: user32's hook procedures are called
' with HC_NOREMOVE and then HC_ACTION, and a message a hook consumes is dropped. SendInput's key
' events and PostMessageW's messages are posted to that queue, to the window with the keyboard focus
' or the given window.
Imports System.Reflection
Imports System.Runtime.InteropServices

Public NotInheritable Class KeyboardInput
    Implements IMessageFilter

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_SYSKEYUP As Integer = &H105
    Private Const HC_ACTION As Integer = 0
    Private Const HC_NOREMOVE As Integer = 3

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function PostKeyProc(ByVal message As Integer, ByVal virtualKey As Integer, ByVal lParam As IntPtr) As Integer
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function PostMessageProc(ByVal hWnd As IntPtr, ByVal message As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    ''' <summary>user32.c: runs the keyboard hooks set with SetWindowsHookEx; nonzero = consumed.</summary>
    <DllImport("user32", EntryPoint:="user32_run_keyboard_hooks", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function RunKeyboardHooks(ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function

    ''' <summary>user32.c: takes the entry points it calls for SendInput and PostMessageW.</summary>
    <DllImport("user32", EntryPoint:="user32_set_input_queue", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetInputQueue(ByVal postKey As IntPtr, ByVal postMessage As IntPtr)
    End Sub

    Private Shared sInstance As KeyboardInput
    ' Kept so the thunks handed to native code stay alive.
    Private Shared ReadOnly sPostKey As PostKeyProc = AddressOf PostKey
    Private Shared ReadOnly sPostMessage As PostMessageProc = AddressOf PostMessage
    Private Shared ReadOnly sXplatUI As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI")
    Private Shared ReadOnly sMsgType As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.Msg")

    ''' <summary>Called once by libuser32.so: filters the message loop and gives it the entry points.</summary>
    Public Shared Sub Install()
        If sInstance IsNot Nothing Then Return
        sInstance = New KeyboardInput
        Application.AddMessageFilter(sInstance)
        SetInputQueue(Marshal.GetFunctionPointerForDelegate(sPostKey), Marshal.GetFunctionPointerForDelegate(sPostMessage))
    End Sub

    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Select Case m.Msg
            Case WM_KEYDOWN, WM_KEYUP, WM_SYSKEYDOWN, WM_SYSKEYUP
                If RunKeyboardHooks(HC_NOREMOVE, m.WParam, m.LParam) <> 0 Then Return True
                Return RunKeyboardHooks(HC_ACTION, m.WParam, m.LParam) <> 0
        End Select
        Return False
    End Function

    ''' <summary>A key event of SendInput, posted to the window that has the keyboard focus.</summary>
    Private Shared Function PostKey(ByVal message As Integer, ByVal virtualKey As Integer, ByVal lParam As IntPtr) As Integer
        Dim target As IntPtr = FocusWindow()
        If target = IntPtr.Zero Then Return 0
        Return PostMessage(target, message, New IntPtr(virtualKey), lParam)
    End Function

    Private Shared Function FocusWindow() As IntPtr
        Dim focus = CType(sXplatUI.GetMethod("GetFocus", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Nothing, Nothing), IntPtr)
        If focus <> IntPtr.Zero Then Return focus
        Dim active As Form = Form.ActiveForm
        If active Is Nothing Then Return IntPtr.Zero
        If active.ActiveControl IsNot Nothing Then Return active.ActiveControl.Handle
        Return active.Handle
    End Function

    ''' <summary>PostMessage: the message joins the message queue of the window's thread.</summary>
    Private Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal message As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Dim post = sXplatUI.GetMethod("PostMessage", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing,
                                      {GetType(IntPtr), sMsgType, GetType(IntPtr), GetType(IntPtr)}, Nothing)
        Return If(CBool(post.Invoke(Nothing, {hWnd, [Enum].ToObject(sMsgType, message), wParam, lParam})), 1, 0)
    End Function

End Class

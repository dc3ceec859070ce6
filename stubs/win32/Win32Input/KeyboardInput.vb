' Stand-in for Windows' input queue (outside code: user32.dll's keyboard hooks, SendInput and
' PostMessage), the managed half of stubs/win32/user32.c. Under Mono there is no Windows input
' queue: the keys and posted messages live in Mono's WinForms message queue. libuser32.so loads this
' assembly the first time a keyboard hook is set or input is sent and calls Install, which hands it
' the entry points below. From then on every key message the message loop takes (Application.Run,
' a modal loop, DoEvents) passes the hooks first, as on Windows: user32's hook procedures are called
' with HC_NOREMOVE and then HC_ACTION, and a message a hook consumes is dropped.
' SendInput's key events wait in an input queue of their own and go to the window that has the
' keyboard focus one at a time, as Windows hands input out: the next one is posted only when the
' previous one has been taken, and after the character message its key-down was translated into.
' PostMessageW's messages are posted to the given window. SendMessageA's message is handled at once
' by the given window (on the window's thread, a key message pre-processed first as the loop does)
' and its result comes back; a handle that is no window of this process gets 0, as Windows gives.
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
    ''' <summary>A bit Windows leaves unused in a key message's lParam: marks the input of SendInput.</summary>
    Private Const InjectedBit As Long = &H8000000L

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function PostKeyProc(ByVal message As Integer, ByVal virtualKey As Integer, ByVal lParam As IntPtr) As Integer
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function PostMessageProc(ByVal hWnd As IntPtr, ByVal message As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function SendMessageProc(ByVal hWnd As IntPtr, ByVal message As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    ''' <summary>user32.c: runs the keyboard hooks set with SetWindowsHookEx; nonzero = consumed.</summary>
    <DllImport("user32", EntryPoint:="user32_run_keyboard_hooks", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function RunKeyboardHooks(ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function

    ''' <summary>user32.c: takes the entry points it calls for SendInput and PostMessageW.</summary>
    <DllImport("user32", EntryPoint:="user32_set_input_queue", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetInputQueue(ByVal postKey As IntPtr, ByVal postMessage As IntPtr)
    End Sub

    ''' <summary>user32.c: takes the entry point it calls for SendMessageA.</summary>
    <DllImport("user32", EntryPoint:="user32_set_send_message", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetSendMessage(ByVal sendMessage As IntPtr)
    End Sub

    Private Class KeyEvent
        Public Message As Integer
        Public VirtualKey As Integer
        Public LParam As Long
    End Class

    Private Shared sInstance As KeyboardInput
    Private Shared ReadOnly sInput As New Queue(Of KeyEvent)
    Private Shared sInFlight As Boolean
    ' Kept so the thunks handed to native code stay alive.
    Private Shared ReadOnly sPostKey As PostKeyProc = AddressOf PostKey
    Private Shared ReadOnly sPostMessage As PostMessageProc = AddressOf PostMessage
    Private Shared ReadOnly sSendMessage As SendMessageProc = AddressOf SendMessage
    Private Shared ReadOnly sForms As Assembly = GetType(Form).Assembly
    Private Shared ReadOnly sXplatUI As Type = sForms.GetType("System.Windows.Forms.XplatUI")
    Private Shared ReadOnly sMsgEnum As Type = sForms.GetType("System.Windows.Forms.Msg")
    Private Shared ReadOnly sMsgStruct As Type = sForms.GetType("System.Windows.Forms.MSG")
    Private Const AnyStatic As BindingFlags = BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Called once by libuser32.so: filters the message loop and gives it the entry points.</summary>
    Public Shared Sub Install()
        If sInstance IsNot Nothing Then Return
        sInstance = New KeyboardInput
        Application.AddMessageFilter(sInstance)
        SetSendMessage(Marshal.GetFunctionPointerForDelegate(sSendMessage))
        WindowList.Register()
        SetInputQueue(Marshal.GetFunctionPointerForDelegate(sPostKey), Marshal.GetFunctionPointerForDelegate(sPostMessage))
    End Sub

    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Select Case m.Msg
            Case WM_KEYDOWN, WM_KEYUP, WM_SYSKEYDOWN, WM_SYSKEYUP
            Case Else
                Return False
        End Select
        Dim injected As Boolean = (m.LParam.ToInt64 And InjectedBit) <> 0
        If injected Then m.LParam = New IntPtr(m.LParam.ToInt64 And Not InjectedBit)
        Dim consumed As Boolean = RunKeyboardHooks(HC_NOREMOVE, m.WParam, m.LParam) <> 0 OrElse
                                  RunKeyboardHooks(HC_ACTION, m.WParam, m.LParam) <> 0
        If Not injected Then Return consumed
        If consumed OrElse m.Msg = WM_KEYUP OrElse m.Msg = WM_SYSKEYUP Then
            ' Nothing is made of a dropped key or a release, so the next input may follow at once.
            PostNext()
            Return consumed
        End If
        ' A key-down is handled here as the loop would (pre-processing, translation into a
        ' character message, dispatch), so the next input can be queued behind that character.
        Dim c As Control = Control.FromHandle(m.HWnd)
        If c Is Nothing OrElse c.PreProcessControlMessage(m) <> PreProcessControlState.MessageProcessed Then
            ' Typed ValueType, not Object: Visual Basic copies a boxed structure held in an Object
            ' on each assignment, and the fields must be set in the box that is passed on.
            Dim msg As ValueType = DirectCast(Activator.CreateInstance(sMsgStruct), ValueType)
            SetField(msg, "hwnd", m.HWnd)
            SetField(msg, "message", [Enum].ToObject(sMsgEnum, m.Msg))
            SetField(msg, "wParam", m.WParam)
            SetField(msg, "lParam", m.LParam)
            Dim args() As Object = {msg}
            sXplatUI.GetMethod("TranslateMessage", AnyStatic).Invoke(Nothing, args)
            sXplatUI.GetMethod("DispatchMessage", AnyStatic).Invoke(Nothing, args)
        End If
        PostNext()
        Return True
    End Function

    Private Shared Sub SetField(ByVal boxed As ValueType, ByVal name As String, ByVal value As Object)
        sMsgStruct.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(boxed, value)
    End Sub

    ''' <summary>A key event of SendInput: queued behind the input not yet taken.</summary>
    Private Shared Function PostKey(ByVal message As Integer, ByVal virtualKey As Integer, ByVal lParam As IntPtr) As Integer
        sInput.Enqueue(New KeyEvent With {.Message = message, .VirtualKey = virtualKey, .LParam = lParam.ToInt64 And &HFFFFFFFFL})
        If Not sInFlight Then PostNext()
        Return 1
    End Function

    ''' <summary>Hands the next queued key to the window that has the keyboard focus now.</summary>
    Private Shared Sub PostNext()
        sInFlight = False
        While sInput.Count > 0
            Dim key As KeyEvent = sInput.Dequeue()
            Dim target As IntPtr = FocusWindow()
            If target = IntPtr.Zero Then Continue While
            Dim lParam As Long = key.LParam Or InjectedBit
            If lParam > Integer.MaxValue Then lParam -= &H100000000L
            If PostMessage(target, key.Message, New IntPtr(key.VirtualKey), New IntPtr(lParam)) <> 0 Then
                sInFlight = True
                Return
            End If
        End While
    End Sub

    Private Shared Function FocusWindow() As IntPtr
        Dim focus = CType(sXplatUI.GetMethod("GetFocus", AnyStatic).Invoke(Nothing, Nothing), IntPtr)
        If focus <> IntPtr.Zero Then Return focus
        Dim active As Form = Form.ActiveForm
        If active Is Nothing Then Return IntPtr.Zero
        If active.ActiveControl IsNot Nothing Then Return active.ActiveControl.Handle
        Return active.Handle
    End Function

    ''' <summary>PostMessage: the message joins the message queue of the window's thread.</summary>
    Private Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal message As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Dim post = sXplatUI.GetMethod("PostMessage", AnyStatic, Nothing, {GetType(IntPtr), sMsgEnum, GetType(IntPtr), GetType(IntPtr)}, Nothing)
        Return If(CBool(post.Invoke(Nothing, {hWnd, [Enum].ToObject(sMsgEnum, message), wParam, lParam})), 1, 0)
    End Function

    ''' <summary>SendMessage: the window handles the message now; its result is returned. A key
    ''' message is first pre-processed, as the message loop does with a key (Mono's controls, the
    ''' list view among them, take their navigation keys there, where a Windows control takes them in
    ''' its window procedure).</summary>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal message As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        If NativeWindow.FromHandle(hWnd) Is Nothing Then Return IntPtr.Zero
        Dim c As Control = Control.FromHandle(hWnd)
        If c IsNot Nothing AndAlso c.InvokeRequired Then
            Return DirectCast(c.Invoke(New Func(Of IntPtr)(Function() SendMessage(hWnd, message, wParam, lParam))), IntPtr)
        End If
        Select Case message
            Case WM_KEYDOWN, WM_KEYUP, WM_SYSKEYDOWN, WM_SYSKEYUP
                Dim m As Message = System.Windows.Forms.Message.Create(hWnd, message, wParam, lParam)
                If c IsNot Nothing AndAlso c.PreProcessControlMessage(m) = PreProcessControlState.MessageProcessed Then Return IntPtr.Zero
        End Select
        Dim send = sXplatUI.GetMethod("SendMessage", AnyStatic, Nothing, {GetType(IntPtr), sMsgEnum, GetType(IntPtr), GetType(IntPtr)}, Nothing)
        Return CType(send.Invoke(Nothing, {hWnd, [Enum].ToObject(sMsgEnum, message), wParam, lParam}), IntPtr)
    End Function

End Class

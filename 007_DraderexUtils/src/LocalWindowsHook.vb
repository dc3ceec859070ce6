Imports System.Runtime.InteropServices

''' <summary>
''' The data of one hook call: the hook code and the message's wParam and lParam. A handler sets
''' consumed to True to keep the message from reaching its window.
''' </summary>
Public Class HookEventArgs
    Inherits EventArgs

    Public hHookCode As Integer
    Public wParam As IntPtr
    Public lParam As IntPtr
    Public consumed As Boolean
End Class

''' <summary>
''' A Windows hook (SetWindowsHookEx) on the thread that creates it. It is installed when the
''' object is made; each call of the hook raises HookInvoked, and a handler that sets
''' e.consumed swallows the message. Uninstall removes it.
''' </summary>
Public Class LocalWindowsHook

    Public Enum HookType As Integer
        WH_JOURNALRECORD = 0
        WH_JOURNALPLAYBACK = 1
        WH_KEYBOARD = 2
        WH_GETMESSAGE = 3
        WH_CALLWNDPROC = 4
        WH_CBT = 5
        WH_SYSMSGFILTER = 6
        WH_MOUSE = 7
        WH_HARDWARE = 8
        WH_DEBUG = 9
        WH_SHELL = 10
        WH_FOREGROUNDIDLE = 11
        WH_CALLWNDPROCRET = 12
        WH_KEYBOARD_LL = 13
        WH_MOUSE_LL = 14
    End Enum

    Public Delegate Function HookProc(ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    Public Delegate Sub HookEventHandler(ByVal sender As Object, ByVal e As HookEventArgs)

    Public Event HookInvoked As HookEventHandler

    Private Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As HookType, ByVal lpfn As HookProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hhk As IntPtr) As Integer
    Private Declare Function CallNextHookEx Lib "user32" (ByVal hhk As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    Private ReadOnly mHookType As HookType
    ''' <summary>
    ''' Kept in a field so the delegate handed to Windows is not collected while the hook is set.
    ''' </summary>
    Private ReadOnly mFilterFunc As HookProc
    Private mHook As IntPtr = IntPtr.Zero

    Public Sub New(ByVal hook As HookType)
        mHookType = hook
        mFilterFunc = New HookProc(AddressOf CoreHookProc)
        Install()
    End Sub

    Public ReadOnly Property IsInstalled() As Boolean
        Get
            Return mHook <> IntPtr.Zero
        End Get
    End Property

    ''' <summary>
    ''' Sets the hook on the current thread; does nothing when it is already set.
    ''' </summary>
    Public Sub Install()
        If mHook <> IntPtr.Zero Then Exit Sub
#Disable Warning BC40000 ' GetCurrentThreadId is the id Windows hooks are set for
        mHook = SetWindowsHookEx(mHookType, mFilterFunc, IntPtr.Zero, AppDomain.GetCurrentThreadId())
#Enable Warning BC40000
    End Sub

    Public Sub Uninstall()
        If mHook = IntPtr.Zero Then Exit Sub
        UnhookWindowsHookEx(mHook)
        mHook = IntPtr.Zero
    End Sub

    ''' <summary>
    ''' Negative codes go straight on to the next hook, as Windows requires. A nonzero return
    ''' keeps the message from its window.
    ''' </summary>
    Private Function CoreHookProc(ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        If code < 0 Then Return CallNextHookEx(mHook, code, wParam, lParam)

        Dim e As New HookEventArgs()
        e.hHookCode = code
        e.wParam = wParam
        e.lParam = lParam
        RaiseEvent HookInvoked(Me, e)
        If e.consumed Then Return 1
        Return CallNextHookEx(mHook, code, wParam, lParam)
    End Function

End Class

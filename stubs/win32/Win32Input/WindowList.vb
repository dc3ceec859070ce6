' Stand-in for Windows' window list and stock icons (outside code: user32.dll's EnumWindows,
' GetWindowTextA, BringWindowToTop and LoadIconA), the managed half of stubs/win32/user32.c, which
' libuser32.so registers along with KeyboardInput. Under Mono the windows this process owns are its
' WinForms forms: the top-level ones are listed topmost first (the active form, then the others
' from the most recently opened), a window's text is its control's Text, and raising one brings it
' to the front on its own thread. The stock icons (IDI_*) are System.Drawing's SystemIcons, whose
' handle is the icon handle Icon.FromHandle takes under Mono.
Imports System.Runtime.InteropServices
Imports System.Text

Public NotInheritable Class WindowList

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function ListWindowsProc(ByVal list As IntPtr, ByVal max As Integer) As Integer
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function WindowTextProc(ByVal hWnd As IntPtr, ByVal buffer As IntPtr, ByVal max As Integer) As Integer
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function RaiseWindowProc(ByVal hWnd As IntPtr) As Integer
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function StockIconProc(ByVal id As Integer) As IntPtr

    ''' <summary>user32.c: takes the entry points it calls for the window list and the stock icons.</summary>
    <DllImport("user32", EntryPoint:="user32_set_windows", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetWindows(ByVal listWindows As IntPtr, ByVal windowText As IntPtr, ByVal raiseWindow As IntPtr, ByVal stockIcon As IntPtr)
    End Sub

    ' Kept so the thunks handed to native code stay alive.
    Private Shared ReadOnly sListWindows As ListWindowsProc = AddressOf ListWindows
    Private Shared ReadOnly sWindowText As WindowTextProc = AddressOf WindowText
    Private Shared ReadOnly sRaiseWindow As RaiseWindowProc = AddressOf RaiseWindow
    Private Shared ReadOnly sStockIcon As StockIconProc = AddressOf StockIcon

    ''' <summary>Called from KeyboardInput.Install, when libuser32.so loads the managed half.</summary>
    Friend Shared Sub Register()
        SetWindows(Marshal.GetFunctionPointerForDelegate(sListWindows), Marshal.GetFunctionPointerForDelegate(sWindowText),
                   Marshal.GetFunctionPointerForDelegate(sRaiseWindow), Marshal.GetFunctionPointerForDelegate(sStockIcon))
    End Sub

    ''' <summary>The top-level windows that exist, topmost first; returns how many were written.</summary>
    Private Shared Function ListWindows(ByVal list As IntPtr, ByVal max As Integer) As Integer
        Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.TopLevel AndAlso f.IsHandleCreated).Reverse().ToList()
        Dim active As Form = Form.ActiveForm
        If active IsNot Nothing AndAlso forms.Remove(active) Then forms.Insert(0, active)
        Dim count As Integer = Math.Min(forms.Count, max)
        For i As Integer = 0 To count - 1
            Marshal.WriteIntPtr(list, i * IntPtr.Size, forms(i).Handle)
        Next
        Return count
    End Function

    ''' <summary>GetWindowTextA: at most max - 1 characters and a NUL; returns the characters copied.</summary>
    Private Shared Function WindowText(ByVal hWnd As IntPtr, ByVal buffer As IntPtr, ByVal max As Integer) As Integer
        Dim c As Control = Control.FromHandle(hWnd)
        If c Is Nothing Then Return 0
        Dim text As String = If(c.Text, "")
        If text.Length > max - 1 Then text = text.Substring(0, max - 1)
        Dim bytes() As Byte = Encoding.Default.GetBytes(text)
        Marshal.Copy(bytes, 0, buffer, bytes.Length)
        Marshal.WriteByte(buffer, bytes.Length, 0)
        Return text.Length
    End Function

    ''' <summary>BringWindowToTop: the window goes to the front of its siblings, a form over the others.</summary>
    Private Shared Function RaiseWindow(ByVal hWnd As IntPtr) As Integer
        Dim c As Control = Control.FromHandle(hWnd)
        If c Is Nothing Then Return 0
        If c.InvokeRequired Then
            c.Invoke(New Action(AddressOf c.BringToFront))
        Else
            c.BringToFront()
        End If
        Return 1
    End Function

    ''' <summary>LoadIcon(NULL, IDI_*): the stock icon's handle, zero for a number that names none.</summary>
    Private Shared Function StockIcon(ByVal id As Integer) As IntPtr
        Dim icon As Icon
        Select Case id
            Case 32512 : icon = SystemIcons.Application    ' IDI_APPLICATION
            Case 32513 : icon = SystemIcons.Error          ' IDI_HAND (IDI_ERROR)
            Case 32514 : icon = SystemIcons.Question       ' IDI_QUESTION
            Case 32515 : icon = SystemIcons.Warning        ' IDI_EXCLAMATION (IDI_WARNING)
            Case 32516 : icon = SystemIcons.Information    ' IDI_ASTERISK (IDI_INFORMATION)
            Case 32517 : icon = SystemIcons.WinLogo        ' IDI_WINLOGO
            Case 32518 : icon = SystemIcons.Shield         ' IDI_SHIELD
            Case Else : Return IntPtr.Zero
        End Select
        Return icon.Handle
    End Function

End Class

' Stand-in for Windows' message box (outside code: user32.dll's MessageBoxExA), the managed half of
' stubs/win32/user32.c: libuser32.so calls Install when it loads this assembly and then shows each
' MessageBoxExA box here, as a WinForms message box with the buttons, icon and default button the
' uType flags name, and answers with the ID of the button the user picked (IDOK 1 ... IDNO 7, the
' values of DialogResult).
Imports System.Runtime.InteropServices

Public NotInheritable Class MessageBoxes

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Function ShowProc(<MarshalAs(UnmanagedType.LPStr)> ByVal text As String, <MarshalAs(UnmanagedType.LPStr)> ByVal caption As String, ByVal type As Integer) As Integer

    ''' <summary>user32.c: takes the entry point MessageBoxExA calls.</summary>
    <DllImport("user32", EntryPoint:="user32_set_message_box", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetMessageBox(ByVal showMessageBox As IntPtr)
    End Sub

    ' Kept so the thunk handed to native code stays alive.
    Private Shared ReadOnly sShow As ShowProc = AddressOf Show

    Private Sub New()
    End Sub

    Public Shared Sub Install()
        SetMessageBox(Marshal.GetFunctionPointerForDelegate(sShow))
    End Sub

    Private Shared Function Show(ByVal text As String, ByVal caption As String, ByVal type As Integer) As Integer
        Dim buttons() As MessageBoxButtons = {MessageBoxButtons.OK, MessageBoxButtons.OKCancel, MessageBoxButtons.AbortRetryIgnore,
                                              MessageBoxButtons.YesNoCancel, MessageBoxButtons.YesNo, MessageBoxButtons.RetryCancel}
        Dim icons() As MessageBoxIcon = {MessageBoxIcon.None, MessageBoxIcon.Error, MessageBoxIcon.Question, MessageBoxIcon.Warning, MessageBoxIcon.Information}
        Dim buttonSet As Integer = type And &HF
        Dim icon As Integer = (type >> 4) And &HF
        Dim defaultButton As Integer = (type >> 8) And &HF
        Dim answer As DialogResult = MessageBox.Show(Form.ActiveForm, text.TrimEnd(ChrW(0)), caption.TrimEnd(ChrW(0)),
                                                     If(buttonSet < buttons.Length, buttons(buttonSet), MessageBoxButtons.OK),
                                                     If(icon < icons.Length, icons(icon), MessageBoxIcon.None),
                                                     If(defaultButton = 1, MessageBoxDefaultButton.Button2, If(defaultButton = 2, MessageBoxDefaultButton.Button3, MessageBoxDefaultButton.Button1)))
        Return CInt(answer)
    End Function

End Class

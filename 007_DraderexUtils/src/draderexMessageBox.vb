''' <summary>
''' Shows a native Win32 message box through the ANSI MessageBoxExA entry point and returns the
''' pressed button as an mbRetFlags value. The button set, icon, default button and modality are
''' chosen by Or-ing mbFlags values into UTypeFlags. For example, YESNO Or ICONQUESTION = 4 + 32 =
''' 36, and pressing Yes then returns YES (6).
''' </summary>
Public Class draderexMessageBox
    Private Declare Function MessageBoxEx Lib "user32" Alias "MessageBoxExA" (ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal uType As Integer, ByVal wLanguageId As Integer) As Integer
    Enum mbFlags
        ABORTRETRYIGNORE = 2
        OK = 0
        OKCANCEL = 1
        YESNO = 4
        YESNOCANCEL = 3
        RETRYCANCEL = 5
        CANCELTRYCONTINUE = 6
        ICONASTERISK = 64
        ''' <summary>
        ''' Several members share a value: ICONERROR, ICONHAND and ICONSTOP are all 16, so they
        ''' select the same icon.
        ''' </summary>
        ICONERROR = 16
        ICONEXCLAMATION = 48
        ICONHAND = 16
        ICONINFORMATION = 64
        ICONMASK = 240
        ICONQUESTION = 32
        ICONSTOP = 16
        ICONWARNING = 48
        DEFBUTTON1 = 0
        DEFBUTTON2 = 256
        DEFBUTTON3 = 512
        DEFBUTTON4 = 768
        APPLMODAL = 0
        SYSTEMMODAL = 4096
        TASKMODAL = 8192
        DEFAULT_DESKTOP_ONLY = 131072
        HELP = 16384
        RIGHT = 524288
        RTLREADING = 1048576
        SERVICE_NOTIFICATION = 2097152
        SERVICE_NOTIFICATION_NT3X = 262144
        SETFOREGROUND = 65536
        TOPMOST = 262144
        COMPOSITE = 2
        DEFMASK = 3840
        ERR_INVALID_CHARS = 8
        FUNC = 16384
        MISCMASK = 49152
        MODEMASK = 12288
        NOFOCUS = 32768
        PRECOMPOSED = 1
        TYPEMASK = 15
        USEGLYPHCHARS = 4
        USERICON = 128
    End Enum
    Enum mbRetFlags
        ABORT = 3
        CANCEL = 2
        IGNORE = 5
        NO = 7
        OK = 1
        RETRY = 4
        YES = 6
        IDYES = YES
    End Enum
    Const LANG_ENGLISH As Integer = 9

    Public Function MsgBox( _
        ByVal Handle As Integer, _
        ByVal Text As String, _
        ByVal Caption As String, _
        ByVal UTypeFlags As Integer _
        ) As mbRetFlags
        Try
            ' A terminating null is appended only when it is missing, so it is never doubled.
            If Text.EndsWith(vbNullChar) = False Then Text &= vbNullChar
            If Caption.EndsWith(vbNullChar) = False Then Caption &= vbNullChar
            MsgBox = MessageBoxEx( _
                Handle, _
                Text, _
                Caption, _
                UTypeFlags, _
                LANG_ENGLISH _
            )
        Catch ex As Exception
            ' On any failure, including a Nothing Text or Caption, an assertion fails and the
            ' function returns 0, which matches no mbRetFlags member.
            Trace.Assert(False, "An error occurred displaying the draderexMessagebox.")
        End Try
    End Function
End Class

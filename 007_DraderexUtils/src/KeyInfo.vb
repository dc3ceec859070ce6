''' <summary>
''' One key-down seen by the keyboard hook: the message, the modifier chord held with it, its
''' scan code and flags, and whether the hook swallowed it (Consumed) so it must be replayed.
''' </summary>
Public Class KeyInfo

    Public Enum KeyChordsEnum
        None
        ShiftKey
        ControlKey
        AltKey
        ShiftKeyAndControlKey
        ShiftKeyAndAltKey
        ControlKeyAndAltKey
        ShiftKeyAndControlKeyAndAltKey
    End Enum

    ''' <summary>
    ''' Bit 30 of a keyboard message's lParam: the key was up or already down before this message.
    ''' </summary>
    Public Enum PreviousKeyStateEnum
        UP
        Down
    End Enum

    ''' <summary>
    ''' The wParam (virtual-key code) and lParam (repeat count, scan code and flags) of a keyboard
    ''' hook call.
    ''' </summary>
    Public Class HookWindowsMessage
        Private mWParam As IntPtr
        Private mLParam As IntPtr

        Public Sub New(ByVal e As HookEventArgs)
            mWParam = e.wParam
            mLParam = e.lParam
        End Sub

        ''' <summary>
        ''' A message object of its own for this hook call, which may be kept after the call.
        ''' </summary>
        Public Function AllocateHookMessage(ByVal e As HookEventArgs) As HookWindowsMessage
            Return New HookWindowsMessage(e)
        End Function

        Public ReadOnly Property WParam() As IntPtr
            Get
                Return mWParam
            End Get
        End Property

        Public ReadOnly Property LParam() As IntPtr
            Get
                Return mLParam
            End Get
        End Property
    End Class

    Public Property HookWindowMessage As HookWindowsMessage
    Public Property KeyChords As KeyChordsEnum = KeyChordsEnum.None
    Public Property PreviouseKeyState As PreviousKeyStateEnum
    Public Property ScanCode As Integer
    Public Property CapsLock As Boolean
    Public Property Consumed As Boolean
    Public Property ExtenedKey As Boolean

End Class

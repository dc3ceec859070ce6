''' <summary>
''' Summary description for Keyboard.
''' </summary>
Public Class Keyboard
Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer
''' <summary>
''' Fills the structure with the current state of all 256 virtual keys, one byte per key, indexed by
''' virtual-key code.
''' </summary>
Private Declare Function GetKeyboardState Lib "user32" (ByRef kbArray As KeyboardBytes) As Integer
Private Declare Function SetKeyboardState Lib "user32" (ByRef kbArray As KeyboardBytes) As Integer
Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
Private Const VK_CAPITAL As Integer = &H14
Private Const VK_NUMLOCK As Integer = &H90
Private Const VK_SCROLL As Integer = &H91
Private Const VK_USED As Integer = VK_SCROLL
Private Shared CapsLock As Boolean
Private Shared kbOld As KeyboardBytes
Public Structure KeyboardBytes
''' <summary>
''' The array is marshalled inline as exactly 256 unsigned bytes, matching the buffer that
''' GetKeyboardState and SetKeyboardState expect.
''' </summary>
<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256, _
    ArraySubType:=System.Runtime.InteropServices.UnmanagedType.U1)> _
Public kbByte() As Byte
End Structure
Private Shared kbArray As KeyboardBytes
Private Function GetKeyboardInfo() As KeyboardBytes
GetKeyboardState(kbArray)
End Function
Public Shared Function GetCapsState() As Boolean
    ' Reads into the shared kbArray, so every caller overwrites the same buffer.
    GetKeyboardState(kbArray)
    ' Caps Lock counts as on only for the exact byte values 1 (toggled on) or &H81 (toggled on
    ' while the key is held down).
    If (kbArray.kbByte(VK_CAPITAL) = 1 Or kbArray.kbByte(VK_CAPITAL) = &H81) Then
        Return True
    Else
        Return False
    End If
End Function
End Class

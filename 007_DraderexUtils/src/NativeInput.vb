Imports System.Runtime.InteropServices

''' <summary>
''' SendInput and its INPUT structure, to put keystrokes into the input stream as if typed.
''' </summary>
Public Class NativeInput

    Public Enum InputType As Integer
        Mouse = 0
        Keyboard = 1
        Hardware = 2
    End Enum

    <Flags()>
    Public Enum KEYEVENTF As Integer
        EXTENDEDKEY = &H1
        KEYUP = &H2
        UNICODE = &H4
        SCANCODE = &H8
    End Enum

    <StructLayout(LayoutKind.Sequential)>
    Public Structure KEYBDINPUT
        Public wVk As Short
        Public wScan As Short
        Public dwFlags As KEYEVENTF
        Public time As Integer
        Public dwExtraInfo As IntPtr
    End Structure

    ''' <summary>
    ''' A keyboard INPUT. Windows' INPUT is a union whose largest member (the mouse input) is 8
    ''' bytes longer than KEYBDINPUT; the padding makes Marshal.SizeOf give sizeof(INPUT), which
    ''' SendInput checks.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure INPUT
        Public dwType As InputType
        Public ki As KEYBDINPUT
        Private padding As Long
    End Structure

    ''' <summary>
    ''' Returns the number of events put into the input stream.
    ''' </summary>
    Public Declare Function SendInput Lib "user32" (ByVal nInputs As Integer, ByRef pInputs As INPUT, ByVal cbSize As Integer) As Integer

End Class

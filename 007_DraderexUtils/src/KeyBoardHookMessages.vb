''' <summary>
''' The Windows virtual-key codes the keyboard hook tests.
''' </summary>
Public Class KeyBoardHookMessages
    Public Const VK_TAB As Integer = &H9
    Public Const VK_RETURN As Integer = &HD
    Public Const VK_SHIFT As Integer = &H10
    Public Const VK_CONTROL As Integer = &H11
    Public Const VK_MENU As Integer = &H12
    Public Const VK_CAPITAL As Integer = &H14
    Public Const VK_ESCAPE As Integer = &H1B
    Public Const VK_NUMPAD0 As Integer = &H60
    Public Const VK_F1 As Integer = &H70
    Public Const VK_F12 As Integer = &H7B
    Public Const VK_PACKET As Integer = &HE7
End Class

''' <summary>
''' Signature for a callback that takes an integer window handle and parameter and returns Boolean.
''' </summary>
Public Delegate Function CallBack(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean

''' <summary>
''' Holds a public Windows message constant shared across the program.
''' </summary>
Module modMain
	
	''' <summary>
	''' Win32 message asking a window to close; hex 10 is 16.
	''' </summary>
	Public Const WM_CLOSE As Long = &H10
End Module

''' <summary>
''' Entry point, marked single-threaded apartment for Windows Forms; its body is empty.
''' </summary>
Friend Module Main

    <STAThread()> _
    Public Sub Main()
    End Sub

End Module

' Test helper (not part of the product): the client started as ZalsaVio's modMain.Main starts it once
' its install check has passed, with the handlers Main sets up before that check (its
' own GlobalExceptionHandler and GlobalThreadHandler): the current directory set to the program's
' folder, error logging started, visual styles on, then modMain.RunClient, which runs mdiMain with
' this process's own command line as the user's arguments. The COBOL runtime Main loads is not here.
'
' Standard input takes probe commands (ClientProbe) so that the tests can see and drive the window;
' each gets one line on standard output: "= value" or "! error".
Module ClientHost

    <STAThread>
    Public Sub Main()
        ' As Main starts: its handlers of the errors that nothing else catches.
        Dim client = [Assembly].LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZalsaVio.exe"))
        Dim modMain = client.GetType("ZalsaVio.modMain", True)
        AddHandler AppDomain.CurrentDomain.UnhandledException, DirectCast([Delegate].CreateDelegate(GetType(UnhandledExceptionEventHandler), modMain, "GlobalExceptionHandler"), UnhandledExceptionEventHandler)
        AddHandler Application.ThreadException, DirectCast([Delegate].CreateDelegate(GetType(ThreadExceptionEventHandler), modMain, "GlobalThreadHandler"), ThreadExceptionEventHandler)

        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Draderex.Utils.GarreFenDlg.StartErrorLogging()
        Draderex.Utils.GarreFenDlg.LogMessage("Starting Client, Version " & Application.ProductVersion)
        Application.EnableVisualStyles()
        ModalDialogs.Watch()

        Dim probe As New Thread(AddressOf ClientProbe.Serve) With {.IsBackground = True}
        probe.Start()

        modMain.GetMethod("RunClient").Invoke(Nothing, Nothing)
        Console.Out.WriteLine("ENDED")
        Console.Out.Flush()
    End Sub

End Module

' Test helper (not part of the product): the client started as ZalsaVio's modMain.Main starts it once
' its install check has passed (DESIGN.md §4): the current directory set to the program's folder,
' error logging started, visual styles on, then modMain.RunClient, which runs mdiMain with this
' process's own command line as the user's arguments. The COBOL runtime Main loads is not here.
'
' Standard input takes probe commands (ClientProbe) so that the tests can see and drive the window;
' each gets one line on standard output: "= value" or "! error".
Module ClientHost

    <STAThread>
    Public Sub Main()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Draderex.Utils.GarreFenDlg.StartErrorLogging()
        Draderex.Utils.GarreFenDlg.LogMessage("Starting Client, Version " & Application.ProductVersion)
        Application.EnableVisualStyles()
        ModalDialogs.Watch()

        Dim probe As New Thread(AddressOf ClientProbe.Serve) With {.IsBackground = True}
        probe.Start()

        Dim client = [Assembly].LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZalsaVio.exe"))
        client.GetType("ZalsaVio.modMain", True).GetMethod("RunClient").Invoke(Nothing, Nothing)
        Console.Out.WriteLine("ENDED")
        Console.Out.Flush()
    End Sub

End Module

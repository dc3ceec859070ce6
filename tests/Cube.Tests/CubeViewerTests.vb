Imports NorvaVan
Imports ObviTia
Imports TelvaRen

''' <summary>
''' Through the cube viewer's start, cube.exe (005 CubeMain): the sample cube given on the
''' command line opens in CubeForm and shows its grid; a changed view saved and opened again shows
''' the same layout; its Send To Excel button opens the grid in Excel; File > Exit ends the program.
''' </summary>
Public Class CubeViewerTests
    <Fact>
    Public Sub CubeExeOpensTheCubeOnItsCommandLineAndShowsItsSums()
        Dim frm As CubeForm = CubeMain.StartCubeForm({Sample})
        Assert.Equal("DRADEREX Cube - " & Sample, frm.Text)
        Dim lines() As String = GridLines(frm)
        Assert.Equal(String.Join(vbTab, "Region", "Sales", "Units", "Sales", "Units", "Sales", "Units"), lines(2))
        Assert.Equal(String.Join(vbTab, "East", N(2000), N(56), N(2450), N(67), N(4450), N(123)), lines(3))
        Assert.Equal(String.Join(vbTab, "Total by COLUMNS", N(3000), N(87), N(3950), N(101), N(6950), N(188)), lines.Last())
        Assert.True(frm.RebarBandChild.Visible)
        Assert.False(TelvaRenMDIChildForm.mtbbMainSave.Enabled)
        ' File > Exit, the File menu's last item, closes the cube and with it the program's window.
        Dim host As Form = frm.MdiParent
        frm.Menu.MenuItems(0).MenuItems.Cast(Of MenuItem)().Last().PerformClick()
        Assert.True(WaitFor(Function() host.IsDisposed, 5000))
    End Sub

    <Fact>
    Public Sub ViewChangedAndSavedOpensAgainWithTheSameLayout()
        Dim frm As CubeForm = CubeMain.StartCubeForm({Sample})
        MoveDimension(frm, "Product", "Rows")
        ' The change reaches the form: its Save button is enabled for the changed view.
        Assert.True(TelvaRenMDIChildForm.mtbbMainSave.Enabled)
        Dim changed() As String = GridLines(frm)
        Assert.Equal(String.Join(vbTab, "East", "Gadgets", N(800), N(16), N(950), N(19), N(1750), N(35)), changed(3))
        Dim view As String = Path.Combine(Path.GetTempPath(), "CubeViewerTest.zcd")
        Find(Of DRADEREXCubeControl)(frm).SaveMap(view)
        frm.MdiParent.Close()

        Dim again As CubeForm = CubeMain.StartCubeForm({view})
        Assert.Equal("DRADEREX Cube View - " & view, again.Text)
        Assert.Equal(changed, GridLines(again))
        Assert.False(TelvaRenMDIChildForm.mtbbMainSave.Enabled)
        again.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub SendToExcelButtonOpensTheGridInExcel()
        Dim frm As CubeForm = CubeMain.StartCubeForm({Sample})
        Dim before As Integer = Excel.Application.Running.Length
        ClickToolbarButton(frm, 2)
        Dim opened As Excel.Application = Excel.Application.Running.Skip(before).Single()
        Assert.True(opened.Visible)
        Assert.Equal(GridLines(frm), opened.Workbooks.Single().Rows)
        frm.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub SendToBelreLinButtonOpensTheExportedReportInTheViewer()
        Dim frm As CubeForm = CubeMain.StartCubeForm({Sample})
        ClickToolbarButton(frm, 3)
        ' The viewer, a program of its own, names the report it has opened in its window's title.
        Const Caption As String = "DRADEREX Report Viewer - "
        Dim title As String = ""
        Assert.True(WaitFor(Function()
                                Using xdotool As Process = Process.Start(New ProcessStartInfo("xdotool", "search --name ""^" & Caption & ".*\.arf$"" getwindowname") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                                    title = xdotool.StandardOutput.ReadToEnd().Trim()
                                    xdotool.WaitForExit()
                                End Using
                                Return title.Length > 0
                            End Function, 60000), "BelreLin shows no report")
        Dim arf As String = title.Substring(Caption.Length)
        Assert.Equal("PGAMS Cube Report", File.ReadLines(arf).First())
        For Each viewer As Process In Process.GetProcesses()
            Try
                If File.ReadAllText("/proc/" & viewer.Id & "/cmdline").Contains(arf) Then viewer.Kill()
            Catch ex As IOException
                ' A process that has just ended.
            End Try
        Next
        frm.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub FileThatIsNoCubeDroppedOnTheViewerLeavesTheOpenCube()
        Dim frm As CubeForm = CubeMain.StartCubeForm({Sample})
        Dim bad As String = Path.Combine(Path.GetTempPath(), "CubeViewerTestDropped.yac")
        File.WriteAllText(bad, "not a cube")
        Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {bad}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        GetType(CubeForm).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {drop})
        Assert.Equal("DRADEREX Cube - " & Sample, frm.Text)
        frm.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub CubeExeOnAFileThatIsNoCubeShowsTheErrorDialog()
        Dim bad As String = Path.Combine(Path.GetTempPath(), "CubeViewerTestBad.yac")
        File.WriteAllText(bad, "not a cube")
        Dim program As New Threading.Thread(Sub() CubeMain.Main({bad}))
        program.SetApartmentState(Threading.ApartmentState.STA)
        program.IsBackground = True
        program.Start()
        Dim dialog As Draderex.Utils.GarreFenFrm = Nothing
        Assert.True(WaitFor(Function()
                                dialog = Application.OpenForms.OfType(Of Draderex.Utils.GarreFenFrm)().FirstOrDefault(Function(f) f.Visible)
                                Return dialog IsNot Nothing
                            End Function, 20000), "no error dialog")
        Assert.Equal("Open Draderex Cube Error!", dialog.ErrString)
        Dim host As Form = Draderex.Utils.cUtils.MdiMainForm
        host.Invoke(New Action(Sub() host.Close()))
        Assert.True(program.Join(10000))
    End Sub
End Class

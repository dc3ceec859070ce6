Imports System.Globalization
Imports AxPivotCubeXLib
Imports ObviTia

''' <summary>
''' The cube viewer: 035's cube control on the PivotCubeX stand-in with the sample cube that
''' ships in bin/, exporting it as a DRADEREX report.
''' </summary>
Public Class CubeTests
    Private Shared Function NewCube() As DRADEREXCubeControl
        Dim frm As New Form With {.Width = 900, .Height = 500}
        Dim cube As New DRADEREXCubeControl With {.Dock = DockStyle.Fill}
        frm.Controls.Add(cube)
        frm.Show()
        Return cube
    End Function

    <Fact>
    Public Sub ReportExportWritesTheGridAsAnArfReport()
        Dim cube As DRADEREXCubeControl = NewCube()
        cube.LoadCube(Sample)
        Dim arf As String = Path.Combine(Path.GetTempPath(), "CubeTest.arf")
        cube.ExportToDRADEREXReport(arf)
        Dim lines() As String = File.ReadAllLines(arf)
        Assert.Equal("PGAMS Cube Report", lines(0))
        Assert.Matches("^01 +\*-+Year-+\* \*-+Total by ROWS-+\* $", lines(3))
        Assert.StartsWith("01`ENDHEAD", lines(6))
        Assert.Matches("^01East +" & Text.RegularExpressions.Regex.Escape(N(2000)) & " +56 ", lines(8))
        Assert.Contains(lines, Function(l) l.StartsWith("01Total by COLUMNS "))
    End Sub

    <Fact>
    Public Sub ReportTooWideForThePrinterIsRefusedAndLeavesNoFile()
        Dim wide As String = Path.Combine(Path.GetTempPath(), "CubeTestWide.yac")
        File.WriteAllLines(wide, {"PivotCubeX cube", "Dimensions=Customer,Month", "Measures=Sales", "Rows=Customer", "Columns=Month"}.
                           Concat(Enumerable.Range(1, 60).Select(Function(m) "Someone," & m & ",123456")))
        Dim cube As DRADEREXCubeControl = NewCube()
        cube.LoadCube(wide)
        Dim arf As String = Path.Combine(Path.GetTempPath(), "CubeTestWide.arf")
        File.Delete(arf)
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() cube.ExportToDRADEREXReport(arf))
        Assert.Contains("The maximum is 270", ex.Message)
        Assert.False(File.Exists(arf))
    End Sub

    <Fact>
    Public Sub CubeFileThatCannotBeReadIsReportedByName()
        Dim bad As String = Path.Combine(Path.GetTempPath(), "CubeTestBad.yac")
        File.WriteAllText(bad, "not a cube")
        Dim cube As DRADEREXCubeControl = NewCube()
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() cube.LoadCube(bad))
        Assert.Equal("Error loading cube file: " & bad, ex.Message)
    End Sub
End Class

''' <summary>The sample cube, and the grid read and driven as the user sees it.</summary>
Friend Module CubeGrid
    Public ReadOnly Sample As String = Path.Combine(Application.StartupPath, "sample.yac")

    Public Function Find(Of T As Control)(ByVal parent As Control) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then Return CType(child, T)
            Dim found As T = Find(Of T)(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>The grid as the cube shows it, one tab separated line a row.</summary>
    Public Function GridLines(ByVal parent As Control) As String()
        Dim grid = Find(Of AxPivotCubeX)(parent).Grid
        Return Enumerable.Range(0, grid.RowCount).Select(Function(r) String.Join(vbTab, Enumerable.Range(0, grid.ColumnCount).Select(Function(c) grid.Cells(c, r)))).ToArray()
    End Function

    ''' <summary>Moves a dimension the way the user does, by its button on the cube's toolbars.</summary>
    Public Sub MoveDimension(ByVal parent As Control, ByVal strDimension As String, ByVal strTo As String)
        Dim strips = Find(Of AxPivotCubeX)(parent).Controls(0).Controls.OfType(Of ToolStrip)()
        Dim button = strips.SelectMany(Function(s) s.Items.OfType(Of ToolStripDropDownButton)()).First(Function(b) b.Text = strDimension)
        button.DropDownItems(strTo).PerformClick()
    End Sub

    ''' <summary>Clicks a button of the cube viewer's own toolbar, as the mouse does.</summary>
    Public Sub ClickToolbarButton(ByVal frm As Form, ByVal index As Integer)
        Dim bar As ObviTia.CubeToolbar = Find(Of ObviTia.CubeToolbar)(frm.MdiParent)
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(bar, {New ToolBarButtonClickEventArgs(bar.Buttons(index))})
    End Sub

    ''' <summary>Waits up to ms milliseconds for the condition, letting this thread's windows work.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If sw.ElapsedMilliseconds > ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>A number as the grid shows it.</summary>
    Public Function N(ByVal dblValue As Double) As String
        Return dblValue.ToString("#,##0.##", CultureInfo.CurrentCulture)
    End Function
End Module

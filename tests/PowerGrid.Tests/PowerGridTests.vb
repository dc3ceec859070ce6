''' <summary>
''' PowerGrid.exe (021 frmPowerGrid and its grid SoltaVel.PowerGrid) with a CSV file given on
''' its command line, worked through the form's menus.
''' </summary>
Public Class PowerGridTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PowerGridTests")

    Private Shared ReadOnly Sales() As String = {
        "Region,Rep,Product,Units,Amount",
        "East,Adams,Widgets,10,120.50",
        "West,Baker,Gadgets,4,80.00",
        "East,Clark,Gadgets,7,140.25",
        "North,""Dunn, Jr."",Widgets,12,144.00",
        "West,Baker,Widgets,3,36.00",
        "East,Adams,Gizmos,5,",
        "North,Evans,Gizmos,9,99.99"}

    ' Columns: 0 row headings, 1 outline tree, then the file's.
    Private Const Region As Integer = 2, Rep As Integer = 3, Product As Integer = 4, Units As Integer = 5, Amount As Integer = 6

    Private Shared Function SalesFile() As String
        Directory.CreateDirectory(Folder)
        Dim f As String = Path.Combine(Folder, "sales.csv")
        File.WriteAllLines(f, Sales)
        Return f
    End Function

    <Fact>
    Public Sub LoadsItsArgumentSortsGroupsFiltersHidesAndSavesWhatLoadsAgainUnchanged()
        Dim saved As String = Path.Combine(Folder, "saved.csv"), again As String = Path.Combine(Folder, "again.csv")
        Using run As New PowerGridRun(SalesFile())
            run.OnUI(Sub()
                         Assert.Equal(8, run.Grid.Rows.Count)
                         Assert.Equal("Region|Rep|Product|Units|Amount", run.Shown()(0))
                         Assert.Equal("Row 1 of 7", run.Form.Controls.Find("lblStatus", True)(0).Text)

                         ' Units, descending: numbers sort by value.
                         run.SelectColumns(Units, Units)
                         run.Menu("mnuSortDesc").PerformClick()
                         Assert.Equal({"12", "10", "9", "7", "5", "4", "3"}, run.Shown().Skip(1).Select(Function(l) l.Split("|"c)(3)).ToArray())

                         ' Grouped by Region: a subtotal above each region and a grand total, that add up.
                         run.SelectColumns(Region, Region)
                         run.Menu("mnuOptionsGroupAsc").PerformClick()
                         Assert.True(run.Form.ToolBar1.Buttons(2).Enabled)
                         Dim east() As String = {"|Total for East|||22|260.75", "|East|Adams|Widgets|10|120.50", "|East|Clark|Gadgets|7|140.25", "|East|Adams|Gizmos|5|"}
                         Assert.Equal({"Grand Total||||50|620.74"}.Concat(east).Concat(
                                      {"|Total for North|||21|243.99", "|North|Dunn, Jr.|Widgets|12|144.00", "|North|Evans|Gizmos|9|99.99",
                                       "|Total for West|||7|116.00", "|West|Baker|Gadgets|4|80.00", "|West|Baker|Widgets|3|36.00"}), run.Shown().Skip(1))

                         ' Filtered by the example of an East row: the totals follow.
                         run.Grid.Select(4, Region)
                         run.Menu("mnuFilterbyExample").PerformClick()
                         Assert.True(run.Menu("mnuFilterOff").Enabled)
                         Assert.Equal({"Grand Total||||22|260.75"}.Concat(east), run.Shown().Skip(1))

                         run.SelectColumns(Rep, Rep)
                         run.Menu("mnuOptionsHideSelected").PerformClick()
                         Assert.False(run.Grid.Cols(Rep).Visible)
                         Assert.True(run.Form.ToolBar1.Buttons(11).Enabled)

                         ' Save writes the data: every row and column, in the grid's order, no totals.
                         run.Grid.draderexSaveToFile(saved)
                     End Sub)
            Assert.Equal({Sales(0), Sales(1), Sales(3), Sales(6), Sales(4), Sales(7), Sales(2), Sales(5)}, File.ReadAllLines(saved))

            run.OnUI(Sub()
                         run.Form.OpenFile(saved)
                         Assert.Equal(8, run.Shown().Length)
                         Assert.True(run.Grid.Cols(Rep).Visible)
                         run.Grid.draderexSaveToFile(again)
                     End Sub)
            Assert.Equal(File.ReadAllBytes(saved), File.ReadAllBytes(again))
        End Using
    End Sub

    <Fact>
    Public Sub TotalSaveWithLayoutFilterOffAndReset()
        Dim layout As String = Path.Combine(Folder, "layout.csv")
        Using run As New PowerGridRun(SalesFile())
            run.OnUI(Sub()
                         ' Total Column: a grand total of the current number column.
                         run.Grid.Select(1, Amount)
                         run.Menu("mnuOptionsTotalCol").PerformClick()
                         Assert.True(run.Menu("mnuOptionsTotalCol").Checked)
                         Assert.Equal("Grand Total|||||620.74", run.Shown()(1))

                         ' Grouped (descending), shown to tree level 1 and zoomed: saved with layout as shown.
                         run.SelectColumns(Region, Region)
                         run.Menu("mnuOptionsGroupDsc").PerformClick()
                         run.Menu("mnuTreeLvl1").PerformClick()
                         run.Menu("mnuZoom150").PerformClick()
                         Assert.Equal(8.25F * 1.5F, run.Grid.Font.SizeInPoints, 2)
                         run.Grid.draderexSaveLayoutToFile(layout)

                         ' Filtered by example (Widgets), then filtering off: every row and the totals are back.
                         run.Menu("mnuTreeLvl2").PerformClick()
                         run.Grid.Select(4, Product)
                         run.Menu("mnuFilterbyExample").PerformClick()
                         Assert.Equal("Grand Total||||25|300.50", run.Shown()(1))
                         run.Menu("mnuFilterOff").PerformClick()
                         Assert.False(run.Menu("mnuFilterOff").Enabled)
                         Assert.Equal(12, run.Shown().Length)
                         Assert.Equal("Grand Total||||50|620.74", run.Shown()(1))

                         ' Reset: the file as loaded, at 100%.
                         run.Menu("mnuOptionsReset").PerformClick()
                         Assert.Equal(Sales.Select(Function(l) l.Replace("""Dunn, Jr.""", "Dunn; Jr.").Replace(","c, "|"c).Replace(";"c, ","c)), run.Shown())
                         Assert.True(run.Menu("mnuZoom100").Checked)
                         Assert.Equal(8.25F, run.Grid.Font.SizeInPoints, 2)
                     End Sub)
        End Using
        Assert.Equal({",Region,Rep,Product,Units,Amount", "Grand Total,,,,50,620.74",
                      ",Total for West,,,7,116.00", ",Total for North,,,21,243.99", ",Total for East,,,22,260.75"}, File.ReadAllLines(layout))
    End Sub

    <Fact>
    Public Sub AfterASortTheGroupMenuIsOfferedAsTheToolbarButtonIs()
        Using run As New PowerGridRun(SalesFile())
            run.OnUI(Sub()
                         run.SelectColumns(Units, Units)
                         run.Menu("mnuSortDesc").PerformClick()
                         Assert.True(run.Form.ToolBar1.Buttons(17).Enabled)
                         Assert.True(run.Menu("mnuOptionsGroupSel").Enabled)
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub PrintGivesAPageWithTheHeadingsAndRowsWhole()
        ' The default printer is cups-pdf: each job becomes a PDF in the PDF folder of the home.
        Dim spool As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim before As New HashSet(Of String)(If(Directory.Exists(spool), Directory.GetFiles(spool, "*.pdf"), New String() {}))
        Dim shown() As String
        Using run As New PowerGridRun(SalesFile())
            shown = run.Shown()
            run.Form.BeginInvoke(New Action(Sub() run.Menu("mnuFilePrintGrid").PerformClick()))
            ' The print dialog, answered OK for the default printer.
            Dim dialog As Form = Nothing
            Dim sw As Stopwatch = Stopwatch.StartNew()
            While dialog Is Nothing AndAlso sw.ElapsedMilliseconds < 20000
                Threading.Thread.Sleep(100)
                dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "DialogForm" AndAlso f.Visible)
            End While
            Assert.NotNull(dialog)
            dialog.Invoke(New Action(Sub() dialog.AcceptButton.PerformClick()))

            ' Other programs may print meanwhile: the job is the new PDF holding the grid's rows.
            Dim printed As String = ""
            sw.Restart()
            While Not printed.Contains("Adams") AndAlso sw.ElapsedMilliseconds < 60000
                Threading.Thread.Sleep(500)
                For Each pdf As String In Directory.GetFiles(spool, "*.pdf").Where(Function(f) Not before.Contains(f))
                    Using pdftotext As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                        printed = pdftotext.StandardOutput.ReadToEnd()
                        pdftotext.WaitForExit()
                    End Using
                    If printed.Contains("Adams") Then Exit For
                Next
            End While
            For Each line As String In shown
                Assert.Matches(String.Join(" +", line.Split("|"c).Where(Function(c) c.Length > 0).Select(Function(c) Text.RegularExpressions.Regex.Escape(c))), printed)
            Next
        End Using
    End Sub
End Class

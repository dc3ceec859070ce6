Imports System.IO
Imports Xunit

''' <summary>The report viewer BelreLin.exe and its engine TalmeLio, on the sample report.</summary>
Public Class ReportViewerTests

    ''' <summary>/PDF: the PDF beside the report holds the report's pages with their text; the
    ''' report may be named relative to the current folder or by its absolute path.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub PdfOptionWritesTheReportBesideIt(ByVal absolute As Boolean)
        Dim report As String = ReportRun.SampleCopy()
        Dim folder As String = Path.GetDirectoryName(report)

        ReportRun.BelreLin(folder, If(absolute, report, "sample.arf"), "/PDF")

        Dim pdf As String = Path.Combine(folder, "sample.pdf")
        Assert.True(File.Exists(pdf))
        Dim expected As List(Of String()) = ReportRun.ReportPageWords(report)
        Dim written As List(Of String()) = ReportRun.PdfPageWords(pdf)
        Assert.Equal(expected.Count, written.Count)
        For p As Integer = 0 To expected.Count - 1
            Assert.Equal(expected(p), written(p))
        Next
    End Sub

    ''' <summary>/PDF with the report path still in its double quotes, as the command line keeps a
    ''' quoted path: the PDF is written beside the report all the same.</summary>
    <Fact>
    Public Sub PdfOptionTakesTheReportPathInQuotes()
        Dim report As String = ReportRun.SampleCopy()
        Dim folder As String = Path.GetDirectoryName(report)

        ReportRun.BelreLin(folder, "\""" & report & "\""", "/PDF")

        Assert.True(File.Exists(Path.Combine(folder, "sample.pdf")))
    End Sub

    ''' <summary>A quoted report path and a quoted printer name that reached the program split at their
    ''' spaces: each is joined again on its own, and the option after them is read.</summary>
    <Fact>
    Public Sub CommandLineJoinsQuotedValuesSplitAtTheirSpaces()
        Dim parsed As TalmeLio.CommandLine = Nothing
        ' A refused command line is shown in a dialog, which would wait here for a user.
        Dim parse As New Threading.Thread(Sub() parsed = New TalmeLio.CommandLine({"BelreLin.exe", """C:\My", "Reports\r.arf""", "/P", """Front", "Desk""", "/C", "2"})) With {.IsBackground = True}
        parse.Start()
        Assert.True(parse.Join(30000), "the command line was refused")
        Assert.Equal("""C:\My Reports\r.arf""", parsed.ReportPathName)
        Assert.Equal("""Front Desk""", parsed.PrinterName)
        Assert.Equal(2, parsed.Copies)
    End Sub

    ''' <summary>/P: the chosen pages go to the printer as many times as asked.</summary>
    <Fact>
    Public Sub PrintOptionPrintsThePagesAndCopiesAsked()
        Dim report As String = ReportRun.SampleCopy()

        Dim pages As List(Of String()) = ReportRun.PdfPageWords(ReportRun.PrintedPdf(
            Sub() ReportRun.BelreLin(Path.GetDirectoryName(report), "sample.arf", "/P", "PDF", "/C", "2", "/PB", "2", "/PE", "2")))
        Assert.Equal(2, pages.Count)
        For Each words As String() In pages
            Assert.Contains("Harbor", words)
            Assert.DoesNotContain("East", words)
        Next
    End Sub

    ''' <summary>/O LANDSCAPE: the pages are printed on landscape paper and laid out for it, so their
    ''' text reads whole.</summary>
    <Fact>
    Public Sub LandscapeOptionPrintsThePagesLaidOutForLandscape()
        Dim report As String = ReportRun.SampleCopy()

        Dim pdf As String = ReportRun.PrintedPdf(Sub() ReportRun.BelreLin(Path.GetDirectoryName(report), "sample.arf", "/P", "/O", "LANDSCAPE"))
        Using document As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(pdf)
            ' (Mono hands CUPS the landscape option with pages already landscape; its filters then mark the
            ' pages after the first as turned, so the first shows the paper.)
            Assert.True(document.GetPage(1).Width > document.GetPage(1).Height, "the page is not landscape")
        End Using
        ' The words as pdftotext reads them off the paper, page by page: a squeezed letter runs into its
        ' neighbours and breaks them.
        Dim read As String
        Using pdftotext As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {
                                                       .UseShellExecute = False, .RedirectStandardOutput = True})
            read = pdftotext.StandardOutput.ReadToEnd()
            pdftotext.WaitForExit()
        End Using
        Dim expected As List(Of String()) = ReportRun.ReportPageWords(report)
        Assert.Equal(expected, read.Split(ChrW(12)).Take(expected.Count).Select(Function(t) t.Split({" "c, ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)))
    End Sub

    ''' <summary>The viewer opens the report, pages forward and back, zooms, finds a word,
    ''' steps to the next and previous hit and marks it, copies the page and exports CSV by the report's columns; a file that is no
    ''' report gets the formatter's error.</summary>
    <Fact>
    Public Sub ViewerPagesZoomsFindsCopiesAndExports()
        Dim report As String = ReportRun.SampleCopy()
        Dim ini As String = Path.Combine(ReportRun.BinFolder, "AMSRVPreferences.INI")
        Dim hadIni As Boolean = File.Exists(ini)
        Dim main As BelreLin.MainForm = ReportRun.Show(Function() New BelreLin.MainForm() With {.CommandLine = New TalmeLio.CommandLine({"BelreLin.exe", report})})
        Dim viewer As TalmeLio.Viewer = ReportRun.Find(Of TalmeLio.Viewer)(main, "mViewer")
        Dim pageOfPages As Control = ReportRun.Find(Of Control)(viewer, "mtxtPageOfPages")
        Try
            main.Invoke(Sub()
                            Assert.True(viewer.ReportOpen)
                            Assert.Equal("1 of 2", pageOfPages.Text)
                            viewer.GotoNextPage()
                            Assert.Equal("2 of 2", pageOfPages.Text)
                            viewer.GotoPreviousPage()
                            Assert.Equal("1 of 2", pageOfPages.Text)

                            Dim zoom As TalmeLio.ZoomComboBox = viewer.ViewerToolbar.Items.OfType(Of TalmeLio.ZoomComboBox)().First()
                            Dim fitted As Single = zoom.GetZoomPercentage()
                            viewer.ZoomIn()
                            Assert.Equal(TalmeLio.Viewer.PageScaleType.Zoom, viewer.PageScale)
                            Assert.True(zoom.GetZoomPercentage() > fitted)
                        End Sub)

            ' Find: the hits are listed by page; choosing one marks it on its page.
            main.Invoke(Sub() viewer.Find())
            Dim finder As Form = Application.OpenForms.Cast(Of Form)().First(Function(f) f.Name = "FindForm")
            Dim hitColorPixels As Integer
            finder.Invoke(Sub()
                              ReportRun.Find(Of TextBox)(finder, "mtxtFind").Text = "gizmo"
                              ReportRun.Find(Of Button)(finder, "mbtnFindAll").PerformClick()
                              Dim hits As ListView = ReportRun.Find(Of ListView)(finder, "mlvFind")
                              Assert.Equal(12, hits.Items.Count)
                              Assert.Equal("2", hits.Items(11).Text)
                              Assert.Contains("Gizmo", hits.Items(11).SubItems(1).Text)
                              Assert.Equal({0}, hits.SelectedIndices.Cast(Of Integer)().ToArray())
                          End Sub)
            ' Next, Next, Previous (F3, F3, Shift+F3): the finder steps its list to the second hit.
            main.Invoke(Sub()
                            viewer.FindNext()
                            viewer.FindNext()
                            viewer.FindPrevious()
                        End Sub)
            finder.Invoke(Sub() Assert.Equal({1}, ReportRun.Find(Of ListView)(finder, "mlvFind").SelectedIndices.Cast(Of Integer)().ToArray()))
            main.Invoke(Sub()
                            Dim panel As Control = ReportRun.Find(Of Control)(viewer, "mReportViewPanel")
                            Using shot As New Bitmap(panel.Width, panel.Height)
                                panel.DrawToBitmap(shot, New Rectangle(Point.Empty, panel.Size))
                                For x As Integer = 0 To shot.Width - 1 Step 2
                                    For y As Integer = 0 To shot.Height - 1 Step 2
                                        Dim c As Color = shot.GetPixel(x, y)
                                        If c.R > 240 AndAlso c.G > 150 AndAlso c.G < 190 AndAlso c.B < 80 Then hitColorPixels += 1
                                    Next
                                Next
                            End Using
                        End Sub)
            Assert.True(hitColorPixels > 0, "The chosen hit is not marked")

            ' Copy the current page, and export CSV by the column template.
            Dim copied As String = Nothing
            Dim csv As String = Path.ChangeExtension(report, "csv")
            main.Invoke(Sub()
                            viewer.Tool = TalmeLio.Viewer.ToolType.TextSelectTool
                            viewer.SelectCurrentPage()
                            viewer.CopyToClipboard()
                            copied = Clipboard.GetText()
                            viewer.Report.ExportReportToCSV(csv)
                        End Sub)
            Assert.StartsWith("DRADEREX Sample Sales Report" & vbCrLf & "Run 12/10/2026", copied)
            Assert.Contains("East     Gadget", copied)
            Dim rows As String() = File.ReadAllLines(csv)
            Assert.Equal("Region,Product,Q1,Q2,Q3,Q4,Total", rows(0))
            Assert.Equal("East,Gadget,600,300,700,150,""1,750""", rows(1))
            Assert.Equal(61, rows.Length)

            ' A file that is not a report is refused with the formatter's message.
            Dim notReport As String = Path.ChangeExtension(report, "txt")
            File.WriteAllText(notReport, "Hello, this is plain text." & vbCrLf)
            Dim refused As Exception = Nothing
            main.Invoke(Sub()
                            Try
                                viewer.OpenReport(notReport)
                            Catch ex As Exception
                                refused = ex
                            End Try
                        End Sub)
            Assert.IsType(Of TalmeLio.RVException)(refused)
            Assert.Equal("Report file has an unknown format. (FMTERR 004)", refused.Message)
        Finally
            ' Closing writes the preferences beside the program.
            main.Invoke(Sub() main.Close())
            If Not hadIni Then File.Delete(ini)
        End Try
    End Sub

    ''' <summary>Export: the window the export shows offers Excel for the exported CSV (registered
    ''' as its setup does); OK opens it there and raises Excel's window if the process has one,
    ''' with no error.</summary>
    <Fact>
    Public Sub ExportedCsvOpensInExcel()
        Dim csv As String = Nothing
        Dim main As BelreLin.MainForm = ShowSampleWithOfficeRegistered(csv)
        Dim viewer As TalmeLio.Viewer = ReportRun.Find(Of TalmeLio.Viewer)(main, "mViewer")
        Dim before As Integer = Excel.Application.Running.Length
        Try
            ExportAndChooseExcel(main, viewer, csv, False)
            Assert.True(ViewerHost.WaitFor(Function() Excel.Application.Running.Length > before), "Excel was not started")
            Dim opened As Excel.Application = Excel.Application.Running.Skip(before).Single()
            Assert.True(ViewerHost.WaitFor(Function() opened.Visible AndAlso opened.Workbooks.Count = 1), "the CSV was not opened")
            Assert.Equal(csv, opened.Workbooks(0).FullName)
            Assert.Equal("Region,Product,Q1,Q2,Q3,Q4,Total", opened.Workbooks(0).Rows(0))
            main.Invoke(Sub() Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) f.Text = "Application Startup Error"))
        Finally
            main.Invoke(Sub() main.Close())
        End Try
    End Sub

    ''' <summary>Export: when Excel cannot open the exported file, OK leaves the viewer running.</summary>
    <Fact>
    Public Sub ExcelThatCannotOpenTheExportLeavesTheViewerRunning()
        Dim csv As String = Nothing
        Dim main As BelreLin.MainForm = ShowSampleWithOfficeRegistered(csv)
        Dim viewer As TalmeLio.Viewer = ReportRun.Find(Of TalmeLio.Viewer)(main, "mViewer")
        Dim before As Integer = Excel.Application.Running.Length
        Try
            ' The file is gone by the time Excel reads it.
            ExportAndChooseExcel(main, viewer, csv, True)
            Assert.True(ViewerHost.WaitFor(Function() Excel.Application.Running.Length > before), "Excel was not started")
            ' Excel's thread fails on the file at once; the viewer is still there after it.
            Threading.Thread.Sleep(2000)
            main.Invoke(Sub() Assert.True(viewer.ReportOpen))
        Finally
            main.Invoke(Sub() main.Close())
        End Try
    End Sub

    ''' <summary>Registers the Office programs as their setup does and shows a copy of the sample
    ''' report; csv is where its CSV export goes.</summary>
    Private Shared Function ShowSampleWithOfficeRegistered(ByRef csv As String) As BelreLin.MainForm
        Using regedit As Process = Process.Start(Path.Combine(ReportRun.BinFolder, "Windows", "regedit"), "/s """ & Path.Combine(ReportRun.BinFolder, "Office.reg") & """")
            regedit.WaitForExit()
        End Using
        Dim report As String = ReportRun.SampleCopy()
        csv = Path.ChangeExtension(report, "csv")
        Return ReportRun.Show(Function() New BelreLin.MainForm() With {.CommandLine = New TalmeLio.CommandLine({"BelreLin.exe", report})})
    End Function

    ''' <summary>As Viewer.ExportReport does once the user has named the file: exports the CSV
    ''' (and deletes it again if asked) and shows the window offering the programs, which must
    ''' offer Excel; OK is clicked there.</summary>
    Private Shared Sub ExportAndChooseExcel(main As BelreLin.MainForm, viewer As TalmeLio.Viewer, csv As String, deleteExport As Boolean)
        main.BeginInvoke(New Action(Sub()
                                        viewer.Report.ExportReportToCSV(csv)
                                        If deleteExport Then File.Delete(csv)
                                        Using starter As New TalmeLio.ApplicationStarterForm() With {.Report = viewer.Report, .ExportedFileType = TalmeLio.ApplicationStarterForm.ExportFileType.CSV, .ExportedFileName = csv}
                                            starter.ShowDialog(main)
                                        End Using
                                    End Sub))
        Dim starterForm As Form = Nothing
        Assert.True(ViewerHost.WaitFor(Function()
                                           starterForm = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "ApplicationStarterForm" AndAlso f.IsHandleCreated)
                                           Return starterForm IsNot Nothing
                                       End Function), "no window offering the programs")
        ' Its Load preselects the first program the registry offers.
        Assert.True(ViewerHost.WaitFor(Function() CBool(starterForm.Invoke(Function() ReportRun.Find(Of RadioButton)(starterForm, "mrbExcel").Checked))), "Excel is not offered")
        starterForm.Invoke(Sub() ReportRun.Find(Of Button)(starterForm, "mbtnOK").PerformClick())
    End Sub

    ''' <summary>The toolbar's zoom box and the Zoom To window's list each zoom level once.</summary>
    <Fact>
    Public Sub ZoomBoxesListEachLevelOnce()
        Dim dialog As TalmeLio.ZoomToForm = ReportRun.Show(Function() New TalmeLio.ZoomToForm())
        Try
            dialog.Invoke(Sub()
                              Dim zoom As TalmeLio.ZoomComboBox = ReportRun.Find(Of ToolStrip)(dialog, "ToolStrip1").Items.OfType(Of TalmeLio.ZoomComboBox)().Single()
                              Dim levels As String() = zoom.Items.Cast(Of String)().ToArray()
                              Assert.Equal(16, levels.Length)
                              Assert.Equal(levels.Distinct().ToArray(), levels)
                              Using toolbar As New TalmeLio.ViewerToolbar()
                                  Assert.Equal(levels, toolbar.Items.OfType(Of TalmeLio.ZoomComboBox)().Single().Items.Cast(Of String)().ToArray())
                              End Using
                          End Sub)
        Finally
            dialog.Invoke(Sub() dialog.Close())
        End Try
    End Sub

    ''' <summary>Preferences: what the viewer is left with is written at close and read at the next
    ''' start.</summary>
    <Fact>
    Public Sub PreferencesAreReadAtTheNextStart()
        Dim report As String = ReportRun.SampleCopy()
        Dim ini As String = Path.Combine(ReportRun.BinFolder, "AMSRVPreferences.INI")
        Dim prefs As TalmeLio.AMSRVPreferences = TalmeLio.Viewer.AMSRVPreferences
        Dim kept As TalmeLio.AMSRVPreferences = DirectCast(prefs.Clone(), TalmeLio.AMSRVPreferences)
        Try
            Dim first As BelreLin.MainForm = ReportRun.Show(Function() New BelreLin.MainForm())
            first.Invoke(Sub()
                             prefs.PageScale = TalmeLio.Viewer.PageScaleType.FitInWindow
                             prefs.PageContinuity = TalmeLio.Viewer.PageContinuityType.SinglePage
                             prefs.AMSReportColors.Line = Color.FromArgb(255, 10, 20, 30)
                             first.Close()
                         End Sub)
            Assert.True(File.Exists(ini))
            prefs.PageScale = TalmeLio.Viewer.PageScaleType.FitWidth
            prefs.PageContinuity = TalmeLio.Viewer.PageContinuityType.Continuous
            prefs.AMSReportColors.Line = Color.Black

            Dim second As BelreLin.MainForm = ReportRun.Show(Function() New BelreLin.MainForm() With {.CommandLine = New TalmeLio.CommandLine({"BelreLin.exe", report})})
            Dim viewer As TalmeLio.Viewer = ReportRun.Find(Of TalmeLio.Viewer)(second, "mViewer")
            second.Invoke(Sub()
                              Assert.Equal(TalmeLio.Viewer.PageScaleType.FitInWindow, viewer.PageScale)
                              Assert.Equal(TalmeLio.Viewer.PageContinuityType.SinglePage, viewer.PageContinuity)
                              Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), prefs.AMSReportColors.Line.ToArgb())
                              second.Close()
                          End Sub)
        Finally
            File.Delete(ini)
            prefs.PageScale = kept.PageScale
            prefs.PageContinuity = kept.PageContinuity
            prefs.AMSReportColors = kept.AMSReportColors
        End Try
    End Sub

    ' The client's own report window (PelteRel, a TelvaRen MDI child) opens a report as 028 mdiMain
    ' does it: made and opened on the main window's thread, docked in it, driving its Save/Copy/Print buttons.
    <Fact> Public Sub ClientReportWindowOpensTheReport()
        Dim report = ReportRun.SampleCopy()
        Dim main As Form = ReportRun.Show(Function() New Form With {.IsMdiContainer = True})
        Try
            main.Invoke(Sub()
                            Draderex.Utils.cUtils.MdiMainForm = main : TelvaRen.TelvaRenMDIChildForm.MdiMainForm = main
                            TelvaRen.TelvaRenMDIChildForm.mtbbMainSave = New ToolStripButton()
                            TelvaRen.TelvaRenMDIChildForm.mtbbMainCopy = New ToolStripButton()
                            TelvaRen.TelvaRenMDIChildForm.mtbbMainPrint = New ToolStripButton()
                            Dim window As New PelteRel.ReportViewerForm()
                            window.OpenFile(report)
                            Dim v = ReportRun.Find(Of TalmeLio.Viewer)(window, "mViewer")
                            Assert.False(window.ReportHasError) : Assert.True(v.ReportOpen)
                            Assert.Same(main, window.MdiParent) : Assert.True(TelvaRen.TelvaRenMDIChildForm.mtbbMainSave.Enabled)
                            Assert.Equal("1 of 2", ReportRun.Find(Of Control)(v, "mtxtPageOfPages").Text)
                        End Sub)
        Finally
            main.Invoke(Sub() main.Close())
            TalmeLio.Viewer.RunningAsMdiChild = False
        End Try
    End Sub

End Class

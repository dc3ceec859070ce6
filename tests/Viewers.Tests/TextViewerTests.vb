Imports C1.Win.C1FlexGrid

''' <summary>
''' Text and CSV: File > Open of a .txt or .csv opens the text window (034 TextViewer): the text
''' with NUL shown as @, Find, Save As (never over the file itself) and Print; a .csv also as a grid,
''' with or without its first line as the header row.
''' </summary>
Public Class TextViewerTests

    Private Shared Function Open(ByVal name As String, ByVal content As String) As lanviLio.TextViewer
        Dim file As String = ViewerHost.NewFile(name)
        IO.File.WriteAllText(file, content)
        Dim viewer As New lanviLio.TextViewer With {.FileName = file}
        viewer.OpenFile(file)
        Return viewer
    End Function

    Private Shared Function Item(ByVal strip As ToolStrip, ByVal name As String) As ToolStripItem
        Return AllItems(strip.Items).First(Function(i) i.Name = name)
    End Function

    ''' <summary>A click on a toolbar button: the toolbar raises ItemClicked, as for the mouse.</summary>
    Private Shared Sub ClickTool(ByVal tools As ToolStrip, ByVal name As String)
        ViewerHost.Raise(tools, "OnItemClicked", New ToolStripItemClickedEventArgs(Item(tools, name)))
    End Sub

    Private Shared Iterator Function AllItems(ByVal items As ToolStripItemCollection) As IEnumerable(Of ToolStripItem)
        For Each i As ToolStripItem In items
            Yield i
            If TypeOf i Is ToolStripDropDownItem Then
                For Each child In AllItems(DirectCast(i, ToolStripDropDownItem).DropDownItems)
                    Yield child
                Next
            End If
        Next
    End Function

    <Fact>
    Public Sub TextWindowShowsNulAsAt_FindsText_SavesACopyAndPrints()
        Dim viewer As lanviLio.TextViewer = Open("notes.txt", "Order notes" & vbCrLf & "Part" & Chr(0) & "A gizmo, blue" & vbCrLf & "Another gizmo" & vbCrLf)
        Try
            Dim file As String = viewer.FileName
            Dim text As RichTextBox = ViewerHost.Find(Of RichTextBox)(viewer, "rtbViewer")
            Dim tools As ToolStrip = ViewerHost.Find(Of ToolStrip)(viewer, "ToolStrip1")
            Assert.Same(ViewerHost.Main, viewer.MdiParent)
            Assert.Equal("TorvoLin - notes.txt", viewer.Text)
            Assert.Contains("Part@A gizmo, blue", text.Text)
            ' Not comma separated: no grid view.
            Assert.False(Item(viewer.MainMenuStrip, "tsmiGridView").Enabled)

            ' Find: each press selects the next hit.
            ClickTool(tools, "tsbFind")
            Dim finder As lanviLio.Find = Application.OpenForms.OfType(Of lanviLio.Find)().Single()
            ViewerHost.Find(Of TextBox)(finder, "txtFind").Text = "gizmo"
            Dim findNext As Button = ViewerHost.Find(Of Button)(finder, "btnFind")
            findNext.PerformClick()
            Assert.Equal(text.Text.IndexOf("gizmo"), text.SelectionStart)
            Assert.Equal("gizmo", text.SelectedText)
            findNext.PerformClick()
            Assert.Equal(text.Text.LastIndexOf("gizmo"), text.SelectionStart)
            finder.Close()

            ' Save As: the file's own name is refused (after the dialog's own "replace it?"), then a
            ' copy is written under the new one.
            Dim copy As String = ViewerHost.NewFile("notes copy.txt")
            ViewerHost.AnswerFileDialog(file, Sub() ViewerHost.AnswerMessage("Save", Sub() ViewerHost.AnswerMessage("Cannot Overwrite File", Sub() ViewerHost.AnswerFileDialog(copy)), "OK"))
            ClickTool(tools, "tsbSaveAs")
            Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(copy))

            ' Print: through the print dialog to the default printer.
            Dim printed As Integer = PrintSpool.Count()
            ViewerHost.AnswerMessage("Print", Nothing, "OK")
            ClickTool(tools, "tsbPrint")
            Assert.True(ViewerHost.WaitFor(Function() PrintSpool.Count() > printed, 60000), "nothing was printed")
            Assert.Contains("gizmo", PrintSpool.LastText())
            ViewerHost.NoErrorDialogs()
        Finally
            ViewerHost.CloseWindow(viewer)
        End Try
    End Sub

    <Fact>
    Public Sub CsvShowsAsGridWithoutAndWithAHeaderRow()
        Dim viewer As lanviLio.TextViewer = Open("orders.csv", "Region,Product,Qty" & vbCrLf & "East,Gadget,5" & vbCrLf & "West,""Gizmo, large"",7" & vbCrLf)
        Try
            Dim menu As ToolStrip = viewer.MainMenuStrip
            Dim text As RichTextBox = ViewerHost.Find(Of RichTextBox)(viewer, "rtbViewer")
            Dim grid As C1FlexGrid = ViewerHost.Find(Of C1FlexGrid)(viewer, "fgViewer")
            Dim findButton As ToolStripItem = Item(ViewerHost.Find(Of ToolStrip)(viewer, "ToolStrip1"), "tsbFind")
            Assert.True(text.Visible)

            Item(menu, "tsmiGridView").PerformClick()
            Assert.True(grid.Visible)
            Assert.False(text.Visible)
            Assert.False(findButton.Enabled)
            Assert.Equal(0, grid.Rows.Fixed)
            Assert.Equal(3, grid.Rows.Count)
            Assert.Equal(3, grid.Cols.Count)
            Assert.Equal("Region", grid(0, 0))
            Assert.Equal("Gizmo, large", grid(2, 1))

            Item(menu, "tsmiGridViewWHeader").PerformClick()
            Assert.Equal(1, grid.Rows.Fixed)
            Assert.Equal("East", grid(grid.Row, grid.Col))

            Item(menu, "tsmiTextView").PerformClick()
            Assert.True(text.Visible)
            Assert.True(findButton.Enabled)
            ViewerHost.NoErrorDialogs()
        Finally
            ViewerHost.CloseWindow(viewer)
        End Try
        ' A .txt file is comma separated when more than 5% of its first line are commas.
        For Each firstLine In {(Line:="a,b,c", Grid:=True), (Line:="Region Product Qty, as of today", Grid:=False)}
            Dim other As lanviLio.TextViewer = Open("list.txt", firstLine.Line & vbCrLf & "1,2,3" & vbCrLf)
            Assert.Equal(firstLine.Grid, Item(other.MainMenuStrip, "tsmiGridView").Enabled)
            ' As a grid its lines are split at the commas, as a .csv's are.
            If firstLine.Grid Then
                Item(other.MainMenuStrip, "tsmiGridView").PerformClick()
                Assert.Equal(3, ViewerHost.Find(Of C1FlexGrid)(other, "fgViewer").Cols.Count)
            End If
            ViewerHost.CloseWindow(other)
        Next
    End Sub

End Class

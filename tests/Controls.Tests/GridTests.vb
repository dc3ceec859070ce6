Imports System.IO
Imports SoltaVel
Imports Xunit

''' <summary>
''' Grid: rows the server sends (PUTROWS) fill the grid under the server's sort, and Export
''' from the grid's own menu writes them to a file.
''' </summary>
Public Class GridTests

    <Fact>
    Public Sub ServerRowsFillTheGridInTheServersSortOrder_AndExportWritesThemToACsvFile()
        Dim csv = Path.Combine(Path.GetTempPath(), "grid" & Guid.NewGuid().ToString("N") & ".csv")
        Using f As New ScreenForm
            Dim g = f.Add(New draderexGrid With {.Size = New Size(500, 200)}, 10, 10)
            f.Show()
            DefineGrid(g, {"CUSTCD", "CUSTOMER"}, {"Code", "Customer"})
            g.AddServerDataToGrid(PutRows("A1", {"1001", "Acme Supply"}, {"1002", "Bayside Foods"}, {"1003", "Cedar Hardware"}), New Draderex.Utils.cUtils)
            Assert.Equal(3, g.TotalRows)
            Assert.Equal({"1001", "1002", "1003"}, Column(g, 1))
            Assert.Equal("Customer", g.Cols(2).Caption)

            ' The user's sort goes to the server, which sends the rows again in its order.
            g.AddServerDataToGrid(PutRows("D2", {"1003", "Cedar Hardware"}, {"1002", "Bayside Foods"}, {"1001", "Acme Supply"}), New Draderex.Utils.cUtils)
            Assert.Equal({"Cedar Hardware", "Bayside Foods", "Acme Supply"}, Column(g, 2))
            Assert.Equal(C1.Win.C1FlexGrid.SortFlags.Descending, g.draderexSortOrder)
            Assert.Equal(2, g.SortColumn.Index)

            ' Export... : the export dialog (comma separated, with the header), then the save dialog.
            Dim export = g.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Export...")
            ModalDialogs.Answer(Sub(dlg)
                                    If TypeOf dlg Is ExportGrid Then
                                        ModalDialogs.Find(Of RadioButton)(dlg, "rbComma").Checked = True
                                        ModalDialogs.Find(Of CheckBox)(dlg, "chkIncludeHeader").Checked = True
                                        ModalDialogs.Find(Of CheckBox)(dlg, "chkOpenFile").Checked = False
                                        ModalDialogs.Find(Of Button)(dlg, "cmdExport").PerformClick()
                                        Return
                                    End If
                                    ModalDialogs.FileDialogChoose(dlg, csv)
                                End Sub, Sub() export.PerformClick())
            Assert.True(ScreenForm.WaitFor(Function() File.Exists(csv)))
            Dim lines = File.ReadAllLines(csv)
            Assert.Equal(4, lines.Length)
            Assert.Contains("Customer", lines(0))
            Assert.EndsWith("1003,Cedar Hardware", lines(1))
            Assert.EndsWith("1001,Acme Supply", lines(3))
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
        File.Delete(csv)
    End Sub

    <Fact>
    Public Sub AnEditedPercentInANumberColumnCountsAsAChange()
        Using f As New ScreenForm
            Dim g = f.Add(New draderexGrid With {.Size = New Size(500, 200)}, 10, 10)
            f.Show()
            DefineGrid(g, {"CODE", "RATE"}, {"Code", "Rate"})
            g.AddServerDataToGrid(PutRows("A1", {"1001", "5%"}, {"1002", "6%"}), New Draderex.Utils.cUtils)
            g.Cols(2).UserData = New DraderexGridColumn(DraderexGridColumn.ColumnType.NumericControl, g, g.Cols(2))
            g.Row = 1
            ' The value as it was when the edit started, then the user's new value.
            g.SetUserData(1, 2, "5%")
            g(1, 2) = "7%"
            Assert.True(g.UserChangedRowData(1))
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub FocusOnAGridWithNoDataRows_LeavesTheCursorOffTheHeader()
        Using f As New ScreenForm
            Dim g = f.Add(New draderexGrid With {.Size = New Size(500, 200)}, 10, 10)
            f.Show()
            DefineGrid(g, {"CODE"}, {"Code"})
            Dim row = g.Row
            g.SetFocusToFirstOpenColumn()
            Assert.Equal(row, g.Row)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

End Class

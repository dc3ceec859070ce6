' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid.C1FlexGrid): printing.
' The shown rows and columns are drawn page by page with their styles, the fixed rows again at the
' top of each page; a preview window, the print dialog or the default printer takes the pages.
Imports System.Drawing.Printing

Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid

        ''' <summary>Prints the grid as the document docName. FitToPageWidth (or FitToPage) scales the
        ''' columns down to the page width; ShowPageSetupDialog asks for the page first;
        ''' ShowPreviewDialog shows the pages in a preview window, ShowPrintDialog asks for the
        ''' printer, and without either the pages go to the default printer.</summary>
        Public Sub PrintGrid(ByVal docName As String, ByVal flags As PrintGridFlags)
            FinishEditing(False)
            Using doc As New PrintDocument
                doc.DocumentName = docName
                Dim nextRow As Integer = 0
                AddHandler doc.BeginPrint, Sub(s, e) nextRow = mRows.Fixed
                AddHandler doc.PrintPage, Sub(s, e) nextRow = PrintPage(e, flags, nextRow, doc.PrintController.IsPreview)
                If (flags And PrintGridFlags.ShowPageSetupDialog) <> 0 Then
                    Using dlg As New PageSetupDialog
                        dlg.Document = doc
                        If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                    End Using
                End If
                If (flags And PrintGridFlags.ShowPreviewDialog) <> 0 Then
                    Using dlg As New PrintPreviewDialog
                        dlg.Document = doc
                        dlg.Text = docName
                        ' Mono's preview window does nothing for its printer button (the first on its
                        ' ToolBar): it prints the document here, through the document's own printer
                        ' controller, which the preview replaced with its own.
                        Dim controller As PrintController = doc.PrintController
                        For Each bar As ToolBar In dlg.Controls.OfType(Of ToolBar)()
                            AddHandler bar.ButtonClick, Sub(s, e)
                                                            If Not Equals(e.Button.Tag, 0) Then Return
                                                            doc.PrintController = controller
                                                            doc.Print()
                                                        End Sub
                        Next
                        dlg.ShowDialog(Me)
                    End Using
                ElseIf (flags And PrintGridFlags.ShowPrintDialog) <> 0 Then
                    Using dlg As New PrintDialog
                        dlg.Document = doc
                        If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                    End Using
                    doc.Print()
                Else
                    doc.Print()
                End If
            End Using
        End Sub

        ' Draws one page from the data row firstRow on and returns the row the next page starts at.
        Private Function PrintPage(ByVal e As PrintPageEventArgs, ByVal flags As PrintGridFlags, ByVal firstRow As Integer, ByVal preview As Boolean) As Integer
            Dim g As Graphics = e.Graphics
            Dim page As Rectangle = e.MarginBounds
            Dim cols As New List(Of Integer)
            Dim totalW As Integer = 0
            For c As Integer = 0 To mCols.Count - 1
                If mCols.mItems(c).WidthDisplay > 0 Then
                    cols.Add(c)
                    totalW += mCols.mItems(c).WidthDisplay
                End If
            Next
            Dim scale As Single = 1
            If (flags And (PrintGridFlags.FitToPageWidth Or PrintGridFlags.FitToPage)) <> 0 AndAlso totalW > page.Width Then scale = CSng(page.Width / totalW)
            Dim state As Drawing2D.GraphicsState = g.Save()
            ' A Mono (libgdiplus) printer page draws text as if each unit of its page were a point (in
            ' its hundredths of an inch, 100/72 too large). Drawn in points, scaled to the hundredths of
            ' an inch it is laid out in, the text has the size the preview shows.
            If Not preview Then
                g.PageUnit = GraphicsUnit.Point
                g.ScaleTransform(0.72F, 0.72F)
            End If
            g.TranslateTransform(page.Left, page.Top)
            g.ScaleTransform(scale, scale)
            Dim availH As Single = page.Height / scale
            Dim y As Integer = 0
            For r As Integer = 0 To Math.Min(mRows.Fixed, mRows.Count) - 1
                If mRows.mItems(r).HeightDisplay > 0 Then y += PrintRow(g, r, cols, y)
            Next
            Dim r2 As Integer = firstRow
            Dim printed As Integer = 0
            While r2 < mRows.Count
                Dim h As Integer = mRows.mItems(r2).HeightDisplay
                If h > 0 Then
                    If printed > 0 AndAlso y + h > availH Then Exit While
                    y += PrintRow(g, r2, cols, y)
                    printed += 1
                End If
                r2 += 1
            End While
            g.Restore(state)
            Dim more As Integer = r2
            While more < mRows.Count AndAlso mRows.mItems(more).HeightDisplay = 0
                more += 1
            End While
            e.HasMorePages = more < mRows.Count
            Return r2
        End Function

        ' Draws the cells of one row at the height y; returns the row's height.
        Private Function PrintRow(ByVal g As Graphics, ByVal row As Integer, ByVal cols As List(Of Integer), ByVal y As Integer) As Integer
            Dim h As Integer = mRows.mItems(row).HeightDisplay
            Dim x As Integer = 0
            For Each c As Integer In cols
                Dim w As Integer = mCols.mItems(c).WidthDisplay
                Dim b As New Rectangle(x, y, w, h)
                Dim st As CellStyle = ComposeStyle(row, c, False, False)
                Using br As New SolidBrush(st.BackColor)
                    g.FillRectangle(br, b)
                End Using
                Using p As New Pen(Color.Silver)
                    g.DrawRectangle(p, b)
                End Using
                Dim text As String = If(IsCheckCell(row, c), If(IsChecked(row, c), "X", ""), GetDataDisplay(row, c))
                If text.Length > 0 Then
                    Using br As New SolidBrush(st.ForeColor), sf As New StringFormat(StringFormatFlags.NoWrap)
                        Dim a As TextAlignEnum = st.TextAlign
                        If a = TextAlignEnum.GeneralCenter Then a = If(IsNumericCell(row, c), TextAlignEnum.RightCenter, TextAlignEnum.LeftCenter)
                        Select Case a
                            Case TextAlignEnum.CenterTop, TextAlignEnum.CenterCenter, TextAlignEnum.CenterBottom : sf.Alignment = StringAlignment.Center
                            Case TextAlignEnum.RightTop, TextAlignEnum.RightCenter, TextAlignEnum.RightBottom : sf.Alignment = StringAlignment.Far
                        End Select
                        sf.LineAlignment = StringAlignment.Center
                        sf.Trimming = StringTrimming.EllipsisCharacter
                        g.DrawString(text, st.Font, br, New RectangleF(b.Left + 2, b.Top, b.Width - 4, b.Height), sf)
                    End Using
                End If
                x += w
            Next
            Return h
        End Function

    End Class

End Namespace

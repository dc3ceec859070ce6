Imports System.Drawing.Printing

Namespace Global.C1.Win.C1FlexGrid
    ''' <summary>
    ''' Prints a grid page by page: a header line and a footer line of three parts each (left,
    ''' centre, right; "\p" stands for the page number and "\P" for the page count), the grid's
    ''' visible columns scaled to the page width, and its fixed rows repeated on each page when
    ''' RepeatFixedRows is set. PrintPreview shows the pages in a preview window.
    ''' </summary>
    Public Class C1FlexGridPrintable

        Private mGrid As C1FlexGrid
        Private mPrintInfo As New PrintInfoSettings
        Private WithEvents mDocument As New PrintDocument
        Private mPageCount As Integer
        Private mPageNumber As Integer
        Private mNextRow As Integer

        Public Sub New(ByVal grid As C1FlexGrid)
            mGrid = grid
        End Sub

        ''' <summary>Header, footer, page and layout settings of the printout.</summary>
        Public ReadOnly Property PrintInfo As PrintInfoSettings
            Get
                Return mPrintInfo
            End Get
        End Property

        ''' <summary>The document the printout is drawn into.</summary>
        Public ReadOnly Property PrintDocument As PrintDocument
            Get
                Return mDocument
            End Get
        End Property

        ''' <summary>Shows the printout in a preview window (after the page setup dialog when ShowOptionsDialog is set).</summary>
        Public Sub PrintPreview()
            PrepareDocument()
            If mPrintInfo.ShowOptionsDialog Then
                Using dlg As New PageSetupDialog
                    dlg.Document = mDocument
                    If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                End Using
            End If
            Using dlg As New PrintPreviewDialog
                dlg.Document = mDocument
                dlg.UseAntiAlias = True
                dlg.ShowDialog()
            End Using
        End Sub

        Private Sub PrepareDocument()
            mDocument.DefaultPageSettings.Landscape = mPrintInfo.PageSettings.Landscape
            mDocument.DefaultPageSettings.Margins = mPrintInfo.PageSettings.Margins
            If mPrintInfo.ProgressCaption IsNot Nothing AndAlso mPrintInfo.ProgressCaption.Length > 0 Then
                mDocument.PrintController = New PrintControllerWithStatusDialog(New StandardPrintController, mPrintInfo.ProgressCaption)
            End If
        End Sub

        Private Sub mDocument_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mDocument.BeginPrint
            mPageNumber = 0
            mNextRow = mGrid.Rows.Fixed
            mPageCount = 0
        End Sub

        Private Sub mDocument_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles mDocument.PrintPage
            Dim bounds As Rectangle = e.MarginBounds
            If mPageCount = 0 Then mPageCount = CountPages(e.Graphics, bounds)
            mPageNumber += 1
            Dim font As Font = mGrid.Font
            Dim lineHeight As Integer = CInt(Math.Ceiling(font.GetHeight(e.Graphics))) + 4

            ' Header and footer lines.
            DrawParts(e.Graphics, font, New Rectangle(bounds.Left, bounds.Top, bounds.Width, lineHeight), mPrintInfo.PageHeader, mPrintInfo.PageHeaderCenter, mPrintInfo.PageHeaderRight)
            DrawParts(e.Graphics, font, New Rectangle(bounds.Left, bounds.Bottom - lineHeight, bounds.Width, lineHeight), mPrintInfo.PageFooter, mPrintInfo.PageFooterCenter, mPrintInfo.PageFooterRight)

            Dim body As New Rectangle(bounds.Left, bounds.Top + lineHeight * 2, bounds.Width, bounds.Height - lineHeight * 4)
            Dim scale As Single = ColumnScale(body.Width)
            Dim y As Single = body.Top
            If mPrintInfo.RepeatFixedRows OrElse mPageNumber = 1 Then
                For r As Integer = 0 To mGrid.Rows.Fixed - 1
                    If mGrid.Rows(r).Visible Then y += DrawRow(e.Graphics, r, body.Left, y, scale, True)
                Next
            End If
            While mNextRow < mGrid.Rows.Count
                If mGrid.Rows(mNextRow).Visible Then
                    Dim h As Single = RowHeight(mNextRow) * scale
                    If y + h > body.Bottom AndAlso y > body.Top Then Exit While
                    y += DrawRow(e.Graphics, mNextRow, body.Left, y, scale, False)
                End If
                mNextRow += 1
            End While
            e.HasMorePages = mNextRow < mGrid.Rows.Count
        End Sub

        Private Function CountPages(ByVal g As Graphics, ByVal bounds As Rectangle) As Integer
            Dim lineHeight As Integer = CInt(Math.Ceiling(mGrid.Font.GetHeight(g))) + 4
            Dim bodyHeight As Single = bounds.Height - lineHeight * 4
            Dim scale As Single = ColumnScale(bounds.Width)
            Dim fixedHeight As Single = 0
            For r As Integer = 0 To mGrid.Rows.Fixed - 1
                If mGrid.Rows(r).Visible Then fixedHeight += RowHeight(r) * scale
            Next
            Dim pages As Integer = 1
            Dim y As Single = fixedHeight
            For r As Integer = mGrid.Rows.Fixed To mGrid.Rows.Count - 1
                If mGrid.Rows(r).Visible Then
                    Dim h As Single = RowHeight(r) * scale
                    If y + h > bodyHeight AndAlso y > 0 Then
                        pages += 1
                        y = If(mPrintInfo.RepeatFixedRows, fixedHeight, 0)
                    End If
                    y += h
                End If
            Next
            Return pages
        End Function

        Private Function RowHeight(ByVal r As Integer) As Integer
            Dim h As Integer = mGrid.Rows(r).Height
            If h <= 0 Then h = mGrid.Rows.DefaultSize
            Return h
        End Function

        ''' <summary>Scale that makes the visible columns fit the page width (never enlarges).</summary>
        Private Function ColumnScale(ByVal pageWidth As Integer) As Single
            Dim total As Integer = 0
            For c As Integer = 0 To mGrid.Cols.Count - 1
                If mGrid.Cols(c).Visible Then total += mGrid.Cols(c).WidthDisplay
            Next
            If total <= pageWidth OrElse total = 0 Then Return 1.0F
            Return CSng(pageWidth / total)
        End Function

        Private Function DrawRow(ByVal g As Graphics, ByVal r As Integer, ByVal left As Single, ByVal top As Single, ByVal scale As Single, ByVal isFixed As Boolean) As Single
            Dim h As Single = RowHeight(r) * scale
            Dim x As Single = left
            Using f As New Font(mGrid.Font.FontFamily, Math.Max(4.0F, mGrid.Font.Size * scale), If(isFixed, FontStyle.Bold, FontStyle.Regular))
                For c As Integer = 0 To mGrid.Cols.Count - 1
                    If mGrid.Cols(c).Visible Then
                        Dim w As Single = mGrid.Cols(c).WidthDisplay * scale
                        Dim cell As New RectangleF(x, top, w, h)
                        If isFixed OrElse c < mGrid.Cols.Fixed Then g.FillRectangle(Brushes.Gainsboro, cell)
                        g.DrawRectangle(Pens.Gray, cell.X, cell.Y, cell.Width, cell.Height)
                        Dim fmt As New StringFormat(StringFormatFlags.NoWrap)
                        fmt.Trimming = StringTrimming.EllipsisCharacter
                        fmt.LineAlignment = StringAlignment.Center
                        Dim value As Object = mGrid(r, c)
                        If Not isFixed AndAlso (TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Integer OrElse TypeOf value Is Single OrElse TypeOf value Is Long) Then fmt.Alignment = StringAlignment.Far
                        g.DrawString(CellText(value, c), f, Brushes.Black, RectangleF.Inflate(cell, -2, 0), fmt)
                        x += w
                    End If
                Next
            End Using
            Return h
        End Function

        Private Function CellText(ByVal value As Object, ByVal c As Integer) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Dim fmt As String = mGrid.Cols(c).Format
            If fmt IsNot Nothing AndAlso fmt.Length > 0 AndAlso TypeOf value Is IFormattable Then
                Return DirectCast(value, IFormattable).ToString(fmt, Nothing)
            End If
            Return value.ToString
        End Function

        Private Sub DrawParts(ByVal g As Graphics, ByVal font As Font, ByVal area As Rectangle, ByVal leftText As String, ByVal centerText As String, ByVal rightText As String)
            Dim parts() As String = {leftText, centerText, rightText}
            Dim aligns() As StringAlignment = {StringAlignment.Near, StringAlignment.Center, StringAlignment.Far}
            For i As Integer = 0 To 2
                If parts(i) IsNot Nothing AndAlso parts(i).Length > 0 Then
                    Dim fmt As New StringFormat(StringFormatFlags.NoWrap)
                    fmt.Alignment = aligns(i)
                    fmt.LineAlignment = StringAlignment.Center
                    g.DrawString(ExpandPageFields(parts(i)), font, Brushes.Black, area, fmt)
                End If
            Next
        End Sub

        ''' <summary>Replaces "\p" with the page number and "\P" with the page count (any run of backslashes before the letter counts as one).</summary>
        Private Function ExpandPageFields(ByVal text As String) As String
            Dim result As String = System.Text.RegularExpressions.Regex.Replace(text, "\\+p", mPageNumber.ToString)
            Return System.Text.RegularExpressions.Regex.Replace(result, "\\+P", mPageCount.ToString)
        End Function

        ''' <summary>Settings of a C1FlexGridPrintable printout.</summary>
        Public Class PrintInfoSettings
            Public Property PageHeader As String = ""
            Public Property PageHeaderCenter As String = ""
            Public Property PageHeaderRight As String = ""
            Public Property PageFooter As String = ""
            Public Property PageFooterCenter As String = ""
            Public Property PageFooterRight As String = ""
            ''' <summary>Caption of the status window shown while pages are rendered.</summary>
            Public Property ProgressCaption As String = ""
            Public Property RepeatFixedRows As Boolean
            Public Property ShowOptionsDialog As Boolean
            Public ReadOnly Property PageSettings As New PageSettings
        End Class
    End Class
End Namespace

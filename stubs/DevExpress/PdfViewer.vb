' Stand-in for DevExpress.XtraPdfViewer (outside code): a plain PDF page view. The renderer stand-in
' is the system's poppler tools (pdftoppm, else Ghostscript's gs) run on LoadDocument to turn each
' page into a picture, and pdftotext for Find. The view shows one page at a time at a zoom mode or
' factor, pages through the document, pans by dragging with the hand tool, prints the pages and
' saves a copy of the file.

Namespace DevExpress.XtraPdfViewer

    Public Enum PdfZoomMode
        Custom
        ActualSize
        PageLevel
        FitToWidth
        FitToVisible
    End Enum

    Public Class PdfViewer
        Inherits UserControl

        Private ReadOnly mPanel As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.DimGray}
        Private ReadOnly mPage As New PictureBox With {.SizeMode = PictureBoxSizeMode.StretchImage, .BackColor = Color.White}
        Private ReadOnly mPages As New List(Of Image)
        Private mPageTexts As String()
        Private mFileName As String
        Private mCurrentPage As Integer
        Private mZoomMode As PdfZoomMode = PdfZoomMode.ActualSize
        Private mZoomFactor As Single = 100
        Private mHandTool As Boolean
        Private mDragFrom As Point?
        Private mMessage As String = ""

        Public Event ZoomChanged As EventHandler

        Public Sub New()
            mPanel.Controls.Add(mPage)
            Controls.Add(mPanel)
            AddHandler mPanel.Resize, Sub() LayoutPage()
            AddHandler mPanel.Paint, AddressOf PanelPaint
            AddHandler mPage.MouseDown, AddressOf PageMouseDown
            AddHandler mPage.MouseMove, AddressOf PageMouseMove
            AddHandler mPage.MouseUp, Sub() mDragFrom = Nothing
            mPage.Visible = False
        End Sub

        ''' <summary>The bar manager whose menus the viewer would use; kept for the callers.</summary>
        Public Property MenuManager As Object

        Public ReadOnly Property PageCount As Integer
            Get
                Return mPages.Count
            End Get
        End Property

        ''' <summary>The page shown, from 1.</summary>
        Public Property CurrentPageNumber As Integer
            Get
                Return If(mPages.Count = 0, 0, mCurrentPage + 1)
            End Get
            Set(value As Integer)
                If mPages.Count = 0 Then Return
                Dim i As Integer = Math.Max(0, Math.Min(mPages.Count - 1, value - 1))
                If i = mCurrentPage AndAlso mPage.Image IsNot Nothing Then Return
                mCurrentPage = i
                ShowPage()
            End Set
        End Property

        Public Property ZoomMode As PdfZoomMode
            Get
                Return mZoomMode
            End Get
            Set(value As PdfZoomMode)
                mZoomMode = value
                If value = PdfZoomMode.ActualSize Then mZoomFactor = 100
                LayoutPage()
                RaiseEvent ZoomChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The zoom in percent of the page's actual size; setting it makes the mode Custom.</summary>
        Public Property ZoomFactor As Single
            Get
                Return mZoomFactor
            End Get
            Set(value As Single)
                mZoomFactor = Math.Max(1, Math.Min(1000, value))
                mZoomMode = PdfZoomMode.Custom
                LayoutPage()
                RaiseEvent ZoomChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property HandTool As Boolean
            Get
                Return mHandTool
            End Get
            Set(value As Boolean)
                mHandTool = value
                mPage.Cursor = If(value, Cursors.Hand, Cursors.Default)
            End Set
        End Property

#Region "Renderer stand-in"

        Private Shared Function FindTool(name As String) As String
            Dim path As String = Environment.GetEnvironmentVariable("PATH")
            If path Is Nothing Then Return Nothing
            For Each dir As String In path.Split(IO.Path.PathSeparator)
                If dir = "" Then Continue For
                Dim candidate As String = IO.Path.Combine(dir, name)
                If IO.File.Exists(candidate) Then Return candidate
            Next
            Return Nothing
        End Function

        Private Shared Function RunTool(tool As String, args As String) As String
            Dim psi As New ProcessStartInfo(tool, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
            Using p As Process = Process.Start(psi)
                Dim errText As Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
                Dim output As String = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New InvalidOperationException(IO.Path.GetFileName(tool) & " failed: " & errText.Result)
                Return output
            End Using
        End Function

        Private Shared Function Quote(s As String) As String
            Return """" & s.Replace("""", "\""") & """"
        End Function

        ''' <summary>Pictures of the pages at 96 dots an inch, in page order.</summary>
        Private Shared Function RenderPages(fileName As String) As List(Of Image)
            Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "pdfview-" & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(dir)
            Try
                Dim prefix As String = IO.Path.Combine(dir, "page")
                Dim pdftoppm As String = FindTool("pdftoppm")
                Dim gs As String = FindTool("gs")
                If pdftoppm IsNot Nothing Then
                    RunTool(pdftoppm, "-r 96 -png " & Quote(fileName) & " " & Quote(prefix))
                ElseIf gs IsNot Nothing Then
                    RunTool(gs, "-q -dNOPAUSE -dBATCH -dSAFER -sDEVICE=png16m -r96 -sOutputFile=" & Quote(prefix & "-%05d.png") & " " & Quote(fileName))
                Else
                    Throw New InvalidOperationException("No PDF renderer was found: install poppler-utils (pdftoppm) or ghostscript (gs).")
                End If
                ' Page numbers are the digits after the last '-'.
                Dim files As New List(Of String)(IO.Directory.GetFiles(dir, "page-*.png"))
                files.Sort(Function(a, b) PageNo(a).CompareTo(PageNo(b)))
                Dim pages As New List(Of Image)
                For Each f As String In files
                    Using ms As New IO.MemoryStream(IO.File.ReadAllBytes(f)), img As Image = Image.FromStream(ms)
                        pages.Add(New Bitmap(img))
                    End Using
                Next
                Return pages
            Finally
                Try
                    IO.Directory.Delete(dir, True)
                Catch ex As IO.IOException
                End Try
            End Try
        End Function

        Private Shared Function PageNo(file As String) As Integer
            Dim name As String = IO.Path.GetFileNameWithoutExtension(file)
            Return CInt(name.Substring(name.LastIndexOf("-"c) + 1))
        End Function

        ''' <summary>The text of each page, or Nothing when pdftotext is not there.</summary>
        Private Shared Function PageTexts(fileName As String) As String()
            Dim pdftotext As String = FindTool("pdftotext")
            If pdftotext Is Nothing Then Return Nothing
            Return RunTool(pdftotext, "-layout " & Quote(fileName) & " -").Split(ChrW(12))
        End Function

#End Region

        Public Sub LoadDocument(fileName As String)
            If Not IO.File.Exists(fileName) Then Throw New IO.FileNotFoundException("The PDF file was not found.", fileName)
            Dim pages As List(Of Image) = RenderPages(fileName)
            CloseDocument()
            mPages.AddRange(pages)
            mFileName = fileName
            Try
                mPageTexts = PageTexts(fileName)
            Catch ex As InvalidOperationException
                mPageTexts = Nothing
            End Try
            mCurrentPage = 0
            mMessage = If(pages.Count = 0, "The document has no pages.", "")
            ShowPage()
        End Sub

        Public Sub CloseDocument()
            mPage.Image = Nothing
            For Each img As Image In mPages
                img.Dispose()
            Next
            mPages.Clear()
            mPageTexts = Nothing
            mFileName = Nothing
            mPage.Visible = False
        End Sub

        Private Sub ShowPage()
            If mPages.Count = 0 Then
                mPage.Visible = False
                mPanel.Invalidate()
                Return
            End If
            mPage.Image = mPages(mCurrentPage)
            mPage.Visible = True
            LayoutPage()
            mPanel.AutoScrollPosition = Point.Empty
        End Sub

        ''' <summary>Sizes and places the page picture by the zoom mode.</summary>
        Private Sub LayoutPage()
            If mPage.Image Is Nothing Then Return
            Dim img As Image = mPage.Image
            Dim room As Size = mPanel.ClientSize
            Dim availW As Integer = Math.Max(50, room.Width - SystemInformation.VerticalScrollBarWidth - 20)
            Dim availH As Integer = Math.Max(50, room.Height - 20)
            Select Case mZoomMode
                Case PdfZoomMode.FitToWidth
                    mZoomFactor = CSng(availW * 100.0 / img.Width)
                Case PdfZoomMode.PageLevel, PdfZoomMode.FitToVisible
                    mZoomFactor = CSng(Math.Min(availW * 100.0 / img.Width, (room.Height - 20) * 100.0 / img.Height))
                Case PdfZoomMode.ActualSize
                    mZoomFactor = 100
            End Select
            Dim w As Integer = Math.Max(1, CInt(img.Width * mZoomFactor / 100))
            Dim h As Integer = Math.Max(1, CInt(img.Height * mZoomFactor / 100))
            mPanel.AutoScrollMinSize = New Size(w + 20, h + 20)
            ' Centred in the room left once the scroll bars that size needs are shown.
            room = mPanel.ClientSize
            ' (Mono counts a shown scroll bar in the client size.)
            If mPanel.VerticalScroll.Visible AndAlso room.Width = mPanel.Width Then room.Width -= SystemInformation.VerticalScrollBarWidth
            Dim scroll As Point = mPanel.AutoScrollPosition
            mPage.Bounds = New Rectangle(Math.Max(10, (room.Width - w) \ 2) + scroll.X, 10 + scroll.Y, w, h)
        End Sub

        Private Sub PanelPaint(sender As Object, e As PaintEventArgs)
            If mPage.Visible Then Return
            Dim text As String = If(mFileName Is Nothing AndAlso mMessage = "", "", mMessage)
            TextRenderer.DrawText(e.Graphics, text, Font, mPanel.ClientRectangle, Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
        End Sub

        Private Sub PageMouseDown(sender As Object, e As MouseEventArgs)
            If mHandTool AndAlso e.Button = MouseButtons.Left Then mDragFrom = Control.MousePosition
        End Sub

        Private Sub PageMouseMove(sender As Object, e As MouseEventArgs)
            If Not mDragFrom.HasValue Then Return
            Dim now As Point = Control.MousePosition
            Dim pos As Point = mPanel.AutoScrollPosition
            mPanel.AutoScrollPosition = New Point(-pos.X - (now.X - mDragFrom.Value.X), -pos.Y - (now.Y - mDragFrom.Value.Y))
            mDragFrom = now
        End Sub

        Public Sub NextPage()
            CurrentPageNumber += 1
        End Sub

        Public Sub PreviousPage()
            CurrentPageNumber -= 1
        End Sub

        Public Sub ZoomIn()
            ZoomFactor = mZoomFactor * 1.25F
        End Sub

        Public Sub ZoomOut()
            ZoomFactor = mZoomFactor / 1.25F
        End Sub

        ''' <summary>Goes to the next page, after the one shown and round to the start, holding the text.</summary>
        Public Function FindText(text As String) As Boolean
            If mPageTexts Is Nothing OrElse String.IsNullOrEmpty(text) OrElse mPages.Count = 0 Then Return False
            For k As Integer = 1 To mPages.Count
                Dim i As Integer = (mCurrentPage + k) Mod mPages.Count
                If i < mPageTexts.Length AndAlso mPageTexts(i).IndexOf(text, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                    CurrentPageNumber = i + 1
                    Return True
                End If
            Next
            Return False
        End Function

        Friend ReadOnly Property CanFind As Boolean
            Get
                Return mPageTexts IsNot Nothing
            End Get
        End Property

        Public Sub ShowOpenFileDialog()
            Using dlg As New OpenFileDialog With {.Filter = "PDF File (*.pdf)|*.pdf|All files (*.*)|*.*"}
                If dlg.ShowDialog(FindForm()) = DialogResult.OK Then LoadDocument(dlg.FileName)
            End Using
        End Sub

        Public Sub ShowSaveAsDialog()
            If mFileName Is Nothing Then Return
            Using dlg As New SaveFileDialog With {.Filter = "PDF File (*.pdf)|*.pdf", .FileName = IO.Path.GetFileName(mFileName)}
                If dlg.ShowDialog(FindForm()) = DialogResult.OK AndAlso dlg.FileName <> mFileName Then IO.File.Copy(mFileName, dlg.FileName, True)
            End Using
        End Sub

        Public Sub ShowFindDialog()
            If Not CanFind Then
                MessageBox.Show(FindForm(), "Finding text needs the pdftotext tool (poppler-utils).", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim text As String = Microsoft.VisualBasic.Interaction.InputBox("Find what:", "Find")
            If text <> "" AndAlso Not FindText(text) Then
                MessageBox.Show(FindForm(), "The text was not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub

        ''' <summary>Prints the pages, each fitted to the page's margins, after the print dialog.</summary>
        Public Sub ShowPrintDialog()
            If mPages.Count = 0 Then Return
            Using doc As New Printing.PrintDocument With {.DocumentName = IO.Path.GetFileName(mFileName)},
                  dlg As New PrintDialog With {.Document = doc, .AllowSomePages = True, .UseEXDialog = True}
                doc.PrinterSettings.MinimumPage = 1
                doc.PrinterSettings.MaximumPage = mPages.Count
                doc.PrinterSettings.FromPage = 1
                doc.PrinterSettings.ToPage = mPages.Count
                If dlg.ShowDialog(FindForm()) <> DialogResult.OK Then Return
                Dim first As Integer = 0, last As Integer = mPages.Count - 1
                If doc.PrinterSettings.PrintRange = Printing.PrintRange.SomePages Then
                    first = Math.Max(0, doc.PrinterSettings.FromPage - 1)
                    last = Math.Min(mPages.Count - 1, doc.PrinterSettings.ToPage - 1)
                End If
                Dim i As Integer = first
                AddHandler doc.PrintPage,
                    Sub(s As Object, e As Printing.PrintPageEventArgs)
                        Dim img As Image = mPages(i)
                        Dim area As Rectangle = e.MarginBounds
                        Dim fit As Double = Math.Min(area.Width / img.Width, area.Height / img.Height)
                        e.Graphics.DrawImage(img, area.X, area.Y, CInt(img.Width * fit), CInt(img.Height * fit))
                        i += 1
                        e.HasMorePages = i <= last
                    End Sub
                doc.Print()
            End Using
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then CloseDocument()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraPdfViewer.Commands

    Public MustInherit Class PdfViewerCommand
        Protected ReadOnly Viewer As PdfViewer
        Protected Sub New(viewer As PdfViewer)
            Me.Viewer = viewer
        End Sub
        Public MustOverride Sub Execute()
    End Class

    ''' <summary>Dragging the page pans it.</summary>
    Public Class PdfHandToolCommand
        Inherits PdfViewerCommand
        Public Sub New(viewer As PdfViewer)
            MyBase.New(viewer)
        End Sub
        Public Overrides Sub Execute()
            Viewer.HandTool = True
        End Sub
    End Class

    Public Class PdfNextPageCommand
        Inherits PdfViewerCommand
        Public Sub New(viewer As PdfViewer)
            MyBase.New(viewer)
        End Sub
        Public Overrides Sub Execute()
            Viewer.NextPage()
        End Sub
    End Class

    Public Class PdfPreviousPageCommand
        Inherits PdfViewerCommand
        Public Sub New(viewer As PdfViewer)
            MyBase.New(viewer)
        End Sub
        Public Overrides Sub Execute()
            Viewer.PreviousPage()
        End Sub
    End Class

End Namespace

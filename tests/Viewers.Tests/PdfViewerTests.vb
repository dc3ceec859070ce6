Imports DevExpress.XtraBars
Imports FenvoZa.Messaging
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Writer

''' <summary>
''' PDF: File > Open of a .pdf opens the PDF window (027 PdfViewer): the document fitted to the
''' width with the hand tool, paged with the arrow keys and the bar's buttons, and mailed with its
''' e-mail button.
''' </summary>
Public Class PdfViewerTests

    Private Shared Function TwoPagePdf() As String
        Dim pdf As String = ViewerHost.NewFile("statement.pdf")
        Dim builder As New PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(Standard14Font.Helvetica)
        For Each words In {"First page", "Second page"}
            builder.AddPage(UglyToad.PdfPig.Content.PageSize.Letter).AddText(words, 24, New PdfPoint(72, 700), font)
        Next
        IO.File.WriteAllBytes(pdf, builder.Build())
        Return pdf
    End Function

    Private Shared Function Button(ByVal viewer As Form, ByVal caption As String) As ToolStripItem
        Dim bar As ToolStrip = ViewerHost.AllControls(viewer).OfType(Of BarDockControl).SelectMany(Function(d) d.Controls.OfType(Of ToolStrip)()).Single()
        Return bar.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = caption)
    End Function

    <Fact>
    Public Sub PdfWindowOpensTheDocument_PagesItAndMailsIt()
        Dim pdf As String = TwoPagePdf()
        Dim viewer As New PelveLix.PdfViewer With {.FileName = pdf}
        viewer.OpenFile(pdf)
        Try
            Dim pages As DevExpress.XtraPdfViewer.PdfViewer = ViewerHost.Find(Of DevExpress.XtraPdfViewer.PdfViewer)(viewer, "Viewer")
            Assert.Same(ViewerHost.Main, viewer.MdiParent)
            Assert.Equal("statement.pdf", viewer.Text)
            Assert.Equal(2, pages.PageCount)
            Assert.Equal(1, pages.CurrentPageNumber)
            Assert.Equal(DevExpress.XtraPdfViewer.PdfZoomMode.FitToWidth, pages.ZoomMode)
            Assert.True(pages.HandTool)

            ViewerHost.Raise(viewer, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Assert.Equal(2, pages.CurrentPageNumber)
            ViewerHost.Raise(viewer, "OnKeyDown", New KeyEventArgs(Keys.Left))
            Assert.Equal(1, pages.CurrentPageNumber)
            Button(viewer, "Next Page").PerformClick()
            Assert.Equal(2, pages.CurrentPageNumber)

            ' E-mail: the mail client's compose window opens with the PDF attached; the user
            ' addresses it and sends it.
            MailClient.Program.Register(True)
            Dim outbox As String = MailClient.Outbox.Folder()
            Dim sent As Func(Of String()) = Function() If(Directory.Exists(outbox), Directory.GetFiles(outbox, "*.eml"), New String() {})
            Dim sentBefore As Integer = sent().Length
            Button(viewer, "email").PerformClick()
            Assert.True(MailUser.SendTo("statement.pdf - Message", "Pay@Example.com"), "no compose window")
            Assert.True(ViewerHost.WaitFor(Function() sent().Length > sentBefore AndAlso Not MailSendManager.Busy, 60000), "the mail was not sent")
            Dim eml As String = IO.File.ReadAllText(sent().OrderBy(Function(f) IO.File.GetLastWriteTimeUtc(f)).Last())
            Assert.Contains(vbCrLf & "To: Pay@Example.com" & vbCrLf, eml)
            Assert.Contains("filename=""statement.pdf""", eml)
            Dim attached As String = eml.Substring(eml.IndexOf("filename=""statement.pdf"""))
            attached = attached.Substring(attached.IndexOf(vbCrLf & vbCrLf) + 4)
            attached = attached.Substring(0, attached.IndexOf("--"))
            Assert.Equal(IO.File.ReadAllBytes(pdf), Convert.FromBase64String(attached.Replace(vbCrLf, "")))
            ViewerHost.NoErrorDialogs()
        Finally
            ' A mail launcher still waiting for the user is ended, as the client's exit does.
            SyncLock cUtils.ProcsToKillIfNecessary
                For Each launcher As Process In cUtils.ProcsToKillIfNecessary.ToList()
                    If Not launcher.HasExited Then launcher.Kill()
                Next
            End SyncLock
            ViewerHost.CloseWindow(viewer)
        End Try
    End Sub

End Class

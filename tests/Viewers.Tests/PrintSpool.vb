Imports UglyToad.PdfPig

''' <summary>
''' The printer of the test runs: CUPS's cups-pdf queue (the default printer), which writes each
''' printed job as a PDF into the PDF folder of the user's home.
''' </summary>
Friend NotInheritable Class PrintSpool

    Friend Shared Function Folder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
    End Function

    Friend Shared Function Count() As Integer
        If Not Directory.Exists(Folder()) Then Return 0
        Return Directory.GetFiles(Folder(), "*.pdf").Length
    End Function

    ''' <summary>The words of the newest printed job.</summary>
    Friend Shared Function LastText() As String
        Dim newest As String = Directory.GetFiles(Folder(), "*.pdf").OrderBy(Function(f) IO.File.GetLastWriteTimeUtc(f)).Last()
        ' cups-pdf may still be writing it.
        For attempt As Integer = 1 To 50
            Try
                Using document As PdfDocument = PdfDocument.Open(newest)
                    Return String.Join(" ", document.GetPages().SelectMany(Function(p) p.GetWords()).Select(Function(w) w.Text))
                End Using
            Catch ex As Exception When attempt < 50
                Threading.Thread.Sleep(200)
            End Try
        Next
        Return Nothing
    End Function

End Class

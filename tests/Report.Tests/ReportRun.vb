Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports UglyToad.PdfPig
Imports Xunit

''' <summary>
''' What the report viewer tests share: a fresh copy of the sample report, BelreLin.exe run as a user
''' starts it, the words of a PDF's pages, and the viewer's window run on a thread of its own.
''' </summary>
Friend NotInheritable Class ReportRun

    Friend Shared ReadOnly BinFolder As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>A folder of its own holding sample.arf; returns the report's full path.</summary>
    Friend Shared Function SampleCopy() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "report-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim report As String = Path.Combine(folder, "sample.arf")
        File.Copy(Path.Combine(BinFolder, "sample.arf"), report)
        Return report
    End Function

    ''' <summary>The print lines of the report's pages, as the carriage-control fields place them.</summary>
    Friend Shared Function ReportPageWords(ByVal report As String) As List(Of String())
        Dim pages As New List(Of String())
        Dim words As List(Of String) = Nothing
        For Each line As String In File.ReadAllLines(report)
            If line.StartsWith("PG") Then
                words = New List(Of String)
                pages.Add(Nothing)
            End If
            If line.Length > 2 AndAlso line(2) <> "`"c Then words.AddRange(line.Substring(2).Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
            pages(pages.Count - 1) = words.ToArray()
        Next
        Return pages
    End Function

    Friend Shared Function PdfPageWords(ByVal pdf As String) As List(Of String())
        Using document As PdfDocument = PdfDocument.Open(pdf)
            Return document.GetPages().Select(Function(p) p.GetWords().Select(Function(w) w.Text).ToArray()).ToList()
        End Using
    End Function

    ''' <summary>The PDF the printer (cups-pdf, into ~/PDF) writes for what the action prints, once it
    ''' is written whole.</summary>
    Friend Shared Function PrintedPdf(ByVal print As Action) As String
        Dim spool As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim before As New HashSet(Of String)(If(Directory.Exists(spool), Directory.GetFiles(spool, "*.pdf"), New String() {}))

        print()

        ' The printer writes the job a little after it is handed over.
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < 60000
            Thread.Sleep(500)
            Dim printed As String = If(Directory.Exists(spool), Directory.GetFiles(spool, "*.pdf").FirstOrDefault(Function(f) Not before.Contains(f)), Nothing)
            Try
                If printed IsNot Nothing AndAlso PdfPageWords(printed).Count > 0 Then Return printed
            Catch ex As Exception
                ' Not yet written whole.
            End Try
        Loop
        Throw New Xunit.Sdk.XunitException("Nothing was printed")
    End Function

    ''' <summary>Runs bin/BelreLin.exe with the arguments, in a folder; returns when it ends.</summary>
    Friend Shared Sub BelreLin(ByVal folder As String, ByVal ParamArray args() As String)
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(BinFolder, "BelreLin.exe") & """ " &
                                        String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .WorkingDirectory = folder}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            Assert.True(p.WaitForExit(120000), "BelreLin did not end")
        End Using
    End Sub

    ''' <summary>Runs a window's message loop on a thread of its own, as the program's Main does.</summary>
    Friend Shared Function Show(Of T As Form)(ByVal create As Func(Of T)) As T
        Dim form As T = Nothing
        Dim failure As Exception = Nothing
        Dim shown As New ManualResetEvent(False)
        Dim ui As New Thread(Sub()
                                 Try
                                     form = create()
                                     AddHandler form.Shown, Sub() shown.Set()
                                     Application.Run(form)
                                 Catch ex As Exception
                                     failure = ex
                                     shown.Set()
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        Assert.True(shown.WaitOne(60000), "The window was not shown")
        If failure IsNot Nothing Then Throw New Exception("The window failed", failure)
        ' Returns once the window's thread is idle, so its Load and Shown have run.
        form.Invoke(New Action(Sub() Return))
        Return form
    End Function

    Friend Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    Friend Shared Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        Return DirectCast(owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function
End Class

Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Draderex.Utils
Imports Xunit

''' <summary>
''' An error reported through GarreFenDlg.ShowError after StartErrorLogging opens the error
''' dialog over the main form (More/Less, Print, Close &amp; Send into UnSentLogs) and its lines
''' reach the client log file; CheckErrorThreshold decides which errors may still open a dialog.
''' </summary>
<Collection("ErrorDialog")>
Public Class ErrorDialogTests

    Private Shared sMain As Form

    ''' <summary>
    ''' A main form for the dialogs, as mdiMain is in the client (GarreFenDlg marshals to it).
    ''' </summary>
    Friend Shared Sub UseMainForm()
        If sMain Is Nothing OrElse sMain.IsDisposed Then
            sMain = New Form With {.Text = "Main", .ShowInTaskbar = False, .Size = New Size(800, 600)}
            sMain.Show()
        End If
        cUtils.MdiMainForm = sMain
    End Sub

    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 15000) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(20)
        Loop While sw.ElapsedMilliseconds < milliseconds
        Return condition()
    End Function

    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function ReadShared(ByVal fileName As String) As String
        Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), reader As New StreamReader(fs)
            Return reader.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub ShowError_OpensDialog_MoreLessPrintAndCloseAndSend_AndLogsTheLines()
        UseMainForm()
        GarreFenDlg.StartErrorLogging()
        Dim unsent As String = Path.Combine(Application.StartupPath, "UnSentLogs")
        If Directory.Exists(unsent) Then Directory.Delete(unsent, True)
        Dim spool As String = PrintSpool.Folder()
        Dim printedBefore As Integer = PrintSpool.Count()

        Dim msg As String = "Test error " & Guid.NewGuid().ToString("N")
        Dim failure As Exception = Nothing
        Try
            Throw New InvalidOperationException("The disk is full.")
        Catch ex As Exception
            failure = ex
        End Try
        Dim longLine As String = New String("x"c, 256) & New String("y"c, 44)
        GarreFenDlg.LogMessage("Logged before the error")
        GarreFenDlg.LogMessage(longLine)
        GarreFenDlg.ShowError(msg, failure)

        Dim dlg As GarreFenFrm = Nothing
        Assert.True(WaitFor(Function()
                                dlg = Application.OpenForms.OfType(Of GarreFenFrm)().FirstOrDefault(Function(f) f.Visible)
                                Return dlg IsNot Nothing
                            End Function), "the error dialog did not open")
        Dim text = Find(Of TextBox)(dlg, "txtErrMsg")
        Dim moreLess = Find(Of Button)(dlg, "cmdMoreLess")
        Dim standard As String = msg & vbNewLine & vbNewLine & "The disk is full."
        Assert.Equal(standard, text.Text)

        moreLess.PerformClick()
        Assert.Equal("&Less", moreLess.Text)
        Assert.Contains("Stack Trace:", text.Text)
        Assert.Contains("System Information...", text.Text)
        Assert.Contains("Computer Information...", text.Text)
        moreLess.PerformClick()
        Assert.Equal("&More", moreLess.Text)
        Assert.Equal(standard, text.Text)

        ' Print goes through PrintingDocs: the print dialog is answered with Print.
        PrintSpool.AnswerPrintDialog()
        Find(Of Button)(dlg, "cmdPrint").PerformClick()
        Assert.True(WaitFor(Function() PrintSpool.Count() > printedBefore, 30000), "nothing was printed")

        Find(Of Button)(dlg, "cmdCloseAndSend").PerformClick()
        Assert.True(WaitFor(Function() Not dlg.Visible))
        Assert.True(WaitFor(Function() Directory.Exists(unsent) AndAlso Directory.GetFiles(unsent, "*.log").Length = 1), "no log in UnSentLogs")
        Dim sentLog As String = Nothing
        Assert.True(WaitFor(Function()
                                Try
                                    sentLog = ReadShared(Directory.GetFiles(unsent, "*.log")(0))
                                    Return sentLog.Contains("Log:")
                                Catch ex As IOException
                                    Return False
                                End Try
                            End Function))
        Assert.Contains(msg, sentLog)
        Assert.Contains("Machine Name", sentLog)
        Assert.Contains("Logged before the error", sentLog.Substring(sentLog.IndexOf("Log:")))

        ' The client log: each message on its own timed line, a long one in 256-character pieces.
        GarreFenDlg.DeQueLogFileRecords()
        Dim lines As String() = ReadShared(GarreFenDlg.LogFileName).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Contains(lines, Function(l) l.EndsWith(") Logged before the error"))
        Assert.Contains(lines, Function(l) l.EndsWith(") " & msg))
        Assert.Contains(lines, Function(l) l.EndsWith(") The disk is full."))
        Assert.Contains(lines, Function(l) l.EndsWith(") " & New String("x"c, 256)))
        Assert.Contains(lines, Function(l) l.EndsWith(")    > " & New String("y"c, 44)))
    End Sub

    <Fact>
    Public Sub ShowError_WhileTheNextQueuedDialogIsOpen_WaitsForThatDialogToClose()
        UseMainForm()
        GarreFenDlg.StartErrorLogging()
        Dim count As FieldInfo = GetType(GarreFenDlg).GetField("mErrorCount", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim tag As String = Guid.NewGuid().ToString("N")
        Dim shown = Function() Application.OpenForms.OfType(Of GarreFenFrm)().Where(Function(f) f.Visible AndAlso Find(Of TextBox)(f, "txtErrMsg").Text.EndsWith(tag)).ToList()
        Dim shownText = Function(f As GarreFenFrm) Find(Of TextBox)(f, "txtErrMsg").Text
        count.SetValue(Nothing, 0)
        Try
            ' A and B arrive together: A is shown and B waits for it.
            GarreFenDlg.ShowError("A " & tag)
            GarreFenDlg.ShowError("B " & tag)
            Assert.True(WaitFor(Function() shown().Count = 1))
            Assert.Equal("A " & tag, shownText(shown()(0)))
            shown()(0).Close()
            Assert.True(WaitFor(Function() shown().Count = 1 AndAlso shownText(shown()(0)) = "B " & tag))

            ' C arrives while B is open: it waits for B as B waited for A.
            GarreFenDlg.ShowError("C " & tag)
            Assert.False(WaitFor(Function() shown().Count > 1, 1000), "C was shown next to B")
            shown()(0).Close()
            Assert.True(WaitFor(Function() shown().Count = 1 AndAlso shownText(shown()(0)) = "C " & tag))
            shown()(0).Close()
            Assert.True(WaitFor(Function() shown().Count = 0))
        Finally
            For Each f As GarreFenFrm In shown()
                f.Close()
            Next
            count.SetValue(Nothing, 0)
        End Try
    End Sub

    <Fact>
    Public Sub ShowError_ServerDetailWithABlankLine_StillShowsTheMessage()
        UseMainForm()
        GarreFenDlg.StartErrorLogging()
        Dim msg As String = "Test error " & Guid.NewGuid().ToString("N")
        ' The server's detail follows a null character; its lines end in CRLF and one is blank.
        GarreFenDlg.ShowError(msg & vbNullChar & "Lookup failed on the server." & vbCrLf & vbCrLf & "In CUSTLOOKUP", Nothing)

        Dim dlg As GarreFenFrm = Nothing
        Assert.True(WaitFor(Function()
                                dlg = Application.OpenForms.OfType(Of GarreFenFrm)().FirstOrDefault(Function(f) f.Visible)
                                Return dlg IsNot Nothing
                            End Function), "the error dialog did not open")
        Try
            Assert.Contains(msg, Find(Of TextBox)(dlg, "txtErrMsg").Text)
        Finally
            dlg.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PrintingDocs_AFullLastPageEndsThePrint_AndAPageRangePrintsOnlyItsPages()
        Dim docs As New PrintingDocs
        Dim t As Type = GetType(PrintingDocs)
        Dim reader As FieldInfo = t.GetField("streamToPrint", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim printPage As MethodInfo = t.GetMethod("pd_PrintPage", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim font As New Font("Arial", 10)
        t.GetField("printFont", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(docs, font)
        Using bmp As New Bitmap(600, 600), g As Graphics = Graphics.FromImage(bmp)
            ' A page three lines high.
            Dim margins As New Rectangle(0, 0, 500, CInt(Math.Floor(font.GetHeight(g) * 3)))
            Dim morePages = Function(doc As System.Drawing.Printing.PrintDocument) As Boolean
                                Dim ev As New System.Drawing.Printing.PrintPageEventArgs(g, margins, New Rectangle(0, 0, 600, 600), doc.DefaultPageSettings)
                                printPage.Invoke(docs, New Object() {doc, ev})
                                Return ev.HasMorePages
                            End Function
            Dim lines = Function(n As Integer) New StreamReader(New MemoryStream(Text.Encoding.ASCII.GetBytes(String.Join(vbCrLf, Enumerable.Range(1, n)) & vbCrLf)))

            ' Six lines fill two pages, and no third page follows.
            reader.SetValue(docs, lines(6))
            Dim all As New System.Drawing.Printing.PrintDocument
            Assert.True(morePages(all))
            Assert.False(morePages(all))

            ' Page 2 of three: it is the only page printed.
            Dim stream As StreamReader = lines(9)
            reader.SetValue(docs, stream)
            Dim some As New System.Drawing.Printing.PrintDocument
            some.PrinterSettings.PrintRange = System.Drawing.Printing.PrintRange.SomePages
            some.PrinterSettings.FromPage = 2
            some.PrinterSettings.ToPage = 2
            Assert.False(morePages(some))
            Assert.Equal("7", stream.ReadLine())
        End Using
    End Sub

    <Fact>
    Public Sub CheckErrorThreshold_SkipsTheSameErrorAndStopsABurstAfterTenDialogs()
        Dim t As Type = GetType(GarreFenDlg)
        Dim check As MethodInfo = t.GetMethod("CheckErrorThreshold", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim count As FieldInfo = t.GetField("mErrorCount", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim lastShown As FieldInfo = t.GetField("mLastTimeErrorShown", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim allowed = Function(m As String) CBool(check.Invoke(Nothing, New Object() {m}))
        Try
            count.SetValue(Nothing, 0)
            Assert.True(allowed("error 1"))
            Assert.False(allowed("error 1"))
            For i As Integer = 2 To 10
                Assert.True(allowed("error " & i))
            Next
            Assert.False(allowed("error 11"))

            ' A minute without a dialog ends the burst; the same text is also allowed again then.
            lastShown.SetValue(Nothing, Now.AddSeconds(-61))
            Assert.True(allowed("error 10"))
            lastShown.SetValue(Nothing, Now.AddSeconds(-11))
            Assert.True(allowed("error 10"))
        Finally
            count.SetValue(Nothing, 0)
        End Try
    End Sub

End Class

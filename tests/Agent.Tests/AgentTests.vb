''' <summary>
''' The agent (010 MileVan) driven by the server stand-in over the tunnel: each test is one agent
''' job whose commands the server sends and whose answers it checks and logs.
''' </summary>
Public Class AgentTests
    Implements IClassFixture(Of AgentHost)

    Private ReadOnly m_Host As AgentHost
    Private ReadOnly m_Dir As String

    Public Sub New(ByVal host As AgentHost)
        m_Host = host
        m_Dir = Path.Combine(host.Folder, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
    End Sub

    Private Function InDir(ByVal name As String) As String
        Return Path.Combine(m_Dir, name)
    End Function

    Private Function Received(ByVal name As String) As Byte()
        Return File.ReadAllBytes(Path.Combine(m_Host.Server.DataFolder, "Received", name))
    End Function

    Private Function DataFile(ByVal name As String, ByVal bytes As Byte()) As String
        File.WriteAllBytes(Path.Combine(m_Host.Server.DataFolder, name), bytes)
        Return name
    End Function

    Private Shared Function BinaryBytes() As Byte()
        Return Enumerable.Range(0, 10000).Select(Function(i) CByte((i * 7) Mod 256)).ToArray()
    End Function

    <Fact>
    Public Sub HostnameVersionAndFolderCommands()
        File.WriteAllText(InDir("a.txt"), "hello")
        File.WriteAllText(InDir("b.tmp"), "x")
        File.WriteAllText(InDir("c.tmp"), "y")
        Directory.CreateDirectory(InDir("sub"))
        Dim written = File.GetLastWriteTime(InDir("a.txt"))
        Dim version = GetType(AgentProxyServer).Assembly.GetName().Version.ToString()

        Dim h = m_Host.Run("HOSTNAME", "VERSION 20160101", "DIR " & m_Dir, "DIR " & m_Dir & " ATTR",
                           "MAKEDIR " & InDir("new/deeper"), "DELFILE " & InDir("*.tmp"), "DELDIR " & InDir("sub"),
                           "DIR " & m_Dir & " SIZE", "FORMAT " & m_Dir)

        m_Host.Expect(h, 1, "answered " & Dns.GetHostName())
        m_Host.Expect(h, 2, "answered " & version)
        m_Host.Expect(h, 3, "row F" & vbTab & "a.txt")
        m_Host.Expect(h, 3, "row D" & vbTab & "sub")
        m_Host.Expect(h, 3, "OK, 4 row(s)")
        m_Host.Expect(h, 4, "row F" & vbTab & "a.txt\0" & written.ToString("MMddyy") & vbTab & written.ToString("HHmmss") & vbTab & "5" & vbTab)
        Assert.True(Directory.Exists(InDir("new/deeper")))
        Assert.Equal({InDir("a.txt")}, Directory.GetFiles(m_Dir))
        Assert.False(Directory.Exists(InDir("sub")))
        m_Host.Expect(h, 8, "refused: DIR: ATTR expected as command parameter.  Received SIZE.")
        m_Host.Expect(h, 9, "refused: Invalid mnemonic.")
    End Sub

    <Fact>
    Public Sub GetFileBringsTheBytesAsStreamCrlfAndZipped()
        File.WriteAllBytes(InDir("stream.dat"), BinaryBytes())
        File.WriteAllBytes(InDir("zipped.dat"), BinaryBytes())
        File.WriteAllText(InDir("lines.txt"), "first line" & vbCrLf & vbCrLf & "third, after an empty one" & vbCrLf)
        ' The client's install folder has its Users folder, where ZIPPED keeps its temporary zip.
        Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users"))

        Dim h = m_Host.Run("GETFILE " & InDir("stream.dat") & " STREAM", "GETFILE " & InDir("lines.txt") & " CRLF",
                           "GETFILE " & InDir("zipped.dat") & " ZIPPED", "GETFILE " & InDir("none.dat"))

        Assert.Equal(BinaryBytes(), Received("stream.dat"))
        Assert.Equal(File.ReadAllBytes(InDir("lines.txt")), Received("lines.txt"))
        Assert.Equal(BinaryBytes(), Received("zipped.dat"))
        m_Host.Expect(h, 4, "refused: Could not find file")
    End Sub

    <Fact>
    Public Sub PutFileNewOverwriteAppendZippedAndCrlf()
        DataFile("one.txt", Encoding.ASCII.GetBytes("one" & vbCrLf))
        DataFile("two.txt", Encoding.ASCII.GetBytes("two" & vbCrLf))
        DataFile("binary.dat", BinaryBytes())
        File.WriteAllText(InDir("over.txt"), "a longer text that OVERWRITE must not leave behind")
        ' The install's Users folder (the launcher makes it) holds ZIPPED's temporary file.
        Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users"))
        ' A user signs on; the server names the inbox folder the client gave (as mdiMain builds it) in %INBOX%.
        File.WriteAllText(Path.Combine(m_Host.Server.DataFolder, "users.txt"), "DEMO,AGENT,agent1")
        Dim inbox = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "\Users\AGENT\DRADEREX1\DEMO\Inbox"
        m_Host.MenuChannel.SendBytesToChannel(New ByteConvOut().ProcessBytes(String.Join(Chr(255), {"SignonRet", "AGENT", "agent1", "DEMO", "", m_Dir, inbox, "", "N", "", "", ""}), "N"))
        m_Host.Server.WaitForLine("AGENT signed on")

        Dim h = m_Host.Run("PUTFILE " & InDir("new.txt") & " NEW < one.txt",
                           "PUTFILE " & InDir("new.txt") & " NEW < two.txt",
                           "PUTFILE " & InDir("new.txt") & " APPEND < two.txt",
                           "PUTFILE " & InDir("over.txt") & " OVERWRITE < two.txt",
                           "PUTFILE " & InDir("zip.dat") & " ZIPPED < binary.dat",
                           "PUTFILE " & InDir("crlf.txt") & " CRLF < two.txt",
                           "MAKEDIR %INBOX%",
                           "PUTFILE %INBOX%\delivered.txt NEW < one.txt")

        m_Host.Expect(h, 2, "refused: Failed to create/open for read/write a file.")
        Assert.Equal("one" & vbCrLf & "two" & vbCrLf, File.ReadAllText(InDir("new.txt")))
        Assert.Equal("two" & vbCrLf, File.ReadAllText(InDir("over.txt")))
        Assert.Equal(BinaryBytes(), File.ReadAllBytes(InDir("zip.dat")))
        Assert.Equal("two" & vbCrLf, File.ReadAllText(InDir("crlf.txt")))
        Dim delivered = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users", "AGENT")
        Assert.Equal("one" & vbCrLf, File.ReadAllText(Path.Combine(delivered, "DRADEREX1", "DEMO", "Inbox", "delivered.txt")))
        Directory.Delete(delivered, True)
    End Sub

    ''' <summary>PRINT's raw bytes land in the winspool stand-in's spool folder; PRINTEX's page is drawn by
    ''' System.Drawing printing on the default printer (CUPS's cups-pdf, which writes a PDF to ~/PDF).</summary>
    <Fact>
    Public Sub PrintSpoolsRawBytesAndPrintExDrawsAPage()
        Dim raw = Encoding.ASCII.GetBytes(Chr(27) & "E raw job for the printer" & vbCrLf & Chr(12))
        DataFile("raw.prn", raw)
        Dim field = Chr(28), row = Chr(30)
        DataFile("page.txt", Encoding.ASCII.GetBytes(String.Join(row, {
            String.Join(field, {"TEXT", "DejaVu Sans", "14", "1", "0", "0", "0", "Printed by the agent", "50", "50", "Black", ""}),
            String.Join(field, {"BOX", "40", "40", "400", "60", "2", "Blue"}),
            "ENDOFPAGE"})))
        Dim pdfFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim pdfsBefore = If(Directory.Exists(pdfFolder), Directory.GetFiles(pdfFolder, "*.pdf"), {})
        Dim spool = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Spool")
        Dim jobsBefore = If(Directory.Exists(spool), Directory.GetFiles(spool, "*.prn"), {})

        Dim h = m_Host.Run("PRINT DEFAULT < raw.prn", "PRINTEX DEFAULT < page.txt")

        m_Host.Expect(h, 1, "OK, " & raw.Length & " bytes sent")
        Dim job = Directory.GetFiles(spool, "*.prn").Except(jobsBefore).Single()
        Assert.Equal(raw, File.ReadAllBytes(job))
        File.Delete(job)
        m_Host.Expect(h, 2, "OK")
        Dim pdf As String = Nothing
        Assert.True(ServerProcess.WaitUntil(Function()
                                                pdf = If(Directory.Exists(pdfFolder), Directory.GetFiles(pdfFolder, "*.pdf").Except(pdfsBefore).FirstOrDefault(), Nothing)
                                                Return pdf IsNot Nothing
                                            End Function, 30000), "cups-pdf wrote no PDF.")
        Dim text = ""
        Assert.True(ServerProcess.WaitUntil(Function()
                                                Using pdftotext = Process.Start(New ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                                                    text = pdftotext.StandardOutput.ReadToEnd()
                                                    pdftotext.WaitForExit()
                                                End Using
                                                Return text.Contains("Printed by the agent")
                                            End Function, 10000), "The PDF holds: " & text)
    End Sub

    ''' <summary>PRINT with no printer name prints on the default printer, as PRINT DEFAULT does.</summary>
    <Fact>
    Public Sub PrintWithNoPrinterNameSpoolsOnTheDefaultPrinter()
        Dim raw = Encoding.ASCII.GetBytes("raw job with no printer named" & vbCrLf & Chr(12))
        DataFile("noname.prn", raw)
        Dim spool = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Spool")
        Dim jobsBefore = If(Directory.Exists(spool), Directory.GetFiles(spool, "*.prn"), {})

        Dim h = m_Host.Run("PRINT < noname.prn")

        m_Host.Expect(h, 1, "OK, " & raw.Length & " bytes sent")
        Dim job = Directory.GetFiles(spool, "*.prn").Except(jobsBefore).Single()
        Assert.Equal(raw, File.ReadAllBytes(job))
        File.Delete(job)
    End Sub

    ''' <summary>Through the agent: GETFILE's DIALOG option shows GalnoDex's open dialog with the title
    ''' and the EXT: filters; the file the user picks is the one sent.</summary>
    <Fact>
    Public Sub DialogOptionLetsTheUserPickTheFileInGalnoDexsDialog()
        File.WriteAllText(InDir("chosen.csv"), "1,2,3")
        Dim types As String = Nothing
        Dim user As New Thread(Sub()
                                   Dim dialog As Form = Nothing
                                   ServerProcess.WaitUntil(Function()
                                                               Try
                                                                   dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Pick a file")
                                                               Catch ex As InvalidOperationException
                                                               End Try
                                                               Return dialog IsNot Nothing
                                                           End Function, 60000)
                                   dialog?.Invoke(New MethodInvoker(Sub()
                                                                        Dim combos = dialog.Controls.OfType(Of ComboBox)()
                                                                        types = String.Join(";", combos.First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDownList).Items.Cast(Of Object))
                                                                        combos.First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = InDir("chosen.csv")
                                                                        dialog.AcceptButton.PerformClick()
                                                                    End Sub))
                               End Sub)
        user.IsBackground = True
        user.Start()

        Dim h = m_Host.Run("GETFILE " & InDir("start.txt") & " ""DIALOG:Pick a file"" EXT:txt;csv")

        user.Join(5000)
        Assert.Equal("Comma Delimited Files (*.csv);Text Files (*.txt)", types)
        m_Host.Expect(h, 1, "received 5 bytes")
        Assert.Equal("1,2,3", Encoding.ASCII.GetString(Received("start.txt")))
    End Sub

    ''' <summary>The command bar's AGENTTEST window: it has the agent connect to it and shows the answers
    ''' to the commands typed.</summary>
    <Fact>
    Public Sub AgentTesterShowsTheAnswersToTypedCommands()
        Using tester As New AgentTester(m_Host.Proxy)
            tester.Show()
            Dim send = tester.Controls.OfType(Of Button)().Single()
            Dim answers = tester.Controls.OfType(Of ListBox)().Single()
            Dim pumpUntil = Function(condition As Func(Of Boolean)) ServerProcess.WaitUntil(Function()
                                                                                                Application.DoEvents()
                                                                                                Return condition()
                                                                                            End Function, 20000)
            Assert.True(pumpUntil(Function() send.Enabled))
            tester.Controls.OfType(Of TextBox)().First().Text = "DIR " & m_Dir
            send.PerformClick()
            Assert.True(pumpUntil(Function() answers.Items.Contains("E")), String.Join(" / ", answers.Items.Cast(Of Object)))
            Assert.Equal({"> DIR " & m_Dir, "E"}, answers.Items.Cast(Of String)().Skip(2))
        End Using
    End Sub

End Class

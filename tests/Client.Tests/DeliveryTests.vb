' Delivered files: documents the server delivers (its console command deliver: rows in DeliverHdr
' and DeliverDtl, the file put into the inbox through the client's agent, then PUTROWS) appear in the
' Files tab's Inbox grid, and the grid's context menu (ctxGridsDelivery) does its work on them. The
' user CLERK of the sample users signs on, so that these documents stay apart from other tests' user.
' One client serves these tests; each delivers documents of its own under new names.
Public NotInheritable Class DeliveryClient
    Implements IDisposable

    Public Const User As String = "CLERK"
    Public ReadOnly Session As New ClientSession()
    Public ReadOnly Inbox As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users", User, "DRADEREX1", ClientSession.Company, "Inbox")

    Public Sub New()
        Session.StartClient(ClientSession.SignOnArguments("clerk1", User))
        Session.WaitSignedOn()
        ' The Files tab, its InBox page.
        Session.Probe("set mdiMain.LeftPaneTabControl.SelectedIndex 2")
        ClientSession.WaitFor(Function() Session.Query("mdiMain.grdInbox.DownLoaded") = "True" OrElse Session.Query("mdiMain.grdInbox.Rows.Count") = "1", "the Inbox grid")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Session.Dispose()
    End Sub

End Class

Public Class DeliveryTests
    Implements IClassFixture(Of DeliveryClient)

    ' ctxGridsDelivery's items, in its order (ctxMi).
    Private Const MenuOpen As Integer = 1, MenuCopy As Integer = 3, MenuDelete As Integer = 4, MenuMove As Integer = 5, MenuExport As Integer = 6
    Private Const MenuSendMail As Integer = 7, MenuPrint As Integer = 9, MenuResendFaxes As Integer = 10, MenuRequest As Integer = 11, MenuRefresh As Integer = 12
    Private Const MenuFind As Integer = 14, MenuProperties As Integer = 16, MenuSelectAll As Integer = 18, MenuDeleteAllLocal As Integer = 20

    Private ReadOnly m_Client As DeliveryClient
    Private ReadOnly m_Session As ClientSession
    Private Shared s_Count As Integer

    Public Sub New(ByVal client As DeliveryClient)
        m_Client = client
        m_Session = client.Session
    End Sub

    ''' <summary>Has the server deliver a data-folder file under a new name; waits until the Inbox grid shows it.</summary>
    Private Function Deliver(ByVal file As String, Optional ByVal options As String = "", Optional ByVal grid As String = "grdInbox") As String
        Dim name = "T" & DateTime.Now.ToString("HHmmss") & Interlocked.Increment(s_Count).ToString() & Path.GetExtension(file).ToUpperInvariant()
        m_Session.ServerCommand("deliver DEMO " & DeliveryClient.User & " " & file & " name=" & name & " " & options)
        ClientSession.WaitFor(Function() m_Session.ServerLogged(name & " 0001 delivered"), "the server to deliver " & name)
        ClientSession.WaitFor(Function() RowOf(grid, name) >= 1, name & " in the grid " & grid)
        Return name
    End Function

    ''' <summary>The grid row of the document, or -1.</summary>
    Private Function RowOf(ByVal grid As String, ByVal name As String) As Integer
        Dim rows = m_Session.Probe("rows mdiMain." & grid & " FileName")
        Dim names = If(rows.Length = 0, New String() {}, rows.Split(New String() {" | "}, StringSplitOptions.None))
        Dim index = Array.IndexOf(names, name)
        Return If(index < 0, -1, index + 1)
    End Function

    ''' <summary>Right-clicks the document's row and clicks the context menu's item; the enabled items.</summary>
    Private Function MenuOn(ByVal grid As String, ByVal name As String, ByVal item As Integer) As String
        Dim enabled = m_Session.Probe("popup mdiMain." & grid & " " & RowOf(grid, name))
        m_Session.Click("mdiMain." & grid & ".ContextMenuStrip.Items(" & item & ")")
        Return enabled
    End Function

    Private Sub AssertNoErrors()
        Assert.False(m_Session.FormOpen("GarreFenFrm"), "error dialog: " & m_Session.Forms())
    End Sub

    <Fact>
    Public Sub DeliveredDocumentAppearsInTheInboxAndOpensInTheViewer()
        Dim name = Deliver("Deliveries/AGING.TXT", "title=AGED TRIAL BALANCE menu=AR.AGING")
        Assert.Equal(File.ReadAllText(Path.Combine(m_Session.DataFolder, "Deliveries", "AGING.TXT")), File.ReadAllText(Path.Combine(m_Client.Inbox, name)))
        Assert.Equal(name & ",0001,AGED TRIAL BALANCE,Aged Trial Balance", m_Session.Probe("rows mdiMain.grdInbox FileName,SeqNo,RepTitle,MenuOptDesc").Split(New String() {" | "}, StringSplitOptions.None).First(Function(r) r.StartsWith(name)))
        Dim enabled = MenuOn("grdInbox", name, MenuOpen)
        Assert.Contains("Open", enabled)
        Assert.Equal(m_Session.Query("mdiMain.grdInbox.Parent.ClientSize"), m_Session.Query("mdiMain.grdInbox.Size"))
        m_Session.WaitForForm("TextViewer")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.grdInbox.Rows(" & RowOf("grdInbox", name) & ").Style.Name") = "FileOpen", "the row shown as open")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub DeliveredDocumentIsNotReportedUnopenableForAnEarlierOneThatWas()
        ' No program here opens a PDF: the user is told the viewed PDF cannot be opened.
        File.WriteAllText(Path.Combine(m_Session.DataFolder, "BOOK.PDF"), "%PDF-1.4")
        Dim handled = m_Session.ClientLogCount("DeliveryPutRows (Exit)")
        Deliver("BOOK.PDF", "view=Y")
        m_Session.WaitForForm("MessageBoxForm")
        Assert.Equal("Can't open delivered item", m_Session.Query("MessageBoxForm.Text"))
        m_Session.AnswerMessageBox(0)
        ClientSession.WaitFor(Function() Not m_Session.FormOpen("MessageBoxForm"), "the message to close")
        Deliver("Deliveries/AGING.TXT")
        ClientSession.WaitFor(Function() m_Session.ClientLogCount("DeliveryPutRows (Exit)") > handled + 1 OrElse m_Session.FormOpen("MessageBoxForm"), "the delivery handled")
        Assert.False(m_Session.FormOpen("MessageBoxForm"), m_Session.Forms())
        ' On Windows the PDF's failed shell posts its done message and the closing dialog's answer
        ' drops its entry; this window system posts none.
        m_Session.Probe("call mdiMain.mFileProcs.Clear")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub DeleteMovesToDeletedThenDeletesForGood()
        Dim name = Deliver("Deliveries/AGING.TXT")
        MenuOn("grdInbox", name, MenuDelete)
        ClientSession.WaitFor(Function() RowOf("grdInbox", name) = -1 AndAlso RowOf("grdDeleted", name) >= 1, name & " on the Deleted page")
        m_Session.Probe("set mdiMain.AmsFiles.SelectedIndex 1")
        Assert.Equal(m_Session.Query("mdiMain.grdDeleted.Parent.ClientSize"), m_Session.Query("mdiMain.grdDeleted.Size"))
        MenuOn("grdDeleted", name, MenuDelete)
        m_Session.AnswerMessageBox(0)
        ClientSession.WaitFor(Function() RowOf("grdDeleted", name) = -1, name & " deleted for good")
        Assert.False(File.Exists(Path.Combine(m_Client.Inbox, name)))
        m_Session.Probe("set mdiMain.AmsFiles.SelectedIndex 0")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub RequestFromServerDeliversTheMissingFileAgain()
        Dim name = Deliver("Deliveries/SALES01.ARF")
        File.Delete(Path.Combine(m_Client.Inbox, name))
        MenuOn("grdInbox", name, MenuRefresh)
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.grdInbox.Rows(" & RowOf("grdInbox", name) & ").Style.Name") = "NotDownloaded", name & " not downloaded")
        Assert.Contains("Request from Server", MenuOn("grdInbox", name, MenuRequest))
        m_Session.AnswerMessageBox(0)
        Assert.True(File.Exists(Path.Combine(m_Client.Inbox, name)))
        Assert.True(m_Session.ServerLogged(name & " 0001 requested again"))
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub FaxIsSentOnDeliveryAndMovedToDeleted()
        Dim outbox = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FaxOutbox")
        Dim jobs = Function() If(Directory.Exists(outbox), Directory.GetFiles(outbox, "*.job").Where(Function(j) File.ReadAllText(j).Contains("Recipient=Front Desk")).Count(), 0)
        Dim before = jobs()
        ' A fax delivery is faxed at once and its row goes to the Deleted page.
        Dim name = Deliver("Deliveries/AGING.TXT", "type=F dest=5551234 Front Desk", "grdDeleted")
        Assert.Equal(before + 1, jobs())
        ' Sent: the row is marked so, and Re-send Unsent Faxes is not offered for it.
        m_Session.Probe("set mdiMain.AmsFiles.SelectedIndex 1")
        Assert.DoesNotContain("Re-send Unsent Faxes", m_Session.Probe("popup mdiMain.grdDeleted " & RowOf("grdDeleted", name)))
        m_Session.Probe("key mdiMain.grdDeleted Escape")
        m_Session.Probe("set mdiMain.AmsFiles.SelectedIndex 0")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub RetentionRulesMoveOldInboxRowsToDeleted()
        ' Retention rules (Options): the Inbox keeps documents 30 days, the Deleted page 45. Sent 40
        ' days ago, the document goes to the Deleted page.
        m_Session.Probe("set mdiMain.oEnv.RetentionRulesInbox 30")
        Dim old = Deliver("Deliveries/AGING.TXT", "sent=" & DateTime.Today.AddDays(-40).ToString("yyyy-MM-dd"))
        Dim recent = Deliver("Deliveries/AGING.TXT")
        ' What the client does at sign-off (on Tuesdays and Saturdays).
        m_Session.Probe("call mdiMain.ProcessRetentionRules")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.grdInbox.DownLoaded") = "False", "the retention rules")
        MenuOn("grdInbox", recent, MenuRefresh)
        ClientSession.WaitFor(Function() RowOf("grdInbox", old) = -1, old & " out of the Inbox")
        Assert.True(RowOf("grdInbox", recent) >= 1)
        m_Session.Probe("call mdiMain.grdDeleted.UpdateGrid")
        ClientSession.WaitFor(Function() RowOf("grdDeleted", old) >= 1, old & " on the Deleted page")
        m_Session.Probe("set mdiMain.oEnv.RetentionRulesInbox 45")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub PrintSendsTheReportToThePrinter()
        Dim name = Deliver("Deliveries/SALES01.ARF")
        Dim spool = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim printed = Function() If(Directory.Exists(spool), Directory.GetFiles(spool, "*.pdf").Length, 0)
        Dim before = printed()
        Assert.Contains("Print", MenuOn("grdInbox", name, MenuPrint))
        ' The Print item's submenu lists the printers; the user picks the CUPS queue PDF.
        Dim printers = CInt(m_Session.Query("mdiMain.grdInbox.ContextMenuStrip.Items(" & MenuPrint & ").DropDownItems.Count"))
        Dim pdf = Enumerable.Range(0, printers).First(Function(i) m_Session.Query("mdiMain.grdInbox.ContextMenuStrip.Items(" & MenuPrint & ").DropDownItems(" & i & ").Text") = "PDF")
        m_Session.Click("mdiMain.grdInbox.ContextMenuStrip.Items(" & MenuPrint & ").DropDownItems(" & pdf & ")")
        ClientSession.WaitFor(Function() printed() > before, "the printout")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub PrintedPclTakesEveryRowOfItsBodyFileOutOfTheInbox()
        Dim body = "B" & DateTime.Now.Ticks.ToString()
        File.WriteAllText(Path.Combine(m_Session.DataFolder, "PAGE.PCL"), "PAGE")
        Dim parts = Enumerable.Range(0, 3).Select(Function(i) Deliver("Deliveries/AGING.TXT", "body=" & body)).ToList()
        Dim name = Deliver("PAGE.PCL", "body=" & body)
        MenuOn("grdInbox", name, MenuPrint)
        Dim printers = CInt(m_Session.Query("mdiMain.grdInbox.ContextMenuStrip.Items(" & MenuPrint & ").DropDownItems.Count"))
        Dim pdf = Enumerable.Range(0, printers).First(Function(i) m_Session.Query("mdiMain.grdInbox.ContextMenuStrip.Items(" & MenuPrint & ").DropDownItems(" & i & ").Text") = "PDF")
        m_Session.Click("mdiMain.grdInbox.ContextMenuStrip.Items(" & MenuPrint & ").DropDownItems(" & pdf & ")")
        ClientSession.WaitFor(Function() RowOf("grdInbox", name) = -1, name & " out of the Inbox")
        Assert.Equal({-1, -1, -1}, parts.Select(Function(p) RowOf("grdInbox", p)))
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub PdfToPrintWithNoPrinterNamedGoesToThePdfReader()
        ' No PDF reader here: as for a PDF with a printer named, the user is offered to install one.
        File.WriteAllText(Path.Combine(m_Session.DataFolder, "BOOK.PDF"), "%PDF-1.4")
        Deliver("BOOK.PDF", "print=Y")
        m_Session.WaitForForm("MessageBoxForm")
        Assert.Equal("Acrobat Reader Missing", m_Session.Query("MessageBoxForm.Text"))
        m_Session.AnswerMessageBox(1)
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub ExportCopiesTheFileWhereTheUserChooses()
        Dim name = Deliver("Deliveries/SALES01.ARF", "title=SALES")
        Dim target = Path.Combine(Path.GetTempPath(), "export-" & name)
        Assert.Contains("Export...", MenuOn("grdInbox", name, MenuExport))
        ClientSession.WaitFor(Function() m_Session.Forms().Contains("Choose where to Export File: SALES"), "the export dialog")
        m_Session.ChooseFile(target)
        ClientSession.WaitFor(Function() File.Exists(target), "the exported file")
        Assert.Equal(File.ReadAllBytes(Path.Combine(m_Client.Inbox, name)), File.ReadAllBytes(target))
        File.Delete(target)
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub ExportOfTwoWhereTheSecondSaveIsCancelledLeavesTheFirstExport()
        Dim arf = Deliver("Deliveries/SALES01.ARF", "title=ARF")
        Dim txt = Deliver("Deliveries/AGING.TXT", "title=TXT")
        Dim target = Path.Combine(Path.GetTempPath(), "export-" & arf)
        Dim exits = m_Session.ClientLogCount("CopyMoveDeleteGridFile (Exit)")
        m_Session.Probe("popup mdiMain.grdInbox " & RowOf("grdInbox", arf))
        m_Session.Probe("set mdiMain.grdInbox.Rows(" & RowOf("grdInbox", txt) & ").Selected True")
        m_Session.Click("mdiMain.grdInbox.ContextMenuStrip.Items(" & MenuExport & ")")
        ' The rows' order decides which file's dialog comes first: it is saved, the other cancelled.
        m_Session.WaitForForm("DialogForm")
        Dim saved = If(m_Session.Query("DialogForm.Text").EndsWith("ARF"), arf, txt)
        m_Session.Probe("set DialogForm.owner.fileNameComboBox.Text " & target)
        m_Session.Click("DialogForm.owner.openSaveButton")
        ClientSession.WaitFor(Function() m_Session.Query("DialogForm.Text").EndsWith(If(saved = arf, "TXT", "ARF")), "the second export dialog")
        m_Session.Click("DialogForm.owner.cancelButton")
        ClientSession.WaitFor(Function() m_Session.ClientLogCount("CopyMoveDeleteGridFile (Exit)") > exits, "the export to end")
        Assert.Equal(File.ReadAllBytes(Path.Combine(m_Client.Inbox, saved)), File.ReadAllBytes(target))
        File.Delete(target)
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub PagesAreAddedRenamedAndDeletedAndDocumentsMoveToThem()
        Dim name = Deliver("Deliveries/AGING.TXT")
        Dim page = "Page" & DateTime.Now.ToString("HHmmss")
        Dim pages = CInt(m_Session.Query("mdiMain.AmsFiles.Pages.Count"))
        ' Files tab: right-click the InBox page's caption, Add Page.
        m_Session.Probe("popup mdiMain.AmsFiles at 8")
        m_Session.Click("mdiMain.AmsFiles.ContextMenuStrip.Items(0)")
        m_Session.WaitForForm("draderexInputBox")
        m_Session.SetText("draderexInputBox.txtAnswer", page)
        m_Session.Click("draderexInputBox.cmdOK")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.AmsFiles.Pages.Count") = (pages + 1).ToString(), "the new page")
        Dim grid = "AmsFiles.Pages(" & pages & ").Controls(0)"
        ' Move the document there.
        MenuOn("grdInbox", name, MenuMove)
        m_Session.WaitForForm("FileMaint")
        m_Session.Probe("set FileMaint.AmsListBox1.SelectedIndex " & (pages - 1))
        Assert.Equal(page, m_Session.Query("FileMaint.PageName"))
        m_Session.Click("FileMaint.cmdContinue")
        ClientSession.WaitFor(Function() RowOf("grdInbox", name) = -1 AndAlso RowOf(grid, name) >= 1, name & " on the new page")
        ' Rename the page, then delete it with its documents.
        Dim caption = CInt(m_Session.Query("mdiMain.AmsFiles.Pages(" & pages & ").CaptionBounds.Height"))
        m_Session.Probe("set mdiMain.AmsFiles.SelectedIndex " & pages)
        m_Session.Probe("popup mdiMain.AmsFiles at " & (pages * caption + caption \ 2))
        m_Session.Click("mdiMain.AmsFiles.ContextMenuStrip.Items(2)")
        m_Session.WaitForForm("draderexInputBox")
        m_Session.SetText("draderexInputBox.txtAnswer", page & "X")
        m_Session.Click("draderexInputBox.cmdOK")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.AmsFiles.Pages(" & pages & ").Text") = page & "X", "the renamed page")
        m_Session.Probe("popup mdiMain.AmsFiles at " & (pages * caption + caption \ 2))
        m_Session.Click("mdiMain.AmsFiles.ContextMenuStrip.Items(1)")
        m_Session.AnswerMessageBox(0)
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.AmsFiles.Pages.Count") = pages.ToString(), "the page to go")
        Assert.False(File.Exists(Path.Combine(m_Client.Inbox, name)))
        m_Session.Probe("set mdiMain.AmsFiles.SelectedIndex 0")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub MoveToTwoNewPagesMadeInThePageChoiceMakesBoth()
        Dim name = Deliver("Deliveries/AGING.TXT")
        Dim stamp = DateTime.Now.ToString("HHmmss")
        Dim pages = CInt(m_Session.Query("mdiMain.AmsFiles.Pages.Count"))
        ' Two pages made with New Page in the page choice; the document moves to the second.
        MenuOn("grdInbox", name, MenuMove)
        m_Session.WaitForForm("FileMaint")
        For Each page In {"A" & stamp, "B" & stamp}
            m_Session.Click("FileMaint.cmdNewPage")
            m_Session.WaitForForm("Form")
            m_Session.Probe("set Form.Controls(0).Text " & page)
            m_Session.Click("Form.AcceptButton")
            ClientSession.WaitFor(Function() m_Session.Query("FileMaint.PageName") = page, "the page " & page & " chosen")
        Next
        m_Session.Click("FileMaint.cmdContinue")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.AmsFiles.Pages.Count") = (pages + 2).ToString(), "both new pages")
        ClientSession.WaitFor(Function() RowOf("AmsFiles.Pages(" & (pages + 1) & ").Controls(0)", name) >= 1, name & " on the second new page")
        ' Both deleted again, the document with them.
        Dim caption = CInt(m_Session.Query("mdiMain.AmsFiles.Pages(" & pages & ").CaptionBounds.Height"))
        For Each count In {pages + 1, pages}
            m_Session.Probe("set mdiMain.AmsFiles.SelectedIndex " & pages)
            m_Session.Probe("popup mdiMain.AmsFiles at " & (pages * caption + caption \ 2))
            m_Session.Click("mdiMain.AmsFiles.ContextMenuStrip.Items(1)")
            m_Session.AnswerMessageBox(0)
            ClientSession.WaitFor(Function() m_Session.Query("mdiMain.AmsFiles.Pages.Count") = count.ToString(), "the page to go")
        Next
        m_Session.Probe("set mdiMain.AmsFiles.SelectedIndex 0")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub PropertiesFindInMenuTreeAndSelectAll()
        Dim name = Deliver("Deliveries/AGING.TXT", "job=ARAGE menu=AR.AGING title=AGED")
        Deliver("Deliveries/AGING.TXT")
        MenuOn("grdInbox", name, MenuProperties)
        m_Session.WaitForForm("PropertySheet")
        ' A row for each of the row's columns but Via (the date as the date alone).
        Assert.True(CInt(m_Session.Query("PropertySheet.C1FlexGrid1.Rows.Count")) > 30)
        AssertNoErrors()
        m_Session.Probe("call PropertySheet.Close")
        ClientSession.WaitFor(Function() Not m_Session.FormOpen("PropertySheet"), "the properties to close")
        MenuOn("grdInbox", name, MenuFind)
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.LeftPaneTabControl.SelectedIndex") = "0", "the menu tab")
        ' The option found is painted, and the tree selects its category (mCrntNode).
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.tvMenu.SelectedNode") <> "null", "the tree's selected node")
        Assert.EndsWith("Reports", m_Session.Query("mdiMain.tvMenu.SelectedNode.Text"))
        Assert.Equal("Color [Blue]", m_Session.Query("mdiMain.tvMenu.SelectedNode.Nodes(1).BackColor"))
        m_Session.Probe("set mdiMain.LeftPaneTabControl.SelectedIndex 2")
        MenuOn("grdInbox", name, MenuSelectAll)
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.grdInbox.Selection.r2") = (CInt(m_Session.Query("mdiMain.grdInbox.Rows.Count")) - 1).ToString() AndAlso m_Session.Query("mdiMain.grdInbox.Selection.r1") = "1", "all rows selected")
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub DeleteAllLocalFilesLeavesTheMenu()
        Dim name = Deliver("Deliveries/AGING.TXT")
        For Each viewer In {"TextViewer", "ReportViewerForm"}
            While m_Session.FormOpen(viewer)
                m_Session.Probe("call " & viewer & ".Close")
                Thread.Sleep(500)
            End While
        Next
        MenuOn("grdInbox", name, MenuDeleteAllLocal)
        m_Session.AnswerMessageBox(0)
        ClientSession.WaitFor(Function() Not File.Exists(Path.Combine(m_Client.Inbox, name)), "the local files to go")
        Assert.True(File.Exists(Path.Combine(m_Client.Inbox, "Menu.csv")))
        Assert.Equal("NotDownloaded", m_Session.Query("mdiMain.grdInbox.Rows(" & RowOf("grdInbox", name) & ").Style.Name"))
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub SendMailSendsTheDocumentThroughTheMailClient()
        ' The mail stand-in is the user's default mail client; the compose window is the user's.
        MailClient.Program.Register(True)
        Dim name = Deliver("Deliveries/AGING.TXT", "title=AGED TRIAL BALANCE")
        Dim outbox = MailClient.Outbox.Folder()
        Dim sent = Function() If(Directory.Exists(outbox), Directory.GetFiles(outbox, "*.eml").Select(Function(f) File.ReadAllText(f)).FirstOrDefault(Function(t) t.Contains("filename=""" & name & """")), Nothing)
        Assert.Contains("Send Mail", MenuOn("grdInbox", name, MenuSendMail))
        Assert.True(MailUser.SendTo("AGED TRIAL BALANCE - Message", "customer@example.com"), "no compose window")
        ClientSession.WaitFor(Function() sent() IsNot Nothing, "the mail with " & name)
        AssertNoErrors()
    End Sub

    <Fact>
    Public Sub FaxThatFailedIsOfferedForResendAndResendSendsIt()
        Dim outbox = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FaxOutbox")
        Dim held = outbox & ".held"
        Dim jobs = Function() If(Directory.Exists(outbox), Directory.GetFiles(outbox, "*.job").Where(Function(j) File.ReadAllText(j).Contains("Recipient=Resend Desk")).Count(), 0)
        Dim faxError = Sub()
                           m_Session.WaitForForm("GarreFenFrm")
                           Assert.Contains("An error occurred Faxing in DeliveryPutRows.", m_Session.Query("GarreFenFrm.ErrString"))
                           m_Session.Probe("call GarreFenFrm.Close")
                       End Sub
        Dim name As String
        ' The fax service cannot queue faxes: its outbox is not there (a file stands in its way).
        If Directory.Exists(outbox) Then Directory.Move(outbox, held)
        File.WriteAllText(outbox, "")
        Try
            name = Deliver("Deliveries/AGING.TXT", "type=F dest=5551234 Resend Desk")
            faxError()
            ' Not sent: the row stays in the Inbox; re-sent while the service still cannot queue it,
            ' it fails again and stays there.
            Assert.Contains("Re-send Unsent Faxes", MenuOn("grdInbox", name, MenuResendFaxes))
            faxError()
            Assert.Equal("EmailFaxNotSent", m_Session.Query("mdiMain.grdInbox.Rows(" & RowOf("grdInbox", name) & ").Style.Name"))
        Finally
            File.Delete(outbox)
            If Directory.Exists(held) Then Directory.Move(held, outbox)
        End Try
        Dim before = jobs()
        Assert.Contains("Re-send Unsent Faxes", MenuOn("grdInbox", name, MenuResendFaxes))
        ClientSession.WaitFor(Function() RowOf("grdInbox", name) = -1 AndAlso RowOf("grdDeleted", name) >= 1, name & " faxed and on the Deleted page")
        Assert.Equal(before + 1, jobs())
        AssertNoErrors()
    End Sub

End Class

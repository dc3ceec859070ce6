' Options > Client Configuration, File > Print Screen and local files opened with File > Open
' or dropped on the window, in a signed-on client. One client serves these tests.
Public Class SettingsTests
    Implements IClassFixture(Of SignedOnClient)

    Private Shared ReadOnly s_Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly m_Session As ClientSession
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "SettingsTests-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal client As SignedOnClient)
        m_Session = client.Session
        Directory.CreateDirectory(m_Folder)
    End Sub

    Private Sub OpenSettings(ByVal tab As Integer)
        OpenSettings(m_Session, tab)
    End Sub

    Friend Shared Sub OpenSettings(ByVal s As ClientSession, ByVal tab As Integer)
        s.Click("mdiMain.tsmiOptionsEnvironmentScheme")
        s.WaitForForm("frmZalsaVioSettings")
        s.Probe("set frmZalsaVioSettings.SSTab1.SelectedIndex " & tab)
    End Sub

    Private Sub Closed(ByVal form As String)
        Closed(m_Session, form)
    End Sub

    Friend Shared Sub Closed(ByVal s As ClientSession, ByVal form As String)
        ClientSession.WaitFor(Function() Not s.FormOpen(form), form & " to close")
        Assert.False(s.FormOpen("GarreFenFrm"), "An error dialog is open.")
    End Sub

    <Fact>
    Public Sub MainAppSettingsAreSavedAndTakeEffect()
        OpenSettings(0)
        m_Session.Probe("set frmZalsaVioSettings.chkShowToolBar.Checked False")
        m_Session.Click("frmZalsaVioSettings.cmdOk")
        Closed("frmZalsaVioSettings")
        Assert.Equal("False", m_Session.Query("mdiMain.ToolStripPanel1.Visible"))
        Dim xml = m_Session.Query("mdiMain.oEnv.SchemesXmlFile")
        Assert.Contains("<ShowToolbar>False</ShowToolbar>", File.ReadAllText(xml))

        OpenSettings(0)
        Assert.Equal("False", m_Session.Query("frmZalsaVioSettings.chkShowToolBar.Checked"))
        m_Session.Probe("set frmZalsaVioSettings.chkShowToolBar.Checked True")
        m_Session.Click("frmZalsaVioSettings.cmdOk")
        Closed("frmZalsaVioSettings")
        Assert.Equal("True", m_Session.Query("mdiMain.ToolStripPanel1.Visible"))
    End Sub

    <Fact>
    Public Sub NewColorSchemeIsSavedAppliedToTheOpenScreenAndDeleted()
        m_Session.Probe("open mdiMain.tvMenu Invoice Entry")
        m_Session.WaitForForm("draderexFormBase")
        Dim scheme = "Teal" & DateTime.Now.Ticks Mod 100000
        Dim schemeFile = Path.Combine(s_Bin, scheme & ".DraderexESF")
        Dim xml = m_Session.Query("mdiMain.oEnv.SchemesXmlFile")
        Dim xmlBefore = File.ReadAllBytes(xml)
        Try
            SchemeIsSavedAppliedAndDeleted(scheme, schemeFile, xml)
        Finally
            ' Leaves bin/ as it was for the next run.
            File.Delete(schemeFile)
            File.WriteAllBytes(xml, xmlBefore)
        End Try
    End Sub

    Private Sub SchemeIsSavedAppliedAndDeleted(ByVal scheme As String, ByVal schemeFile As String, ByVal xml As String)
        OpenSettings(2)
        m_Session.Click("frmZalsaVioSettings.cmdAddNewScheme")
        m_Session.WaitForForm("Form")
        m_Session.Probe("set Form.Controls(0).Text " & scheme)
        m_Session.Click("Form.AcceptButton")
        ClientSession.WaitFor(Function() File.Exists(schemeFile), "the scheme file")
        Assert.Equal(scheme, m_Session.Query("frmZalsaVioSettings.cboScheme.Text"))

        ChoosePanelColour(128)
        ' OK asks to save the changed scheme, then to apply it to the companies using it.
        m_Session.Click("frmZalsaVioSettings.cmdOKColor")
        SaveAndApply()
        Closed("frmZalsaVioSettings")

        Dim teal = ColorTranslator.ToWin32(Color.FromArgb(0, 128, 128)).ToString()
        ClientSession.WaitFor(Function() File.ReadAllLines(schemeFile).ElementAtOrDefault(2) = teal, "the panel colour in " & schemeFile)
        ClientSession.WaitFor(Function() File.ReadAllText(xml).Contains(scheme & ".DraderexESF"), "the scheme in " & xml)
        Assert.Equal("0,128,128", String.Join(",", {"R", "G", "B"}.Select(Function(c) m_Session.Query("draderexFormBase.PanelCtl.BackColor." & c))))

        OpenSettings(2)
        Assert.Equal(scheme, m_Session.Query("frmZalsaVioSettings.cboScheme.Text"))
        ' Changed, then another scheme chosen in the list: the changes are offered for the scheme
        ' they were made to, and saved there.
        ChoosePanelColour(64)
        m_Session.Probe("key frmZalsaVioSettings.cboScheme " & If(m_Session.Query("frmZalsaVioSettings.cboScheme.SelectedIndex") = "0", "Down", "Up"))
        SaveAndApply(scheme)
        Dim green = ColorTranslator.ToWin32(Color.FromArgb(0, 128, 64)).ToString()
        ClientSession.WaitFor(Function() File.ReadAllLines(schemeFile).ElementAtOrDefault(2) = green, "the changed panel colour in " & schemeFile)
        m_Session.Probe("set frmZalsaVioSettings.cboScheme.Text " & scheme)
        m_Session.Click("frmZalsaVioSettings.cmdDelete")
        m_Session.AnswerMessageBox(0)
        ClientSession.WaitFor(Function() Not File.Exists(schemeFile), "the scheme file to be deleted")
        ClientSession.WaitFor(Function() Not File.ReadAllText(xml).Contains(scheme & ".DraderexESF"), "the scheme to leave " & xml)
        ' The built-in scheme cannot be deleted.
        m_Session.Probe("set frmZalsaVioSettings.cboScheme.Text DraderexDefault")
        Assert.Equal("DraderexDefault", m_Session.Query("frmZalsaVioSettings.cboScheme.Text"))
        Assert.Equal("False", m_Session.Query("frmZalsaVioSettings.cmdDelete.Enabled"))
        m_Session.Click("frmZalsaVioSettings.cmdCancel")
        Closed("frmZalsaVioSettings")
    End Sub

    ''' <summary>The panel colour (0, 128, blue), chosen in the colour dialog.</summary>
    Private Sub ChoosePanelColour(ByVal blue As Integer)
        m_Session.Probe("raise frmZalsaVioSettings.lblPanelColor Click")
        m_Session.WaitForForm("DialogForm")
        m_Session.Probe("set DialogForm.owner.redTextBox.Text 0")
        m_Session.Probe("set DialogForm.owner.greenTextBox.Text 128")
        m_Session.Probe("set DialogForm.owner.blueTextBox.Text " & blue)
        m_Session.Probe("call DialogForm.owner.UpdateFromRGBTextBoxes")
        m_Session.Click("DialogForm.owner.okButton")
        Closed("DialogForm")
        Assert.Equal(blue.ToString(), m_Session.Query("frmZalsaVioSettings.lblPanelColor.BackColor.B"))
    End Sub

    ''' <summary>Answers Yes to the boxes that save a changed scheme, then apply it to the companies
    ''' using it, each awaited by its caption; the first names the scheme when one is given.</summary>
    Private Sub SaveAndApply(Optional ByVal scheme As String = Nothing)
        For Each caption In {"Save Scheme Changes?", "Apply Changes?"}
            ClientSession.WaitFor(Function() m_Session.Forms().Contains("MessageBoxForm:" & caption), "the " & caption & " box")
            If scheme IsNot Nothing AndAlso caption.StartsWith("Save") Then Assert.Contains("Scheme " & scheme & ".", m_Session.Query("MessageBoxForm.msgbox_text"))
            m_Session.AnswerMessageBox(0)
            ClientSession.WaitFor(Function() Not m_Session.Forms().Contains("MessageBoxForm:" & caption), "the " & caption & " box to close")
        Next
    End Sub

    Private Sub OpenPrintScreen()
        m_Session.Click("mdiMain.tsmiFilePrintScreen")
        m_Session.WaitForForm("PrintScreen")
    End Sub

    Private Sub PrintScreenButton(ByVal tag As String)
        m_Session.Probe("raise PrintScreen.ToolBar1 ButtonClick " & tag)
    End Sub

    <Fact>
    Public Sub PrintScreenPrintsAndCopiesTheScreen()
        Dim printouts = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(printouts)
        Dim before = Directory.GetFiles(printouts).Length
        OpenPrintScreen()
        Assert.Equal("Print Preview  (PDF)", m_Session.Query("PrintScreen.Text"))
        PrintScreenButton("Print Setup")
        m_Session.WaitForForm("DialogForm")
        m_Session.Click("DialogForm.owner.accept_button")
        Closed("DialogForm")
        PrintScreenButton("Print")
        Closed("PrintScreen")
        ClientSession.WaitFor(Function() Directory.GetFiles(printouts).Length > before, "the printout")

        OpenPrintScreen()
        PrintScreenButton("To Clipboard")
        Closed("PrintScreen")
    End Sub

    <Fact>
    Public Sub PrintScreenSavesASelectedAreaAsAFileAndNumbered()
        OpenPrintScreen()
        PrintScreenButton("Select Area")
        m_Session.WaitForForm("PrintScreenGetArea")
        ' A drag of the X pointer over the overlay (the whole screen) from (10,20) to (130,80): an area of
        ' 120 by 60. (The real pointer, on the overlay when it shows, moves it as well.)
        ClientSession.Pointer("mousemove 10 20 mousedown 1 mousemove 130 80 mouseup 1")
        Closed("PrintScreenGetArea")
        Assert.Equal("120", m_Session.Query("PrintScreen.PictureBox1.Image.Width"))
        Assert.Equal("60", m_Session.Query("PrintScreen.PictureBox1.Image.Height"))

        Dim saved = Path.Combine(m_Folder, "area.png")
        PrintScreenButton("Save As")
        m_Session.ChooseFile(saved)
        Closed("PrintScreen")
        Using shot = Image.FromFile(saved)
            Assert.Equal(New Size(120, 60), shot.Size)
        End Using

        ' Save Numbered offers the next number each time: the first in the folder chosen, the
        ' second there by itself.
        OpenPrintScreen()
        PrintScreenButton("Save Numbered")
        m_Session.WaitForForm("DialogForm")
        Assert.Equal("ScreenCapture_0001", m_Session.Query("DialogForm.owner.fileNameComboBox.Text"))
        m_Session.ChooseFile(Path.Combine(m_Folder, "ScreenCapture_0001.jpg"))
        Closed("PrintScreen")
        OpenPrintScreen()
        PrintScreenButton("Save Numbered")
        m_Session.WaitForForm("DialogForm")
        m_Session.Click("DialogForm.owner.openSaveButton")
        Closed("PrintScreen")
        Assert.Equal({"ScreenCapture_0001.jpg", "ScreenCapture_0002.jpg"}, Directory.GetFiles(m_Folder, "ScreenCapture*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        ' A .jpg holds a JPEG image.
        Using shot = Image.FromFile(Path.Combine(m_Folder, "ScreenCapture_0001.jpg"))
            Assert.Equal(Imaging.ImageFormat.Jpeg, shot.RawFormat)
        End Using
        Assert.Equal("True", m_Session.Query("mdiMain.Enabled"))
    End Sub

    <Fact>
    Public Sub LocalFilesOpenInTheirViewers()
        Dim text = Path.Combine(m_Folder, "note.txt")
        File.WriteAllText(text, "Hello from a local file")
        m_Session.Click("mdiMain.tsmiFileOpen")
        m_Session.ChooseFile(text)
        m_Session.WaitForForm("TextViewer")

        ' Files dropped on the main window.
        Dim picture = Path.Combine(m_Folder, "pic.png")
        Using bitmap As New Bitmap(40, 30)
            bitmap.Save(picture, Imaging.ImageFormat.Png)
        End Using
        Dim csv = Path.Combine(m_Folder, "data.csv")
        File.WriteAllText(csv, "Name,Amount" & vbCrLf & "Jo,12" & vbCrLf)
        Dim pdf = Path.Combine(m_Folder, "doc.pdf")
        File.WriteAllText(pdf, MinimalPdf)
        Dim report = Path.Combine(m_Folder, "sample.arf")
        File.Copy(Path.Combine(s_Bin, "sample.arf"), report)
        Dim cube = Path.Combine(m_Folder, "sample.yac")
        File.Copy(Path.Combine(s_Bin, "sample.yac"), cube)

        For Each dropped In {picture, csv, pdf, report, cube}
            m_Session.Probe("raise mdiMain DragDrop " & dropped)
        Next
        m_Session.WaitForForm("ImgViewer")
        ClientSession.WaitFor(Function() m_Session.Forms().Split("|"c).Count(Function(f) f.Trim().StartsWith("TextViewer:")) = 2, "the CSV file's viewer")
        m_Session.WaitForForm("PdfViewer")
        m_Session.WaitForForm("ReportViewerForm")
        ' The cube opens in cube.exe.
        Dim viewer As Process = Nothing
        ClientSession.WaitFor(Function()
                                  viewer = Process.GetProcesses().FirstOrDefault(Function(p) CommandLine(p).Contains("cube.exe") AndAlso CommandLine(p).Contains(cube))
                                  Return viewer IsNot Nothing
                              End Function, "cube.exe with the cube")
        viewer.Kill()
        Assert.False(m_Session.FormOpen("GarreFenFrm"))
    End Sub

    ''' <summary>A click on a button of the main toolbar, as the mouse gives it (over it, down, up).</summary>
    Private Sub MainToolbarButton(ByVal button As String)
        Dim x = CInt(m_Session.Query("mdiMain." & button & ".Bounds.X")) + 5
        Dim y = CInt(m_Session.Query("mdiMain." & button & ".Bounds.Y")) + 5
        m_Session.Probe("raise mdiMain.tsMain MouseMove " & x & " " & y)
        m_Session.Probe("mouse mdiMain.tsMain " & x & " " & y)
    End Sub

    <Fact>
    Public Sub MainToolbarSavesAndPrintsTheReportWindow()
        Dim report = Path.Combine(m_Folder, "toolbar.arf")
        File.Copy(Path.Combine(s_Bin, "sample.arf"), report)
        m_Session.Click("mdiMain.tsmiFileOpen")
        m_Session.ChooseFile(report)
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.ActiveMdiChild.Text").EndsWith("toolbar.arf"), "the report window")

        Dim saved = Path.Combine(m_Folder, "saved.arf")
        MainToolbarButton("tsbSave")
        m_Session.ChooseFile(saved)
        ClientSession.WaitFor(Function() File.Exists(saved) AndAlso New FileInfo(saved).Length = New FileInfo(report).Length, "the saved report")
        Assert.Equal(File.ReadAllBytes(report), File.ReadAllBytes(saved))

        Dim printouts = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(printouts)
        Dim before = Directory.GetFiles(printouts).Length
        MainToolbarButton("tsbPrint")
        m_Session.WaitForForm("DialogForm")
        m_Session.Click("DialogForm.owner.accept_button")
        ClientSession.WaitFor(Function() Directory.GetFiles(printouts).Length > before, "the printout")
        Assert.False(m_Session.FormOpen("GarreFenFrm"))
    End Sub

    Private Shared Function CommandLine(ByVal p As Process) As String
        Try
            Return File.ReadAllText("/proc/" & p.Id & "/cmdline").Replace(vbNullChar, " ")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ' A one-page PDF with one line of text.
    Private Const MinimalPdf As String =
        "%PDF-1.4" & vbLf &
        "1 0 obj<</Type/Catalog/Pages 2 0 R>>endobj" & vbLf &
        "2 0 obj<</Type/Pages/Kids[3 0 R]/Count 1>>endobj" & vbLf &
        "3 0 obj<</Type/Page/Parent 2 0 R/MediaBox[0 0 300 200]/Contents 4 0 R/Resources<</Font<</F1 5 0 R>>>>>>endobj" & vbLf &
        "4 0 obj<</Length 41>>stream" & vbLf & "BT /F1 18 Tf 20 100 Td (Local PDF) Tj ET" & vbLf & "endstream endobj" & vbLf &
        "5 0 obj<</Type/Font/Subtype/Type1/BaseFont/Helvetica>>endobj" & vbLf &
        "trailer<</Root 1 0 R>>" & vbLf & "%%EOF"

End Class

' The settings kept in the database, read again at the next sign-on: a server and client of their own.
Public Class SettingsSignOnTests

    <Fact>
    Public Sub RetentionRulesAndSizesAreKeptInTheDatabaseForTheNextSignOn()
        Using s As New ClientSession()
            s.SignOn()
            Dim days = New Random().Next(2, 180)
            SettingsTests.OpenSettings(s, 3)
            s.Probe("set frmZalsaVioSettings.updnInbox.Value " & days)
            s.Click("frmZalsaVioSettings.cmdRetentionOK")
            SettingsTests.Closed(s, "frmZalsaVioSettings")
            Assert.Equal(days.ToString(), s.Query("mdiMain.UserSettingsSavedInDb.RetentionDaysInbox"))

            SettingsTests.OpenSettings(s, 4)
            Dim unlock = Not CBool(s.Query("frmZalsaVioSettings.ckUnlockGridAutoSize.Checked"))
            s.Probe("set frmZalsaVioSettings.ckUnlockGridAutoSize.Checked " & unlock)
            s.Click("frmZalsaVioSettings.cmdSizeOk")
            SettingsTests.Closed(s, "frmZalsaVioSettings")

            ' Exit saves them in MuClientSysSettings; the next sign-on reads them.
            s.Click("mdiMain.tsmiFileExit")
            Assert.True(s.ClientEnded(30000))
            s.SignOn()
            Assert.Equal(days.ToString(), s.Query("mdiMain.UserSettingsSavedInDb.RetentionDaysInbox"))
            Assert.Equal(unlock.ToString(), s.Query("mdiMain.UserSettingsSavedInDb.UnlockGridAutoSize"))
        End Using
    End Sub

    <Fact>
    Public Sub NewUsersMenuFontIsInsideTheSizesTabsRangeAtEachSignOn()
        Dim user = "NU" & New Random().Next(100000, 999999)
        Dim folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Users", user)
        Try
            Using s As New ClientSession()
                File.AppendAllLines(Path.Combine(s.DataFolder, "users.txt"), {ClientSession.Company & "," & user & ",newpw1"})
                Dim fontSize As String = Nothing
                For Each signOn In {1, 2}
                    s.StartClient(ClientSession.SignOnArguments("newpw1", user))
                    s.WaitSignedOn()
                    ' The stored size, a share of the screen's height, is one the Sizes tab offers (1 % to 3.6 %).
                    Dim stored = CSng(s.Query("mdiMain.UserSettingsSavedInDb.SizeOfMenuToolbarStatusBar"))
                    Assert.InRange(stored, 0.01F, 0.036F)
                    ' The status bar is laid out in the menu font, the same at each sign-on.
                    Assert.NotEqual("0", s.Query("mdiMain.StatusBarMdiMain1.CharWidth"))
                    If fontSize Is Nothing Then fontSize = s.Query("mdiMain.MainMenuStrip.Font.Size")
                    Assert.Equal(fontSize, s.Query("mdiMain.MainMenuStrip.Font.Size"))
                    s.Click("mdiMain.tsmiFileExit")
                    Assert.True(s.ClientEnded(30000))
                Next
            End Using
        Finally
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

End Class

Option Explicit On
Imports Microsoft.Win32
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Threading
Imports System.Runtime.InteropServices  ' need this for API calls too
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports Draderex.Utils
Imports FenvoZa.Messaging

Public Class ApplicationStarterForm

    ''' <summary>
    ''' OnLoad matches on these same values through its own integer constants, so changing them
    ''' means changing both.
    ''' </summary>
    Public Enum ExportFileType
        PDF = 1
        TXT = 2
        CSV = 3
    End Enum
    Private mxlApp As Excel.Application
#Region " Move App to Top of Z Order "
    Private Declare Function EnumWindows Lib "user32" (ByVal x As CallBack, ByVal y As Int32) As Int32
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hWnd As Int32, ByVal lpString As String, ByVal cch As Int32) As Int32
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hWnd As Int32) As Int32

    ''' <summary>
    ''' Set only while MoveAppToTopOfZOrder runs EnumWindows; read by EnumWindowsProc.
    ''' </summary>
    Private mstrWindowTitle As String
    Private Function EnumWindowsProc(ByVal hwnd As Int32, ByVal lParam As Int32) As Boolean
        Dim blnReturn As Boolean = True
        Dim lngReturnCode As Long
        Dim strWindowName As String

        Try
            ' ANSI buffer of 255 characters; longer titles are cut off, which matters only if
            ' the wanted title itself is longer.
            strWindowName = Space(255)
            lngReturnCode = GetWindowText(hwnd, strWindowName, 255)
            ' GetWindowText returns the number of characters copied. A window whose copied
            ' title is shorter than the wanted one is skipped, so the Substring below never
            ' reads past the copied text.
            If lngReturnCode >= mstrWindowTitle.Length Then
                System.Diagnostics.Debug.WriteLine("EnumWindowsProc: hWnd=" & hwnd & " Title=" & strWindowName)
                ' Prefix match, so the real title may carry more text after the wanted part.
                ' Returning False stops EnumWindows, so only the first matching window is
                ' raised.
                If mstrWindowTitle = strWindowName.Substring(0, mstrWindowTitle.Length) Then
                    System.Diagnostics.Debug.WriteLine("EnumWindowsProc: YEEAH...")
                    blnReturn = False
                    BringWindowToTop(hwnd)
                End If
            End If
        Catch oExcept As Exception
            ' Any failure also stops the enumeration.
            blnReturn = False
        End Try

        Return blnReturn
    End Function
    Public Sub MoveAppToTopOfZOrder(ByVal rstrAppName As String, ByVal rstrInputFileName As String)
        Dim lngEWPReturnCode As Long
        Dim intLastBackSlash As Integer
        Dim strFileName As String

        ' InStrRev is 1-based and Substring 0-based, so this starts just after the last
        ' backslash. For "C:\out\rep.doc", InStrRev gives 7 and Substring(7) gives "rep.doc".
        intLastBackSlash = InStrRev(rstrInputFileName, "\")
        If intLastBackSlash > 0 Then
            strFileName = rstrInputFileName.Substring(intLastBackSlash)
        Else
            strFileName = rstrInputFileName
        End If

        'get the correct string to use to find the application window
        If rstrAppName = "Word" Then
            ' Word's title starts with the file name while Excel's starts with the program
            ' name; either must match exactly up to its full length.
            mstrWindowTitle = strFileName & " - Microsoft Word"
        Else
            mstrWindowTitle = "Microsoft Excel - " & strFileName
        End If
        System.Diagnostics.Debug.WriteLine("MoveAppToTopOfZOrder: mstrWindowTitle=" & mstrWindowTitle)

        'has to be in here because of early binding to Word
        lngEWPReturnCode = EnumWindows(AddressOf EnumWindowsProc, 0)
        ' EnumWindows has finished its callbacks by now, so the title can be cleared.
        mstrWindowTitle = Nothing
    End Sub
#End Region
    Private Declare Auto Function FindExecutable Lib "shell32.dll" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As String) As Int32
    Private Declare Function GetEnvironmentVariable Lib "kernel32" Alias "GetEnvironmentVariableA" (ByVal lpName As String, ByVal lpBuffer As String, ByVal nSize As Int32) As Int32

    ''' <summary>
    ''' Must equal the number of ApplicationName members, since it sizes the delegate array.
    ''' </summary>
    Private Const NoOfApplications As Integer = 7
    Private Enum ApplicationName
        Excel = 1
        Word = 2
        Wordpad = 3
        AcrobatReader = 4
        EMail = 5
        ZipAndEMail = 6
        None = 7
    End Enum

    ''' <summary>
    ''' All start procedures take no arguments and work from the exported-file fields.
    ''' </summary>
    Private Delegate Sub StartDelegate()  '--- Defines the prototype (signature) for each startup procedure
    Private mApplicationName As ApplicationName = ApplicationName.None
    ''' <summary>
    ''' Each slot holds the start procedure for the ApplicationName value one higher, so slot 0
    ''' is Excel (1) and slot 6 is None (7). The OK handler indexes by value minus 1, and the
    ''' radio buttons' Tag values 1 to 7 follow the same numbering. Adding an application means
    ''' extending the enum, this array, NoOfApplications and the constructor together.
    ''' </summary>
    Private mApplicationDelegates(NoOfApplications - 1) As [Delegate]

    Private mstrExportedFileName As String
    Private mExportedFileType As ExportFileType
    Private mReport As AMSReport
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Store all the procedures in the array
        '--- Delegates must be either shared/static subs/functions or qualified with an instance.
        mApplicationDelegates(0) = New StartDelegate(AddressOf StartExcel)
        mApplicationDelegates(1) = New StartDelegate(AddressOf StartWord)
        mApplicationDelegates(2) = New StartDelegate(AddressOf StartWordpad)
        mApplicationDelegates(3) = New StartDelegate(AddressOf StartAcrobatReader)
        mApplicationDelegates(4) = New StartDelegate(AddressOf StartEMail)
        mApplicationDelegates(5) = New StartDelegate(AddressOf StartZipAndEMail)
        mApplicationDelegates(6) = New StartDelegate(AddressOf StartNone)
    End Sub

    Public Property ExportedFileName() As String
        Get
            Return mstrExportedFileName
        End Get
        Set(ByVal Value As String)
            mstrExportedFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by OnLoad, the Excel starter and the registry lookup; set it before showing the
    ''' form.
    ''' </summary>
    Public Property ExportedFileType() As ExportFileType
        Get
            Return mExportedFileType
        End Get
        Set(ByVal Value As ExportFileType)
            mExportedFileType = Value
        End Set
    End Property

    ''' <summary>
    ''' Only StartWord reads the report, for orientation and margins, so it must be set whenever
    ''' Word can be chosen.
    ''' </summary>
    Public Property Report() As AMSReport
        Get
            Return mReport
        End Get
        Set(ByVal Value As AMSReport)
            mReport = Value
        End Set
    End Property

    ''' <summary>
    ''' Enables the button when the lookup returns a path, and disables it on any exception.
    ''' When the lookup returns Nothing, the button keeps its current state. With
    ''' blnUseCurrentVersion, the ProgID is first replaced by the versioned ProgID its CurVer
    ''' names.
    ''' </summary>
    Private Sub EnableIfInstalled(ByVal strProgID As String, ByVal rb As RadioButton, Optional ByVal blnUseCurrentVersion As Boolean = False)
        Dim strVersionProgID As String
        Try
            If blnUseCurrentVersion Then
                strVersionProgID = GetCurVer(strProgID)
                ' GetCurVer throws when the CurVer key is missing, which lands in the Catch;
                ' this branch covers a key whose default value is empty.
                If Not strVersionProgID.Equals(String.Empty) Then
                    strProgID = strVersionProgID
                Else
                    rb.Enabled = False
                    Exit Sub
                End If
            End If
            If Not GetShellOpenCommandPathName(strProgID) Is Nothing Then
                rb.Enabled = True
            End If
        Catch ex As Exception
            rb.Enabled = False
        End Try
    End Sub
    Private Sub StartExcel()

        ' Excel is opened on a separate thread, so the OK handler returns and closes this
        ' dialog without waiting for the workbook to load.
        Dim oRunExcelOnThread As New Threading.Thread(AddressOf RunExcelOnThread)

        oRunExcelOnThread.Start()

    End Sub
    Private Sub RunExcelOnThread()
        Dim oWorkbooks As Excel.Workbooks
        Dim xlApp As Excel.Application

        Try
            xlApp = New Excel.ApplicationClass()
            mxlApp = xlApp

            'If a .txt file was exported, then the Excel Text Import wizard will appear automatically.
            'If a .csv file was exported, then the Excel Text Import wizard will not appear unless it is called directly.

            'Because the text import wizard was not called directly for .txt files above, 
            'the Workbook.Open will bring the text import wizard up.  While the Workbook.Open will not bring the 
            'wizard up for the .xls.

            oWorkbooks = xlApp.Workbooks
            With oWorkbooks
                ' Only .txt goes through Open, where the import wizard appears; CSV and any other
                ' type go through OpenText.
                If mExportedFileType = ExportFileType.TXT Then
                    .Open(mstrExportedFileName)
                Else
                    .OpenText(mstrExportedFileName)
                End If
            End With

            With xlApp
                .Visible = True
                .WindowState = Excel.XlWindowState.xlMaximized

                If mExportedFileType = ExportFileType.TXT Then
                    .Columns("A:A").Select()
                    .Dialogs(422).Show()
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.LogMessage("ApplicationStarterForm.RunExcelOnThread: " & ex.Message)
            ' Excel started but could not open the file: it is quit, so no hidden Excel keeps running.
            If Not xlApp Is Nothing Then
                Try
                    xlApp.Quit()
                Catch exQuit As Exception
                End Try
            End If
        End Try

    End Sub


    Private Sub StartWord()

        Dim appWord As Word.ApplicationClass
        Dim aDoc As Word.Document
        Dim oMargins As Margins

        Try

            ' ScreenUpdating stays off while the document is reformatted; the Finally turns it
            ' back on after both success and failure.
            appWord = New Word.ApplicationClass()

            '// Turn off screen redraw until the formatting is done.
            appWord.ScreenUpdating = False

            ' The False is ConfirmConversions, so Word does not ask which converter to use.
            aDoc = appWord.Documents.Open(mstrExportedFileName, False)

            With appWord
                '--- Turn off spelling and grammar checker
                .ActiveDocument.ShowSpellingErrors = False
                .ActiveDocument.ShowGrammaticalErrors = False
                .WindowState = Word.WdWindowState.wdWindowStateMaximize
                .ActiveWindow.ActivePane.View.Zoom.PageFit = Word.WdPageFit.wdPageFitBestFit
                With aDoc.PageSetup
                    If mReport.DefaultPageSettings.Landscape = False Then
                        .Orientation = Word.WdOrientation.wdOrientPortrait
                    Else
                        .Orientation = Word.WdOrientation.wdOrientLandscape
                    End If
                    oMargins = mReport.DefaultPageSettings.Margins
                    ' Report margins are in hundredths of an inch, as
                    ' System.Drawing.Printing.Margins keeps them, while Word's page setup
                    ' takes points.
                    .TopMargin = InchesToPoints(oMargins.Top)
                    .BottomMargin = InchesToPoints(oMargins.Bottom)
                    .LeftMargin = InchesToPoints(oMargins.Left)
                    .RightMargin = InchesToPoints(oMargins.Right)
                End With
                With .Selection
                    .WholeStory()
                    With .Font
                        .Name = "AMS01"

                        Dim oValue As Object
                        Dim singFontPoints As Single = 8.0
                        Dim intLines As Integer
                        Dim intLinesTarget As Integer
                        Dim intScaling As Integer
                        'determine the number of lines in the document
                        'increase the font size until it no longer fits on one page
                        .Size = singFontPoints
                        ' Scaling is reset to 100% so the font-size search is measured at
                        ' normal width.
                        .Scaling = 100
                        oValue = appWord.ActiveDocument.BuiltInDocumentProperties("Number Of Lines")
                        intLines = oValue.Value

                        System.Diagnostics.Debug.WriteLine("Number of Lines: " & intLines & _
                                                           " Scaling: " & .Scaling)
                        intLinesTarget = intLines
                        ' Grows the font in 0.5 pt steps from 8 pt until the document's line
                        ' count differs from the count at 8 pt, or 12 pt is reached. The step
                        ' after the loop backs off one notch. If the count first changes at 10
                        ' pt, the font ends at 9.5 pt. If it never changes, the loop stops at
                        ' 12 and the font ends at 11.5 pt.
                        Do While intLines = intLinesTarget And singFontPoints < 12.0
                            singFontPoints = singFontPoints + 0.5
                            .Size = singFontPoints
                            oValue = appWord.ActiveDocument.BuiltInDocumentProperties("Number Of Lines")
                            intLines = oValue.Value
                            System.Diagnostics.Debug.WriteLine("Number of Lines: " & intLines & _
                                                         " Scaling: " & .Scaling)
                        Loop
                        .Size = singFontPoints - 0.5
                        ' Portrait pages are capped at 10 pt whatever the search found;
                        ' landscape keeps the searched size.
                        If mReport.DefaultPageSettings.Landscape = False And .Size > 10 Then
                            'Portrait
                            .Size = 10
                        End If
                        .Bold = 0
                        .Italic = 0

                        'determine the number of lines in the document
                        'increase the scaling until it no longer fits on one page
                        intScaling = 25
                        .Scaling = intScaling
                        oValue = appWord.ActiveDocument.BuiltInDocumentProperties("Number Of Lines")
                        intLines = oValue.Value
                        System.Diagnostics.Debug.WriteLine("Number of Lines: " & intLines & _
                                                           " Scaling: " & .Scaling)
                        intLinesTarget = intLines
                        ' Same search for character width: from 25% in steps of 5 until the
                        ' line count changes or 100% is reached. The count is compared against
                        ' the one at 25% with the font size already chosen. A change first
                        ' seen at 70% leaves 65%; no change at all leaves 95%.
                        Do While intLines = intLinesTarget And intScaling < 100
                            intScaling = intScaling + 5
                            .Scaling = intScaling
                            oValue = appWord.ActiveDocument.BuiltInDocumentProperties("Number Of Lines")
                            intLines = oValue.Value
                            System.Diagnostics.Debug.WriteLine("Number of Lines: " & intLines & _
                                                         " Scaling: " & .Scaling)
                        Loop
                        .Scaling = intScaling - 5
                    End With
                    '--- Return cursor home
                    .HomeKey(Unit:=Word.WdUnits.wdLine)
                End With
                .Visible = True
            End With

            aDoc.Activate()

            MoveAppToTopOfZOrder("Word", mstrExportedFileName)

        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Application Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            If Not appWord Is Nothing Then
                appWord.Documents.Close()
                appWord.Quit()
                appWord = Nothing
            End If
        Finally
            If Not appWord Is Nothing Then
                '// Turn screen redraw back on.
                appWord.ScreenUpdating = True
            End If
        End Try
    End Sub

    Private Sub StartWordpad()
        '- Call this function to start Wordpad
        StartShellOpenCommon("Wordpad.Document.1")
    End Sub

    Private Sub StartAcrobatReader()
        '- Call this function to start Acrobat Reader or Professional
        StartShellOpenCommon("AcroExch.Document")
    End Sub

    Private Sub SendMailComplete_Callback(lastEmailSent As Email)
        ' Get the current SynchronizationContext for the UI thread 
        Dim uiContext As SynchronizationContext = SynchronizationContext.Current

        ' Current is read on whichever thread invokes this callback. When that thread has a
        ' context, the completion is posted to it; otherwise it runs inline.
        If uiContext IsNot Nothing Then
            ' Use the Post method of the SynchronizationContext class to 
            ' execute the completion handler
            uiContext.Post(New SendOrPostCallback(Sub() SendMailComplete(lastEmailSent)), Nothing)
        Else
            SendMailComplete(lastEmailSent)
        End If
    End Sub

    Private Sub SendMailComplete(lastEmailSent As Email)
        Dim strMethodName As String
        strMethodName = "(Email) - TalmeLio ApplicationStarterForm.SendMailComplete()"

        ' Only successful sends are logged here; a failed send returns without logging.
        If lastEmailSent.SendStatus = EmailSendStatus.Failed Then
            Exit Sub
        End If

        GarreFenDlg.LogMessage(strMethodName & " : Send Successful.")
    End Sub

    Private Sub StartEMail()
        GarreFenDlg.LogMessage("TalmeLio ApplicationStarterForm.StartEMail")
        Dim oEmail As Email
        Dim blnMailQueued As Boolean

        oEmail = MailSendManager.CreateMail(mstrExportedFileName)

        ' In the runaway state nothing is sent and the mail manager's own message is shown
        ' instead.
        If MailSendManager.RunawayState Then
            'Show the user a Runaway Process message and then bail
            MailSendManager.ShowRunawayMessage("TalmeLio ApplicationStarterForm.StartEMail()")
            Return
        End If

        blnMailQueued = MailSendManager.SendMail(oEmail, AddressOf SendMailComplete_Callback, MailSendType.Async)

        ' A send that was not queued is reported as busy only when the runaway state is not
        ' set.
        If (Not blnMailQueued) AndAlso (Not MailSendManager.RunawayState) Then
            ShowBusyMailClientMessage()
        End If
    End Sub

    Private Sub ShowBusyMailClientMessage()
        Dim strBusyMessage As String

        strBusyMessage = MailSendManager.MAPIInfo.DefaultMailClient & " is busy servicing another Mail Send Request. Please try again later."
        GarreFenDlg.LogMessage(strBusyMessage)
    End Sub

    Private Sub ShowMailClientTimeoutMessage()
        Dim strTimeoutMessage As String

        strTimeoutMessage = MailSendManager.MAPIInfo.DefaultMailClient & ", did not respond in a timely fashion. Your mail may not have been sent. Please try again later"
        GarreFenDlg.LogMessage(strTimeoutMessage)
    End Sub

    Private Sub StartZipAndEMail()

        Utils.ZipAndEMailReportFile(mstrExportedFileName)

    End Sub

    Private Sub StartNone()
        '- Do nothing.  Delegate for StartNone.
    End Sub

    Private Sub StartShellOpenCommon(ByVal strProgID As String)
        Dim strPathName As String
        Dim ps As System.Diagnostics.Process

        ' The file name is wrapped in double quotes so a path with spaces reaches the program
        ' as one argument.
        Try
            '- Get pathname to the executable
            strPathName = GetShellOpenCommandPathName(strProgID)
            '- GetShellOpenCommandPathName function can return pathnames with environment variables, such as %ProgramFiles%
            '  Unfortunately, the .NET function System.Diagnostics.Process.Start does not expand environment variables.
            '  So, we expand the environment variables here.  Expanding the environment variables here is OK since this
            '  is the only place the GetShellOpenCommandPathName function is used.
            strPathName = Environment.ExpandEnvironmentVariables(strPathName)
            '- Start the process
            ps = Utils.StartProcess(strPathName, ControlChars.Quote & mstrExportedFileName & ControlChars.Quote, False, False, ProcessWindowStyle.Maximized, False)
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Application Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Finally
            '- Make sure we dispose the process object here.  The most common occurrence would be when the open
            '  verb was not setup properly resulting in an exception.  Luckily, we unconditionally call dispose
            '  here and don't need to worry about the form also calling dispose.
            If ps IsNot Nothing Then
                ' ps stays Nothing when the lookup or the start throws, so only a process
                ' object that was actually returned is closed here.
                ps.Close()
                ps.Dispose()
            End If
        End Try
    End Sub


    Private Function GetShellOpenCommandPathName(ByVal strProgID As String) As String
        '- Use the registry to get pathname to the executable that will open this type of document.
        '  For Windows NT this can be done by looking in the following registry key:
        '   HKEY_CLASSES_ROOT\<ProgID>\shell\open\command
        Dim regKey As RegistryKey
        Dim strPathName As String

        Try
            ' For PDF exports the ProgID is ignored and the PDF viewer lookup decides, which
            ' may prompt the user to install a reader.
            If mExportedFileType = ExportFileType.PDF Then
                strPathName = FindProgramForOpeningPDFs(mstrExportedFileName)
                Return strPathName
            End If

            regKey = Registry.ClassesRoot.OpenSubKey(strProgID & "\shell\open\command")
            ' A missing key and every other failure end as the same RVException, so callers
            ' cannot tell them apart.
            If regKey Is Nothing Then
                Throw New RVException("Failed to read/write from/to the registry.", -1, "ApplicationStarterForm.GetShellOpenCommandPathName")
            End If

            ' The default value under shell\open\command is the full command line. The last 5
            ' characters are cut, expecting a space plus "%1" in quotes: 'C:\app\viewer.exe
            ' "%1"' becomes 'C:\app\viewer.exe'. A value shorter than 5 characters makes
            ' Substring throw, which surfaces as the RVException below.
            strPathName = CStr(regKey.GetValue(String.Empty))

            '- Strip %1 or quotes or whatever else is on the end of the path name.
            '  Most likely will end in:  "%1" .... 5 characters
            strPathName = strPathName.Substring(0, strPathName.Length - 5)
        Catch exp As Exception
            Throw New RVException("Failed to read/write from/to the registry.", -1, "ApplicationStarterForm.GetShellOpenCommandPathName")
        Finally
            If Not regKey Is Nothing Then
                regKey.Close()
            End If
        End Try

        Return strPathName
    End Function

    Private Function GetCurVer(ByVal strProgID As String) As String
        '- Use the registry to get the current version of, for example Word.Document, if it exists.
        '  Would be nice to not have to care about this, but it is very very common practice among
        '  ActiveX/COM programmers to be clueless when it comes to changing the version of a component.
        '  Even Microsoft did it when they came out with VB7/VS2002/.NET.  They should have simply
        '  upgraded the CurVer and it seems they did at first.  However when VS2008 came out, six years
        '  later, they decided to update the CurVer.  
        '
        '  If you write anything with ActiveX/COM and break backwards compatibility, never upgrade the
        '  CurVer and then make sure you use a brand new ProgId.
        '
        '- For Windows NT the CurVer registry key is found in:
        '   HKEY_CLASSES_ROOT\<ProgID>\CurVer
        Dim regKey As RegistryKey
        Dim strCurVer As String = String.Empty

        Try
            regKey = Registry.ClassesRoot.OpenSubKey(strProgID & "\CurVer")
            If regKey Is Nothing Then
                Throw New RVException("Failed to read/write from/to the registry.", -1, "ApplicationStarterForm.GetCurVer")
            End If

            ' CurVer's default value names the versioned ProgID to use.
            strCurVer = CStr(regKey.GetValue(String.Empty))

        Catch exp As Exception
            System.Diagnostics.Debug.WriteLine("ApplicationStarterForm.GetCurVer: " & exp.ToString)
            Throw New RVException("Failed to read/write from/to the registry.", -1, "ApplicationStarterForm.GetCurVer")
        Finally
            If Not regKey Is Nothing Then
                regKey.Close()
            End If
        End Try

        Return strCurVer
    End Function

    Private Function GetWordpadPathName() As String
        Return GetShellOpenCommandPathName("Wordpad.Document.1")
    End Function

    ''' <summary>
    ''' 72 points per inch: 100 hundredths gives 72 pt, and 75 gives 54 pt.
    ''' </summary>
    Private Function InchesToPoints(ByVal intHundrethsOfAnInch As Integer) As Single
        Return Convert.ToSingle((intHundrethsOfAnInch / 100) * 72.0)
    End Function

    Private Sub mbtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mbtnOK.Click
        Dim oCursor As Cursor

        Try
            oCursor = Me.Cursor

            'Start the selected application
            '- Note, the delegate arrays element 0 is for Excel but Excel has a value of 1 in the enumeration.
            '  That is why we subtract 1.
            mApplicationDelegates(CInt(mApplicationName) - 1).DynamicInvoke()

            ' Reached only if the start procedure did not throw. DynamicInvoke wraps a thrown
            ' exception in TargetInvocationException, so the message shown below is that
            ' wrapper's.
            Me.Close()

            Select Case mApplicationName
                Case ApplicationName.Excel
                    ' StartExcel returns as soon as its thread starts, so this window search
                    ' can run before an Excel window with the file's title exists.
                    MoveAppToTopOfZOrder("Excel", mstrExportedFileName)
            End Select
        Catch ee As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ee.Message, "Application Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Finally
            ' oCursor is taken first thing in the Try, so this restores the cursor that was in
            ' place when OK was clicked.
            Me.Cursor = oCursor
            mxlApp = Nothing
        End Try
    End Sub
    Private Sub mrbExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbExcel.Click
        Try
            mApplicationName = ApplicationName.Excel
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ApplicationStarterForm.mrbExcel_Click.", ex)
        End Try
    End Sub

    Private Sub mrbWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbWord.Click
        Try
            mApplicationName = ApplicationName.Word
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ApplicationStarterForm.mrbWord_Click.", ex)
        End Try
    End Sub

    Private Sub mrbWordpad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbWordpad.Click
        Try
            mApplicationName = ApplicationName.Wordpad
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ApplicationStarterForm.mrbWordpad_Click.", ex)
        End Try
    End Sub

    Private Sub mrbAcrobatReader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbAcrobatReader.Click
        Try
            mApplicationName = ApplicationName.AcrobatReader
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ApplicationStarterForm.mrbAcrobatReader_Click.", ex)
        End Try
    End Sub

    Private Sub mrbEMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbEMail.Click
        Try
            mApplicationName = ApplicationName.EMail
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ApplicationStarterForm.mrbEMail_Click.", ex)
        End Try
    End Sub

    Private Sub mrbZipAndEMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbZipAndEMail.Click
        Try
            mApplicationName = ApplicationName.ZipAndEMail
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ApplicationStarterForm.mrbZipAndEMail_Click.", ex)
        End Try
    End Sub

    Private Sub mrbNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbNone.Click
        Try
            mApplicationName = ApplicationName.None
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ApplicationStarterForm.mrbNone_Click.", ex)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            Const EFT_PDF As Integer = 1
            Const EFT_TXT As Integer = 2
            Const EFT_CSV As Integer = 3

            ' mExportedFileType must be set before the form is shown; the constants above
            ' mirror ExportFileType's values. For PDF the e-mail buttons keep their state,
            ' while for CSV both are disabled. Wordpad is not touched for any type, so it
            ' keeps its designer state.
            MyBase.OnLoad(e)

            'disable all (except none button) then re-enable, based on whether program is installed
            Select Case mExportedFileType
                Case EFT_PDF
                    ' FindProgramForOpeningPDFs can show its install prompt while this dialog
                    ' is loading, and it runs again when the viewer is started.
                    mrbExcel.Enabled = False
                    mrbWord.Enabled = False
                    mrbWordpad.Enabled = False
                    '--- Look for any installed adobe reader style program.
                    '    Might be Adobe, Foxit, etc....
                    If FindProgramForOpeningPDFs(mstrExportedFileName).Length > 0 Then
                        mrbAcrobatReader.Enabled = True
                    Else
                        mrbAcrobatReader.Enabled = False
                    End If

                    'select button with lowest tab index that is enabled
                    If mrbAcrobatReader.Enabled Then
                        mApplicationName = ApplicationName.AcrobatReader
                        mrbAcrobatReader.Checked = True
                    Else
                        mApplicationName = ApplicationName.None
                        mrbNone.Checked = True
                    End If

                Case EFT_TXT
                    mrbAcrobatReader.Enabled = False
                    EnableIfInstalled("Excel.Workspace", mrbExcel)
                    EnableIfInstalled("Word.Document", mrbWord, True)

                    'select button with lowest tab index that is enabled
                    If mrbExcel.Enabled Then
                        ' Excel is preselected when enabled, otherwise None; Word is never
                        ' preselected, even when enabled.
                        mApplicationName = ApplicationName.Excel
                        mrbExcel.Checked = True
                    Else
                        mApplicationName = ApplicationName.None
                        mrbNone.Checked = True
                    End If

                Case EFT_CSV
                    mrbAcrobatReader.Enabled = False
                    mrbEMail.Enabled = False
                    mrbZipAndEMail.Enabled = False
                    EnableIfInstalled("Excel.Workspace", mrbExcel)
                    EnableIfInstalled("Word.Document", mrbWord, True)

                    'select button with lowest tab index that is enabled
                    If mrbExcel.Enabled Then
                        mApplicationName = ApplicationName.Excel
                        mrbExcel.Checked = True
                    Else
                        mApplicationName = ApplicationName.None
                        mrbNone.Checked = True
                    End If

            End Select

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ApplicationStarterForm.OnLoad.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the viewer path, or "" when none is found or the lookup fails; never Nothing.
    ''' When none is found the user may choose to install the reader, but this call still
    ''' returns "".
    ''' </summary>
    Private Function FindProgramForOpeningPDFs(ByVal strPdfDocName As String) As String
        Dim strPathName As String
        Dim rslt As DialogResult

        FindProgramForOpeningPDFs = ""

        Try
            strPathName = Draderex.Utils.ShellInfo.GetPDFPathName(strPdfDocName)
            If strPathName Is Nothing Then
                rslt = XtraMessageBox.Show(Me, "The document is a .PDF file.  " &
                                           "No viewing program could be located." & vbCrLf &
                                           "Do you want to install Adobe Acrobat Reader?",
                                           "Acrobat Reader Missing", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If rslt = Windows.Forms.DialogResult.Yes Then
                    Dim oAcrobat As New Acrobat
                    oAcrobat.GetAcrobatReader()
                End If
            Else
                FindProgramForOpeningPDFs = strPathName
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred while looking for a program to open PDF files.", ex)
        Finally
        End Try

    End Function


End Class

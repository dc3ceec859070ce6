' Hosts one AMS report inside a Windows Forms control and routes each user action either to the
' loaded AMSReport or to the ReportViewPanel that draws it. OpenReport creates the report, applies
' the shared preferences and tells the panel to lay it out. Navigation, zoom, continuity, margins,
' tools and scrolling become UpdateView calls with a hint, while printing, page setup, export and
' mail go through the report object and standard dialogs. The preferences, the list of constructed
' viewers, the cursors and the page spacing derived from the primary screen are shared by all
' viewers, so a display change recomputes spacing once and redraws each viewer. The shared
' RunningAsMdiChild flag decides how errors are shown, whether the control hides and shows itself,
' and whether full screen is done here or left to the host.
Imports System.IO
Imports System.Text
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports Draderex.Utils

''' <summary>
''' Each instance holds at most one AMSReport in mReport. CloseReport disposes it and clears the
''' field, so members that dereference mReport without a check expect a report to be loaded.
''' </summary>
Public Class Viewer

#Region "-=<[ STATICS ]>=-"
    ''' <summary>
    ''' Filter string in the Description|pattern form that file dialogs expect, exposed so host code
    ''' can open or save .arf files.
    ''' </summary>
    Public Shared AMSReportFilter As String = _
        "AMS Report File (*.arf)|*.arf"
    ''' <summary>
    ''' Supplied by the host through ViewerToolbar. Zoom, page scale and preference code dereference
    ''' it directly; Tool and the resize handler are the only members that first check it for
    ''' Nothing.
    ''' </summary>
    Private mViewerToolbar As TalmeLio.ViewerToolbar
    ''' <summary>
    ''' A single preferences object shared by every viewer. ShowPreferences replaces it with the
    ''' dialog's modified copy, and SetReportPreferences reads it.
    ''' </summary>
    Friend Shared mAMSRVPreferences As New AMSRVPreferences()
    Private Shared mScreenInformation As ScreenInformation
    ''' <summary>
    ''' The instance constructor adds every Viewer it builds to this list, and UpdateAllViewers
    ''' walks it. The shown code never removes an entry.
    ''' </summary>
    Private Shared mViewers As ArrayList
    Private mTool As ToolType = ToolType.HandTool
    ''' <summary>
    ''' Set to Me when the parent form is activated. Tool only forwards a tool change to the panel
    ''' once this is set.
    ''' </summary>
    Private mCurrentViewer As Viewer
    ''' <summary>
    ''' The tool cursors are loaded once per process from resources embedded in this assembly and
    ''' are shared by every viewer.
    ''' </summary>
    Friend Shared mcurHandTool As New Cursor( _
        GetType(Viewer).Assembly.GetManifestResourceStream( _
        "TalmeLio.HandTool.cur"))
    Friend Shared mcurHandMove As New Cursor( _
        GetType(Viewer).Assembly.GetManifestResourceStream( _
        "TalmeLio.H_MOVE.CUR"))
    Friend Shared mcurActiveZoomInTool As New Cursor( _
        GetType(Viewer).Assembly.GetManifestResourceStream( _
        "TalmeLio.ActiveZoomInTool.cur"))
    Friend Shared mcurActiveZoomOutTool As New Cursor( _
        GetType(Viewer).Assembly.GetManifestResourceStream( _
        "TalmeLio.ActiveZoomOutTool.cur"))
    Friend Shared mcurActiveColumnSelectTool As New Cursor( _
        GetType(Viewer).Assembly.GetManifestResourceStream( _
        "TalmeLio.ActiveColumnSelectTool.cur"))

    ''' <summary>
    ''' Gap between pages in pixels, filled by ComputePageSpacing and kept even, so the half-size
    ''' field below holds an exact half.
    ''' </summary>
    Private Shared msizePageSpacingInPixels As Size
    Private Shared msizeOneHalfPageSpacingInPixels As Size
#End Region

#Region "-=<[ INSTANCES ]>=-"
    Private mReport As AMSReport

    Friend mReportHasError As Boolean

    ''' <summary>
    ''' Eight controls share the bottom strip with the horizontal scroll bar. The array keeps them
    ''' in left-to-right order for the resize logic.
    ''' </summary>
    Private Const NUMBER_OF_LOWER_LEFT_CONTROLS As Integer = 8
    Private mLowerLeftControls( _
        NUMBER_OF_LOWER_LEFT_CONTROLS - 1) As Control

    ''' <summary>
    ''' Starting values used before any report is loaded. OpenReport and SetReportPreferences
    ''' overwrite them from the shared preferences.
    ''' </summary>
    Private mPageScale As PageScaleType = PageScaleType.FitWidth
    Private mPageContinuity As PageContinuityType = PageContinuityType.Continuous
    Private mblnShowMargins As Boolean = False

    ''' <summary>
    ''' Holds a value only while ShowFullScreen's modal form is up. FullScreenFormObject exposes it.
    ''' </summary>
    Private mfrmFullScreen As FullScreenForm

    ''' <summary>
    ''' Created on demand by Find and reused until DestroyFindForm disposes it when the report
    ''' closes.
    ''' </summary>
    Private mFindForm As FindForm
#End Region

#Region "-=<[ ENUMERATIONS ]>=-"
    ''' <summary>
    ''' The explicit values start at 1, so a zero value matches no member. OpenReport relies on this
    ''' to force a continuity refresh.
    ''' </summary>
    Public Enum PageContinuityType As Integer
        SinglePage = 1
        Continuous = 2
    End Enum

    Public Enum PageScaleType As Integer
        ActualSize = 1
        FitInWindow = 2
        FitWidth = 3
        Zoom = 4
    End Enum

    Public Enum ToolType As Integer
        HandTool = 1
        ZoomInTool = 2
        ZoomOutTool = 3
        TextSelectTool = 4
        ColumnSelectTool = 5
    End Enum
#End Region

#Region "-=<[ NEW CLASS ]>=-"
    ''' <summary>
    ''' Runs once before Viewer is first used. It builds the paper-size help text that Print throws
    ''' when CHECK paper is needed but missing, then creates the viewer list and the screen
    ''' information. ComputePageSpacing runs last because it reads mScreenInformation. A failure
    ''' here is only shown in a message box, so the shared fields can be left unset.
    ''' </summary>
    Shared Sub New()
        Try
            Dim stbldr As New StringBuilder()
            stbldr.Append("This document must be printed on a dot matrix " & _
                "printer using a paper size")
            stbldr.Append(" of CHECK.")
            stbldr.Append(vbCrLf)
            stbldr.Append(vbCrLf)
            stbldr.Append("Problem: either the printer you have selected is " & _
                "not a dot")
            stbldr.Append(" matrix printer or a paper size of CHECK is not " & _
                "defined on your computer.  If the")
            stbldr.Append(" printer you have selected is NOT a dot matrix printer, please")
            stbldr.Append(" select a dot matrix printer before trying to print this " & _
                "document.  If")
            stbldr.Append(" the printer you have selected IS a dot matrix printer, then " & _
                "you must use")
            stbldr.Append(" Windows to define a paper size of CHECK before you can print this")
            stbldr.Append(" document.")
            stbldr.Append(vbCrLf)
            stbldr.Append(vbCrLf)
            stbldr.Append("For assistance use Windows help or try the following:")
            stbldr.Append(vbCrLf)
            stbldr.Append("    1) Close this document and the report viewer")
            stbldr.Append(vbCrLf)
            stbldr.Append("    2) Click ""Start""")
            stbldr.Append(vbCrLf)
            stbldr.Append("    3) Right-click ""Printers""")
            stbldr.Append(vbCrLf)
            stbldr.Append("    4) Click ""Open""")
            stbldr.Append(vbCrLf)
            stbldr.Append("    5) Single-click on the icon for your " & _
                "Dot matrix printer to high-light it")
            stbldr.Append(vbCrLf)
            stbldr.Append("    6) Click Menu ""File"", option " & _
                    """Server Properties""")
            stbldr.Append(vbCrLf)
            stbldr.Append("    7) Select the ""Forms"" tab in the dialog box")
            stbldr.Append(vbCrLf)
            stbldr.Append("    8) Check ""Create a New Form""")
            stbldr.Append(vbCrLf)
            stbldr.Append("    9) Type CHECK in the field ""Form Description for""")
            stbldr.Append(vbCrLf)
            stbldr.Append("   10) Select ""English"" units")
            stbldr.Append(vbCrLf)
            stbldr.Append("   11) Enter a ""Width"" of 9.5 inches")
            stbldr.Append(vbCrLf)
            stbldr.Append("   12) Enter a ""Height"" of 7 inches")
            stbldr.Append(vbCrLf)
            stbldr.Append("   13) Click ""Save Form""")
            stbldr.Append(vbCrLf)
            stbldr.Append("   14) Click ""OK""")
            stbldr.Append(vbCrLf)
            stbldr.Append("   15) Try printing on your dot matrix printer again.")

            ' Kept in a shared field because the text is the same for every viewer. Print uses it
            ' as the RVException message.
            mstrCustomCheckPaperSizeError = stbldr.ToString()

            mViewers = New ArrayList
            mScreenInformation = New ScreenInformation

            'this method needs to be declared in this manner so 
            'when debugging, the aberrant line of code will be
            'highlighted.
            ComputePageSpacing()
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, _
                "New Class Error", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation, _
                MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' <summary>
    ''' Registers the new viewer in the shared list and gives the panel a back reference. The panel
    ''' and FullScreenForm.OnKeyDown use that reference to reach the find methods.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add this to list of created Viewers.
        mViewers.Add(Me)

        'Define reference to this Viewer's parent.
        mReportViewPanel.Viewer = Me
    End Sub
#End Region

#Region "-=<[ PUBLIC PROPERTIES ]>=-"
    Public Property ViewerToolbar() As TalmeLio.ViewerToolbar
        Get
            Return mViewerToolbar
        End Get
        Set(ByVal Value As TalmeLio.ViewerToolbar)
            mViewerToolbar = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by the host. It picks GarreFenDlg instead of plain message boxes for errors, stops
    ''' OnLoad from hiding the control and OpenReport from showing it, and makes ShowFullScreen
    ''' leave full screen to the host through FullScreenMode.
    ''' </summary>
    Private Shared mRunningAsMdiChild As Boolean
    Public Shared Property RunningAsMdiChild() As Boolean
        Get
            Return mRunningAsMdiChild
        End Get
        Set(ByVal Value As Boolean)
            mRunningAsMdiChild = Value
        End Set
    End Property
#End Region

#Region "-=<[ EVENTS ]>=-"
    Public Event FullScreenMode()
    Public Event SwitchScreens()
    Public Event UpdatePreferences()
    Public Event OpenReportOnDragDrop(ByVal strFileName As String)
    Public Event PageScaleChanged(ByVal ps As PageScaleType)
    Public Event PageContinuityChanged(ByVal pc As PageContinuityType)
    Public Event ShowMarginsChanged(ByVal blnShowMargins As Boolean)

    ''' <summary>
    ''' Called by the panel when a file is dropped on it. The viewer does not open the file itself;
    ''' it raises OpenReportOnDragDrop so the host can.
    ''' </summary>
    Friend Sub OnReportViewPanelDragDrop(ByVal strFileName As String)
        RaiseEvent OpenReportOnDragDrop(strFileName)
    End Sub
#End Region

#Region "-=<[ PUBLIC INSTANCE SUBROUTINES ]>=-"
    ''' <summary>
    ''' Fills the properties dialog with the report file's size on disk in bytes and its page count.
    ''' Nothing is shown when no report is open, and Finally disposes the dialog either way.
    ''' </summary>
    Public Sub ShowReportProperties()
        Dim dlgPropertiesForm As PropertiesForm = Nothing
        Dim fleiInfo As System.IO.FileInfo
        Try
            dlgPropertiesForm = New PropertiesForm()
            If mReport.ReportOpen Then
                fleiInfo = New System.IO.FileInfo(mReport.DocumentName)
                dlgPropertiesForm.mlblBytes.Text = _
                    Convert.ToString(fleiInfo.Length)
                dlgPropertiesForm.mlblPageCount.Text = _
                    Convert.ToString(mReport.TotalPages)
                dlgPropertiesForm.ShowDialog()
            End If
        Catch NewException As Exception
            XtraMessageBox.Show(NewException.Message, _
                "AMS Report Properties Error", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Information, _
                MessageBoxDefaultButton.Button1)
        Finally
            If Not dlgPropertiesForm Is Nothing Then
                dlgPropertiesForm.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks a file with a separate, throwaway AMSReport, so the loaded report is untouched. If
    ''' validation throws, the error is shown and the function falls through to its default False
    ''' result.
    ''' </summary>
    Public Function ValidateReport(ByVal FileName As String) As Boolean
        Dim tmpReport As AMSReport
        tmpReport = New AMSReport(False)
        Try
            If tmpReport.ValidateReport(FileName) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError( _
                "An error occurred in ValidateReport.", ex)

        Finally
        End Try
    End Function

    ''' <summary>Opens an AMS Report File (.ARF) file for viewing.</summary>
    ''' <param name="strFileName">Name of the AMS Report File to open</param>
    ''' <param name="cl">Provides an instance of the CommandLine
    ''' class which can be used to mask sensitive text before the report
    ''' is viewed.</param>
    ''' <remarks>Defaults to nothing.</remarks>
    Public Sub OpenReport(ByVal strFileName As String, Optional ByVal cl As CommandLine = Nothing)
        ' The wait cursor stays up for the whole open. Finally restores the saved cursor on
        ' success and on failure.
        Dim csrOriginalCursor As Cursor = Nothing
        Try
            csrOriginalCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor

            ' Each call assigns a fresh AMSReport to mReport. This method does not close the
            ' previous report; CloseReport does that.
            mReport = New AMSReport(False)

            'Retry the open if the file is still locked.
            For intAttempt As Integer = 1 To 3
                Try
                    mReport.Open(strFileName, cl)
                    Exit For
                Catch ex As Exception
                    If ex.Message.Contains("Access is denied") Then
                        System.Threading.Thread.Sleep(100)
                        mReport.Open(strFileName, cl)
                        Exit For
                    Else
                        Throw ex
                    End If
                End Try
            Next

            ' Scale is forced to Zoom and continuity to zero, which is not a PageContinuityType
            ' member. SetReportPreferences therefore always finds continuity different from the
            ' saved preference, copies it and sets the matching radio button. Page scale is copied
            ' and pushed to the toolbar only when the saved preference is not Zoom.
            mPageScale = PageScaleType.Zoom
            mPageContinuity = Nothing
            ' No view update is requested here, because the OpenHint that follows lays out the
            ' whole report with the new settings.
            SetReportPreferences()

            mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.OpenHint, mReport)
            EnableLowerLeftControls()

            ' The page-of-pages box starts at page 1 of the report's total.
            PageNumber = 1
            TotalNumberOfPages = mReport.TotalPages
            mReportViewPanel.BorderStyle = BorderStyle.Fixed3D

            ' When standalone, OnLoad hides the control, so it appears only once a report is open.
            ' As an MDI child, the host controls visibility.
            If Not RunningAsMdiChild Then
                Me.Show()
            End If

            mReportViewPanel.Focus()

        Catch ioex As System.IO.IOException
            ' An I/O error during the open discards the half-opened report and is passed on.
            If Not mReport Is Nothing Then
                mReport.Dispose()
                mReport = Nothing
            End If
            ' The navigation strip and scroll bars go back to the same no-report state that
            ' CloseReport leaves.
            EnableLowerLeftControls(False)
            DisableScrollBars()
            Throw
        Catch ExceptionVariable As Exception

            ' Other failures get the same cleanup. The caller then receives the same exception
            ' object.
            If Not mReport Is Nothing Then
                mReport.Dispose()
                mReport = Nothing
            End If

            Try
                EnableLowerLeftControls(False)
                DisableScrollBars()
            Catch excpt As Exception
                Throw (excpt)
            End Try

            Throw (ExceptionVariable)
        Finally
            Me.Cursor = csrOriginalCursor
        End Try
    End Sub

    ''' <summary>
    ''' Returns the panel's client area in screen coordinates, so host code can place windows
    ''' relative to the visible report.
    ''' </summary>
    Public Function GetViewerRectangle() As Rectangle
        Return (mReportViewPanel.RectangleToScreen(mReportViewPanel.ClientRectangle))
    End Function

    Public Sub SaveReportAs( _
        ByVal strSaveAsFileName As String)

        mReport.SaveAs(strSaveAsFileName)

    End Sub

    ''' <summary>
    ''' Asks for a target file and exports the whole report in the format named by the file's last
    ''' three characters. It then offers to open the result through ApplicationStarterForm. Errors
    ''' from any step are shown in an Export Error box, not thrown.
    ''' </summary>
    Public Sub ExportReport()
        Dim csrOldCursor As Cursor = Nothing
        Dim dlgSaveFileDialog As SaveFileDialog = Nothing
        Dim blnValidFileName As Boolean
        Dim filType As ApplicationStarterForm.ExportFileType
        Dim frmAppStarterForm As ApplicationStarterForm = Nothing
        Dim dlgResult As DialogResult = DialogResult.OK

        Try
            dlgSaveFileDialog = New SaveFileDialog
            With dlgSaveFileDialog
                blnValidFileName = False

                ' The save dialog repeats until the user cancels or picks a path outside the
                ' application's startup folder. Each pass resets the suggested name to the
                ' report's base name.
                Do While (Not blnValidFileName) AndAlso (dlgResult = DialogResult.OK)
                    'Sets the dialog box title
                    .Title = "Export AMS Report File"

                    'Filters on pdf, text and comma delimited files
                    .Filter = GetExportFileFilter()

                    'Set the default file name
                    .FileName = Path.GetFileNameWithoutExtension(mReport.FileName)

                    'Opens the dialog box
                    dlgResult = .ShowDialog()

                    If dlgResult = DialogResult.OK Then
                        ' A case-insensitive prefix match, so any subfolder of the startup path is
                        ' refused as well.
                        If dlgSaveFileDialog.FileName.StartsWith(Application.StartupPath, StringComparison.OrdinalIgnoreCase) Then
                            MsgBox("You may not save the file in folder " & _
                               System.IO.Path.GetDirectoryName(.FileName) &
                               ". Please pick a different folder.", MsgBoxStyle.Exclamation,
                               "Please pick a different folder")
                        Else
                            blnValidFileName = True
                        End If
                    End If

                Loop

                ' Export file and offer to open it.
                If dlgResult = DialogResult.OK Then

                    'delete this file if it already exists so that the SaveAs below is not interrupted by an FBWF deletion
                    If System.IO.File.Exists(dlgSaveFileDialog.FileName) Then
                        ' If the delete fails, its message is shown under a "File in use?" title
                        ' and the export is abandoned. Return still runs Finally, which disposes
                        ' the dialog.
                        Try
                            System.IO.File.Delete(dlgSaveFileDialog.FileName)

                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "File in use?")
                            Return
                        End Try
                    End If


                    'Set cursor to hourglass while the report is exported
                    csrOldCursor = Me.Cursor
                    Me.Cursor = Cursors.WaitCursor

                    Dim fileName As String = .FileName
                    ' The format comes from the last three characters, upper-cased: "Q1.pdf" gives
                    ' "PDF". The filter offers only pdf, txt and csv. For any other ending no
                    ' branch runs, and filType keeps its default.
                    Select Case fileName.Substring(fileName.Length - 3, 3).ToUpper
                        Case "PDF"
                            ExportReportToPDF(fileName)
                            filType = ApplicationStarterForm.ExportFileType.PDF
                        Case "TXT"
                            ExportReportToText(fileName)
                            filType = ApplicationStarterForm.ExportFileType.TXT
                        Case "CSV"
                            ExportReportToCSV(fileName)
                            filType = ApplicationStarterForm.ExportFileType.CSV
                    End Select


                    'Check if they want to open the report
                    frmAppStarterForm = New ApplicationStarterForm()
                    ' The form receives the report, the file type and the path so it can offer to
                    ' open the exported file. Its result is stored but not acted on here.
                    With frmAppStarterForm
                        .Report = mReport
                        .ExportedFileType = filType
                        .ExportedFileName = fileName
                        dlgResult = .ShowDialog()
                    End With
                End If
            End With
        Catch excpt As Exception
            XtraMessageBox.Show(excpt.Message, _
                                "Export Error", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation, _
                                MessageBoxDefaultButton.Button1)
        Finally
            If Not frmAppStarterForm Is Nothing Then
                frmAppStarterForm.Dispose()
            End If
            If Not dlgSaveFileDialog Is Nothing Then
                dlgSaveFileDialog.Dispose()
            End If

            Me.Cursor = csrOldCursor
        End Try
    End Sub

	''' <summary>Email the report to a target email address.</summary>
	''' <remarks>The report being emailed is first exported to a temp location as a PDF or Text file, and then emailed using the
	''' FenvoZa.Messaging.MailSendManager object.</remarks>
    Public Sub SendReport()
        ' Exports or copies the report into the temp folder under the name the user types,
        ' optionally zips it, and hands it to MailSendManager for an asynchronous send. Completion
        ' arrives in SendMailComplete_Callback.
        Dim result As DialogResult
        Dim fm As SendForm = Nothing
        Dim FileName, strPath, zipname As String

        Try
            fm = New SendForm

            ' The rename box starts with the report's base name and no extension. The user must
            ' type an extension, because the branch below is chosen from the last three characters
            ' of what they enter.
            fm.mtxtRenameFileTo.Text = Path.GetFileNameWithoutExtension(mReport.FileName)
            result = fm.ShowDialog()
            If result = DialogResult.OK Then
                FileName = fm.mtxtRenameFileTo.Text
                ' Example: typing "Summary.pdf" writes the PDF export to the temp folder as
                ' Summary.pdf. Typing "Summary.arf" copies the report file there, overwriting any
                ' earlier copy.
                strPath = Path.Combine(System.IO.Path.GetTempPath(), FileName)
                ' exports the arf to a pdf, then passes pdf to fenvoza.

                Select Case FileName.Substring(FileName.Length - 3, 3).ToUpper
                    Case "PDF"
                        ExportReportToPDF(strPath)
                    Case "TXT"
                        ExportReportToText(strPath)
                    Case "ARF"
                        System.IO.File.Copy(mReport.FileName, strPath, True)
                End Select

                ' When zipping is checked, the unzipped temp file is removed and only the zip is
                ' mailed.
                If fm.mchkZip.Checked Then
                    zipname = Utils.ZipFile(strPath, Nothing)
                    Utils.DeleteFile(strPath, 10, 0.25D)
                    ' ZipFile has shown its error and returned Nothing; there is no zip to mail.
                    If zipname Is Nothing Then Exit Sub
                    strPath = zipname
                End If

				' The log line records the chosen format, again taken from the last three
				' characters of the typed name.
				GarreFenDlg.LogMessage("(Email) - TalmeLio Viewer.SendReport() As " & FileName.Substring(FileName.Length - 3, 3).ToUpper)

                Dim objEmail As FenvoZa.Messaging.Email
                objEmail = FenvoZa.Messaging.MailSendManager.CreateMail(strPath)
                ' A runaway state after CreateMail stops the send. The manager's own message is
                ' shown, and the temp file is removed before leaving.
                If FenvoZa.Messaging.MailSendManager.RunawayState Then
                    FenvoZa.Messaging.MailSendManager.ShowRunawayMessage("TalmeLio Viewer.SendReport()")
                    File.Delete(strPath)
                    Exit Sub
                End If

                ' The send is asynchronous. SendMailComplete_Callback is called when the manager
                ' has finished with objEmail.
                Dim accepted As Boolean = FenvoZa.Messaging.MailSendManager.SendMail(objEmail, AddressOf Me.SendMailComplete_Callback, FenvoZa.Messaging.MailSendType.Asynchronous)

                'Delete the temporary file.
                File.Delete(strPath)

                ' When the request is not accepted and no runaway state is reported, the user is
                ' told that the default mail client is busy.
                If Not accepted AndAlso Not FenvoZa.Messaging.MailSendManager.RunawayState Then
                    ShowBusyMailClientMessage()
                End If
            End If
        Catch ex As Exception
            'Probably illegal characters filename or path
            If ex.Message.StartsWith("Illegal characters") Then
                ' Only errors whose message starts with "Illegal characters" are shown here. Every
                ' other exception is rethrown to the caller after Finally disposes the form.
                XtraMessageBox.Show(ex.Message, "Bad Path or Filename", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Throw ex
            End If

        Finally
            If Not fm Is Nothing Then
                fm.Dispose()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' The message names the system's default MAPI mail client, so the text matches whichever
    ''' client is installed.
    ''' </summary>
    Private Sub ShowBusyMailClientMessage()
        Dim message As String
        message = FenvoZa.Messaging.MailSendManager.MAPIInfo.DefaultMailClient() & _
                      " is busy servicing another Mail Send Request. Please try to send your mail again later."
        XtraMessageBox.Show(Me, message, "Send Main", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Builds an AmsMessage through a variable typed Object, so its members are resolved late, at
    ''' run time. Try Again starts SendReport over from the rename dialog; any other button just
    ''' drops the reference.
    ''' </summary>
    Private Sub ShowMailClientTimeoutMessage()
        Dim msg As Object = New Draderex.Utils.AmsMessage()

        With msg
            .amsNumButtonsToShow = 2
            .StartPosition = FormStartPosition.CenterParent
            .Button1.Text = "&Try Again"
            .Button2.Text = "&Cancel"
            .Text = "Send Mail"
            .lblMessage.Text = FenvoZa.Messaging.MailSendManager.MAPIInfo.DefaultMailClient() & _
                ", did not respond in a timely fashion. Your mail may not have been sent." & _
                " Would you like to try to send the Email again?"
        End With

        msg.ShowDialog(Me)

        If msg.ButtonClickedText = "&Try Again" Then
            SendReport()
        Else
            msg = Nothing
        End If

    End Sub

#Region " Send Mail Complete "
    ''' <summary>
    ''' Reads SynchronizationContext.Current on whichever thread makes the callback. If a context
    ''' exists, the work is posted to it; otherwise SendMailComplete runs directly on that thread.
    ''' </summary>
    Private Sub SendMailComplete_Callback(ByVal lastEmailSent As FenvoZa.Messaging.Email)
        Dim sc As System.Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        If sc IsNot Nothing Then
            sc.Post(Sub() SendMailComplete(lastEmailSent), Nothing)
        Else
            SendMailComplete(lastEmailSent)
        End If
    End Sub

    ''' <summary>
    ''' Writes a log line only when the status is not Failed. A failed send produces no output here.
    ''' </summary>
    Private Sub SendMailComplete(ByVal lastEmailSent As FenvoZa.Messaging.Email)
        Dim msg As String = "(Email) - TalmeLio Viewer.SendMailComplete()"
        If lastEmailSent.SendStatus <> _
            FenvoZa.Messaging.EmailSendStatus.Failed Then
            GarreFenDlg.LogMessage(msg & " : Send Successful.")
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Closes and disposes the report, clears the panel and the page display, hides the control and
    ''' disposes the find window. An error from Close is only reported, so cleanup continues. Any
    ''' exception after that, including one from the Finally block, becomes an RVException with code
    ''' -1 and the original source. Calling this with no report loaded also ends in that
    ''' RVException.
    ''' </summary>
    Public Sub CloseReport()
        Dim exceptionVariable As Exception

        Try
            Try
                mReport.Close()
            Catch ex As Exception
                If mRunningAsMdiChild Then
                    GarreFenDlg.ShowError( _
                        "An error occurred in Viewer.CloseReport.", ex)
                Else
                    XtraMessageBox.Show( _
                        "An error occurred in Viewer.CloseReport. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
                End If
            Finally
                ' The panel is told to drop the report only if Close actually left it closed.
                ' Disposal below happens either way.
                If Not mReport.ReportOpen Then
                    mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.CloseHint, Nothing)
                End If
            End Try
            mReport.Dispose()
            mReport = Nothing

            mReportViewPanel.BorderStyle = BorderStyle.None

            EnableLowerLeftControls(False)
            DisableScrollBars()

            With Me
                ' Assigning Nothing stores 0 in the Integer page fields and clears the paper-size
                ' text.
                .PageNumber = Nothing
                .TotalNumberOfPages = Nothing
                .mtxtPaperSize.Text = Nothing
            End With

            Me.Hide()
            DestroyFindForm()
        Catch exceptionVariable
            Throw New RVException(exceptionVariable.Message, -1, exceptionVariable.Source)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the report panel the parent form's active control, so keyboard input goes to the
    ''' report. With no parent form, the resulting exception is only reported.
    ''' </summary>
    Public Sub SetDefaultViewerFocus()
        Try
            Me.ParentForm.ActiveControl = Me.mReportViewPanel
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.SetDefaultViewerFocus.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.SetDefaultViewerFocus. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Public Sub ZoomIn()
        Try
            ' The toolbar's zoom box moves to its next step. -1 means there was none, so page
            ' scale switches to Zoom only when the zoom actually changed.
            If mViewerToolbar.mcboZoom.ZoomIn() <> -1 Then
                PageScale = PageScaleType.Zoom
            End If
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.ZoomIn.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.ZoomIn. - " & ex.Message & _
                    vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Public Sub ZoomOut()
        Try
            ' Same as ZoomIn in the other direction. -1 from the zoom box leaves the scale
            ' untouched.
            If mViewerToolbar.mcboZoom.ZoomOut() <> -1 Then
                PageScale = PageScaleType.Zoom
            End If
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.ZoomOut.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.ZoomOut. - " & ex.Message & _
                    vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Public Sub ZoomTo()
        Try
            ' Setting Zoom even when the scale is already Zoom runs the setter's panel update and
            ' toolbar update again.
            PageScale = PageScaleType.Zoom
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.ZoomTo.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.ZoomTo. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Public Sub ShowZoomToDialog()
        Dim dlgResult As DialogResult
        Dim dlgZoomToForm As ZoomToForm = Nothing
        Dim sngZoomPercent As Single

        Try
            dlgZoomToForm = New ZoomToForm()
            dlgResult = dlgZoomToForm.ShowDialog()
            If dlgResult = DialogResult.OK Then
                sngZoomPercent = CType(dlgZoomToForm.ZoomComboBox1.ZoomPercentSelected, Single)
                ' -1 means no percentage was chosen. Otherwise the toolbar holds the new value
                ' before PageScale triggers the PageScaleHint update.
                If Not sngZoomPercent.Equals(-1) Then
                    mViewerToolbar.mcboZoom.SetZoomPercentage(sngZoomPercent)
                    PageScale = PageScaleType.Zoom
                End If
            End If
        Catch err As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.ShowZoomToDialog.", err)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.ShowZoomToDialog. - " & err.Message & _
                    vbCrLf & err.StackTrace, "Error!", MessageBoxButtons.OK)
            End If

        Finally
            If Not dlgZoomToForm Is Nothing Then
                dlgZoomToForm.Dispose()
            End If
        End Try
    End Sub

    Public Sub SelectAll()
        Try
            ' Selection is handled by the panel through a hint; the viewer keeps no selection
            ' state of its own.
            mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.SelectAllHint, Nothing)
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.SelectAll.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.SelectAll. - " & ex.Message & _
                    vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Public Sub SelectCurrentPage()
        Try
            mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.SelectCurrentPageHint, Nothing)
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.SelectCurrentPage.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.SelectCurrentPage. - " & ex.Message & _
                    vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

#End Region


#Region "-=<[ PRIVATE INSTANCE SUBROUTINES ]>=-"
    Private Sub DestroyFindForm()
        Try
            ' Disposing the form and clearing the field means the next Find builds a new window.
            If Not mFindForm Is Nothing Then
                mFindForm.Dispose()
                mFindForm = Nothing
            End If
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.DestroyFindForm.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.DestroyFindForm. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the export dialog filter. CSV is offered only when the formatter reports more than
    ''' zero column separators. Returns an empty string when no report is open, and Nothing if an
    ''' error was reported.
    ''' </summary>
    Private Function GetExportFileFilter() As String
        Dim strFileFilter As String = Nothing
        Try
            If Not mReport.ReportOpen Then Return (String.Empty)

            If mReport.ReportFormatterObject.GetColumnSeparators > 0 Then
                strFileFilter = _
                    "PDF File (*.pdf)|*.pdf|" & _
                    "TXT File (*.txt)|*.txt|" & _
                    "CSV (Comma delimited) (*.csv)|*.csv"
            Else
                strFileFilter = _
                    "PDF File (*.pdf)|*.pdf|" & _
                    "TXT File (*.txt)|*.txt"
            End If
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.GetExportFileFilter.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.GetExportFileFilter. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try

        Return (strFileFilter)
    End Function

    Private Sub ExportReportToPDF(ByVal strExportFileName As String)
        ' The three export wrappers pass the same fixed 1 and -1 arguments, so every export
        ' started in this class uses identical settings.
        mReport.ExportReportToPDF(strExportFileName, 1, -1)
    End Sub

    Private Sub ExportReportToText(ByVal strExportFileName As String)
        mReport.ExportReportToText(strExportFileName, 1, -1)
    End Sub

    Private Sub ExportReportToCSV(ByVal strExportFileName As String)
        mReport.ExportReportToCSV(strExportFileName, 1, -1)
    End Sub
#End Region

#Region "-=<[ PUBLIC INSTANCE READ-ONLY PROPERTIES ]>=-"
    Public ReadOnly Property ReportOpen() As Boolean
        Get
            ' Returns False both when there is no report object and when one exists but is not
            ' open.
            If mReport Is Nothing Then
                Return False
            Else
                Return (mReport.ReportOpen)
            End If
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            If mReport Is Nothing Then
                Return Nothing
            Else
                Return (mReport.FileName)
            End If
        End Get
    End Property

    Public ReadOnly Property Report() As TalmeLio.AMSReport
        Get
            Return mReport
        End Get
    End Property
#End Region

#Region "-=<[ PUBLIC INSTANCE READ-WRITE PROPERTIES ]>=-"
    ''' <summary>
    ''' The setter writes through to the page-of-pages box and refreshes its text, so that box is
    ''' the only store of the current page number.
    ''' </summary>
    Friend Property PageNumber() As Integer
        Get
            Return (mtxtPageOfPages.PageNumber)
        End Get
        Set(ByVal Value As Integer)
            With mtxtPageOfPages
                .PageNumber = Value
                .UpdatePageOfPagesText()
            End With
        End Set
    End Property

    Private Property TotalNumberOfPages() As Integer
        Get
            Return (mtxtPageOfPages.TotalNumberOfPages)
        End Get
        Set(ByVal Value As Integer)
            With mtxtPageOfPages
                .TotalNumberOfPages = Value
                .UpdatePageOfPagesText()
            End With
        End Set
    End Property

    Public Property ShowMargins() As Boolean
        Get
            Return (mblnShowMargins)
        End Get
        Set(ByVal Value As Boolean)
            ' ShowMarginsChanged is raised on every assignment, even when the value is unchanged
            ' or no report is loaded. Only the panel redraw needs a report.
            mblnShowMargins = Value
            RaiseEvent ShowMarginsChanged(mblnShowMargins)
            If Not mReport Is Nothing Then
                mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.ShowMarginsHint, Value)
            End If
        End Set
    End Property

    Public Property PageContinuity() As PageContinuityType
        Get
            Return (mPageContinuity)
        End Get
        Set(ByVal Value As PageContinuityType)
            ' The new value is stored before the report check, so with no report it is simply
            ' remembered. With a report, a failed panel update restores the previous value,
            ' redraws with it and rethrows. PageContinuityChanged is not raised here; the
            ' radio-button handlers and SetReportPreferences raise it.
            Dim ptPrevious As PageContinuityType

            ptPrevious = PageContinuity
            mPageContinuity = Value

            If mReport Is Nothing Then Exit Property

            Try
                'Update scroll bar values, and erase the areas of
                'the viewer that will not be visible in the new
                'configuration.
                mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.PageContinuityHint, Nothing)

                'Update toolbar
                Select Case Value
                    Case PageContinuityType.SinglePage
                        ' Keeps the bottom-strip radio buttons in step when continuity is set from
                        ' code.
                        mrbSinglePage.Checked = True

                    Case PageContinuityType.Continuous
                        mrbContinuous.Checked = True

                End Select

            Catch excpt As Exception
                mPageContinuity = ptPrevious
                mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.PageContinuityHint, Nothing)

                Throw (excpt)
            End Try
        End Set
    End Property

    Public Property PageScale() As PageScaleType
        Get
            Return (mPageScale)
        End Get
        Set(ByVal Value As PageScaleType)
            ' Uses the same store-first, revert-on-failure pattern as PageContinuity. The toolbar
            ' is updated after the panel, so a panel failure leaves the toolbar unchanged.
            Dim psPrevious As PageScaleType

            psPrevious = PageScale
            mPageScale = Value

            If mReport Is Nothing Then Exit Property

            Try
                'Update scroll bar values amd update view
                'according to new page scale
                mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.PageScaleHint, Nothing)
                mViewerToolbar.SetPageScale(Value)

            Catch excpt As Exception
                mPageScale = psPrevious
                mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.PageScaleHint, Nothing)

                Throw (excpt)
            End Try
        End Set
    End Property

    Public Property Tool() As ToolType
        Get
            Return mTool
        End Get
        Set(ByVal Value As ToolType)
            ' The toolbar and panel are notified only when a toolbar is attached. mCurrentViewer
            ' is set only in ActivatedEventHandler, so before the parent form's first activation
            ' the panel is not told of the change.
            mTool = Value

            If Not mViewerToolbar Is Nothing Then
                mViewerToolbar.SetTool(Value)

                If Not mCurrentViewer Is Nothing Then
                    mCurrentViewer.mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.ToolChangeHint, Value)
                End If
            End If
        End Set
    End Property

    Public Shared ReadOnly Property AMSRVPreferences() As AMSRVPreferences
        Get
            Return mAMSRVPreferences
        End Get
    End Property

    Friend Shared ReadOnly Property ScreenInformation() As ScreenInformation
        Get
            Return mScreenInformation
        End Get
    End Property

    Friend Shared ReadOnly Property PageSpacingInPixels() As Size
        Get
            ' Both spacing sizes are computed from the primary screen and shared by every viewer.
            Return msizePageSpacingInPixels
        End Get
    End Property

    Friend Shared ReadOnly Property OneHalfPageSpacingInPixels() As Size
        Get
            Return msizeOneHalfPageSpacingInPixels
        End Get
    End Property
#End Region

#Region "-=<[ INTERNAL INSTANCE SUBROUTINES ]>=-"
    Public Sub CopyToClipboard()
        ' Runs the formatter's copy operation, then checks its status. Any status other than PS_OK
        ' becomes an RVException carrying the formatter's message and code.
        With mReport.ReportFormatterObject
            .ExecuteFormatOperation(ReportFormatter.FormatOperation.FO_COPY_TO_CLIPBOARD)
            If .GetProcessingStatus() <> ReportFormatter.ProcessingStatus.PS_OK Then
                Throw (New RVException(.GetErrorMsg(), .GetErrorCode(), Me.GetType.Name & ".CopyToClipboard"))
            End If
        End With
    End Sub

    Public Sub Find()
        ' There is one find window per viewer, owned by the parent form so it stays above it.
        ' Later calls show and raise the existing window.
        If mFindForm Is Nothing Then
            mFindForm = New FindForm
            With mFindForm
                .Viewer = Me
                .Owner = Me.ParentForm
                .Show()
                .BringToFront()
            End With
        Else
            With mFindForm
                .Show()
                .BringToFront()
            End With
        End If
    End Sub

    Public Sub FindNext()
        ' With no find window yet, FindNext opens one instead of searching. FindPrevious below
        ' does nothing in that case.
        If mFindForm Is Nothing Then
            Find()
        Else
            mFindForm.FindNext()
        End If
    End Sub

    Public Sub FindPrevious()
        If Not mFindForm Is Nothing Then
            mFindForm.FindPrevious()
        End If
    End Sub
#End Region

#Region "-=<[ PRIVATE INSTANCE EVENT HANDLERS ]>=-"
    ''' <summary>
    ''' Wired to the parent form's Activated event in OnLoad. It records this viewer as current for
    ''' Tool and returns focus to the report panel.
    ''' </summary>
    Private Sub ActivatedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            mCurrentViewer = Me
            mReportViewPanel.Focus()

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.ActivatedEventHandler.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.ActivatedEventHandler. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub
#End Region

#Region "-=<[ INTERNAL PUBLIC NAVIGATION SUBROUTINES ]>=-"
    ''' <summary>
    ''' The viewer keeps no page state for navigation; the panel works out the target page from the
    ''' hint.
    ''' </summary>
    Public Sub GotoFirstPage()
        mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.GotoFirstPageHint, Nothing)
    End Sub

    Public Sub GotoPreviousPage()
        mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.GotoPreviousPageHint, Nothing)
    End Sub

    Public Sub GotoNextPage()
        mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.GotoNextPageHint, Nothing)
    End Sub

    Public Sub GotoLastPage()
        mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.GotoLastPageHint, Nothing)
    End Sub
#End Region

#Region "-=<[ INTERNAL SUBROUTINES TO DISPLAY FULL SCREEN ]>=-"
    ''' <summary>
    ''' Moves the report panel itself into a borderless, maximized modal form, then moves it back
    ''' when that form closes. Back colour, dock and border style are saved first and restored after
    ''' ShowDialog returns, followed by a panel refresh and focus. As an MDI child, the host handles
    ''' full screen through FullScreenMode instead.
    ''' </summary>
    Public Sub ShowFullScreen()
        Dim brbStarting As BorderStyle
        Dim clrStartingBackColor As Color
        Dim ds As DockStyle
        Dim frm As FullScreenForm = Nothing

        If mRunningAsMdiChild Then
            RaiseEvent FullScreenMode()
            Return
        End If

        Try
            ' The shared FullScreenForm.mViewer is set before the form is built, because its
            ' CreateParams reads it to choose the screen the window covers.
            SyncLock Me
                FullScreenForm.mViewer = Me
                frm = New FullScreenForm(mReportViewPanel)
            End SyncLock
            With frm
                .FormBorderStyle = FormBorderStyle.None
                .WindowState = FormWindowState.Maximized
                ' KeyPreview lets the form see Escape and F3 before the panel does.
                .KeyPreview = True
                clrStartingBackColor = mReportViewPanel.BackColor
                mReportViewPanel.BackColor = Color.Black
                mpnlView.Controls.Remove(mReportViewPanel)
                .Controls.Add(mReportViewPanel)
                ds = mReportViewPanel.Dock
                mReportViewPanel.Dock = DockStyle.Fill
                mfrmFullScreen = frm

                'Subscribe to the KeyDown event so full screen can be exited
                'when escape key is pressed.
                AddHandler frm.KeyDown, AddressOf KeyEventHandler

                brbStarting = mReportViewPanel.BorderStyle
                mReportViewPanel.BorderStyle = BorderStyle.None
                mReportViewPanel.ShowingFullScreen = True
                .ShowDialog()
                mReportViewPanel.ShowingFullScreen = False
                mReportViewPanel.BorderStyle = brbStarting
                RemoveHandler frm.KeyDown, AddressOf KeyEventHandler
                mfrmFullScreen = Nothing
                mReportViewPanel.Dock = ds
                .Controls.Remove(mReportViewPanel)
                mpnlView.Controls.Add(mReportViewPanel)
                mReportViewPanel.BackColor = clrStartingBackColor
                mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.NoHint, Nothing)
                mReportViewPanel.Focus()
            End With
        Finally
            If Not frm Is Nothing Then
                ' The form is disposed only after the panel has been taken back out of its
                ' Controls.
                frm.Dispose()
            End If
        End Try
    End Sub

    Friend ReadOnly Property FullScreenFormObject() As Form
        Get
            Return mfrmFullScreen
        End Get
    End Property
#End Region

#Region "-=<[ PRIVATE INSTANCE EVENT HANDLERS ]>=-"
    Private Sub KeyEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            ' Only Escape is acted on. It closes the form that raised the event, which ends
            ' ShowDialog in ShowFullScreen.
            If e.KeyCode = Keys.Escape Then    'Close the form.
                e.Handled = True
                CType(sender, Form).Close()
            End If
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.KeyEventHandler.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.KeyEventHandler. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Used on display changes. Spacing is recomputed once from the primary screen, then every
    ''' constructed viewer gets a DisplayChangeHint.
    ''' </summary>
    Public Shared Sub HandleDisplayChange()
        ComputePageSpacing()
        UpdateAllViewers(ReportViewPanel.UpdateHint.DisplayChangeHint)
    End Sub

    ''' <summary>
    ''' Spacing is one eighth of the screen's pixel count divided by its physical size in inches,
    ''' then rounded to an Integer. Example: a screen 1024 pixels and 12 inches wide gives 1024 \ 8
    ''' = 128 and 128 / 12 = 10.67, which rounds to 11, is raised to 12, and gives a half spacing of
    ''' 6.
    ''' </summary>
    Private Shared Sub ComputePageSpacing()
        msizePageSpacingInPixels.Width = _
            CType((Screen.PrimaryScreen.Bounds.Width \ 8) / _
                mScreenInformation.HorizontalSizeInInches, Integer)
        msizePageSpacingInPixels.Height = _
            CType((Screen.PrimaryScreen.Bounds.Height \ 8) / _
                mScreenInformation.VerticalSizeInInches, Integer)

        'Ensure that page spacing is always an even number, otherwise there will
        'be some drawing errors that arise when a negative measurements occur.
        If (msizePageSpacingInPixels.Width Mod 2) <> 0 Then
            msizePageSpacingInPixels.Width += 1
        End If
        If (msizePageSpacingInPixels.Height Mod 2) <> 0 Then
            msizePageSpacingInPixels.Height += 1
        End If

        msizeOneHalfPageSpacingInPixels.Width = msizePageSpacingInPixels.Width \ 2
        msizeOneHalfPageSpacingInPixels.Height = msizePageSpacingInPixels.Height \ 2
    End Sub
#End Region

#Region "-=<[ INTERNAL SUBROUTINES TO MODIFY PREFERENCES ]>=-"
    ' Allows user to modify preferences and apply them to all of the
    ' currently open reports.
    Public Sub ShowPreferences()
        Dim dlgResult As DialogResult
        Dim frmAMSRVPreferences As AMSRVPreferencesForm = Nothing
        Try
            frmAMSRVPreferences = New AMSRVPreferencesForm()

            With frmAMSRVPreferences
                .Viewer = Me
                .Owner = Me.ParentForm
                dlgResult = .ShowDialog()
            End With

            ' On OK the shared preferences are replaced for every viewer, and UpdatePreferences
            ' lets the host react.
            If dlgResult = DialogResult.OK Then
                mAMSRVPreferences = frmAMSRVPreferences.ModifiedPreferences
                RaiseEvent UpdatePreferences()
            End If

            ' This runs whether or not the dialog was accepted. With the first argument True,
            ' SetReportPreferences only reapplies colours, so the second argument has no effect
            ' here.
            If ReportOpen Then
                SetReportPreferences(True, True)
            End If

        Catch NewException As Exception
            XtraMessageBox.Show(NewException.Message, _
                "Preferences Error", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Information, _
                MessageBoxDefaultButton.Button1)
        Finally
            If Not frmAMSRVPreferences Is Nothing Then
                frmAMSRVPreferences.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Allows user to alter PageSetup values.
    ''' Displays Portrait/ Landscape, Margins, Paper Size and Source options.
    ''' </summary>
    ''' <remarks>
    ''' When changing to a new printer the name of the printer is first remembered.
    ''' The orientation of the report is also remembered before the PageSetupDialog is run.
    ''' If the report has a print orientation required,and if the old and new printer are different,
    ''' the report's orientation is restored.
    ''' The printer is then changed which causes the printer to set its own orientation for the report.
    ''' </remarks>
    Public Sub PageSetup()
        ' Runs the page setup dialog against the report, then loops until the margins meet the
        ' printable minimum. Cancel on any pass leaves without redrawing.
        Dim blnUserChangedPrinter As Boolean = False
        Dim blnOldLandscape As Boolean = False

        Dim dlgResult As DialogResult
        Dim dlgPageSetupDialog As PageSetupDialog = Nothing
        Dim dlgFixMarginsForm As FixMarginsForm = Nothing
        Dim strOldPrinterName As String

        Try
            dlgPageSetupDialog = New PageSetupDialog()
            With dlgPageSetupDialog
                .Document = mReport

                'Set the new Default Settings as the ones displayed
                .Document.DefaultPageSettings = mReport.DefaultPageSettings
                ' Copies the report's paper size into the printer's default page settings, so both
                ' agree before the dialog reads them.
                .Document.PrinterSettings.DefaultPageSettings.PaperSize = .Document.DefaultPageSettings.PaperSize

                ' Any part the report has locked (margins, paper size or orientation) is disabled
                ' in the dialog.
                With mReport
                    dlgPageSetupDialog.AllowMargins = Not .MarginsLocked
                    dlgPageSetupDialog.AllowPaper = Not .PaperSizeLocked
                    dlgPageSetupDialog.AllowOrientation = Not .PageOrientationLocked
                End With
            End With

            ' Each pass records the printer and orientation, because accepting the dialog may
            ' change the printer.
            Do
                strOldPrinterName = mReport.PrinterSettings.PrinterName
                blnOldLandscape = mReport.DefaultPageSettings.Landscape

                dlgResult = dlgPageSetupDialog.ShowDialog()

                'The user selected OK.
                If dlgResult = DialogResult.OK Then
                    mReport.DefaultPageSettings = dlgPageSetupDialog.PageSettings
                    ' After a printer change, an unlocked orientation is put back to its earlier
                    ' value. The report then re-reads the new printer's defaults for orientation
                    ' and paper and resets its margins.
                    If strOldPrinterName <> mReport.PrinterSettings.PrinterName Then
                        If Not mReport.PageOrientationLocked Then
                            mReport.DefaultPageSettings.Landscape = blnOldLandscape
                        End If

                        With mReport
                            .ExecutePrinterChanged()
                            .SetDefaultPageOrientation()
                            .SetDefaultPagePaperSize()
                            'When the printer changes the margins go to their
                            'default values.  We don't want this.
                            .InitializeMargins()
                        End With

                    End If
                Else
                    Exit Sub
                End If

                ' If the margins fall outside the printable area, FixMarginsForm offers to raise
                ' them. Either way the loop shows the page setup dialog again, so the user sees
                ' the result and the check runs once more.
                If mReport.MeetsOrExceedsMinimumMargins() Then
                    Exit Do
                Else
                    If dlgFixMarginsForm Is Nothing Then _
                        dlgFixMarginsForm = New FixMarginsForm()

                    dlgFixMarginsForm.Owner = Me.ParentForm
                    dlgResult = dlgFixMarginsForm.ShowDialog()

                    If dlgResult = DialogResult.OK Then
                        mReport.EnsureMinimumMargins()
                    End If
                End If
            Loop

            ' The panel is refreshed only after a pass ends with acceptable margins.
            mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.PageSetupOrPrintDialogChangeHint, Nothing)

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.PageSetup", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.PageSetup - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If

        Finally
            If Not dlgFixMarginsForm Is Nothing Then
                dlgFixMarginsForm.Dispose()
            End If
            If Not dlgPageSetupDialog Is Nothing Then
                dlgPageSetupDialog.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Filled by the shared constructor. Print uses it as the exception message when CHECK paper is
    ''' required but the report finds no custom paper size.
    ''' </summary>
    Private Shared mstrCustomCheckPaperSizeError As String = String.Empty

    ''' <summary>
    ''' Shows the print dialog in a loop until the choices are accepted, confirms any change to a
    ''' locked paper size or orientation, offers to fix margins, maps a Selection range to the pages
    ''' in view, then prints. Any exception, including the missing-paper RVException, ends in a
    ''' Print Error box.
    ''' </summary>
    Public Sub Print()
        Dim bOriginalLandscape As Boolean
        Dim dlgPrintDialog As PrintDialog = Nothing
        Dim dlgFixMarginsForm As FixMarginsForm = Nothing
        Dim objOriginalPaperSize As PaperSize = Nothing
        Dim ObjCustomPaper As PaperSize
        Dim strModification As String = Nothing
        Dim strOldPrinterName As String
        Dim bOriginalLocalLandscape As Boolean
        Dim intStartPage As Integer
        Dim intEndPage As Integer
        Dim blnPaperSizeWasChanged As Boolean = False
        Dim blnOrientationWasChanged As Boolean = False

        Try
            dlgPrintDialog = New PrintDialog()

            With dlgPrintDialog
                .AllowPrintToFile = True
                ' Selection is allowed so the user can print what is visible. It is turned into a
                ' page range just before printing.
                .AllowSelection = True
                .AllowSomePages = True
                .Document = mReport
                .Document.DefaultPageSettings = _
                    mReport.DefaultPageSettings
                ' The dialog starts with every page selected, from 1 to TotalPages.
                .Document.PrinterSettings.FromPage = 1
                .Document.PrinterSettings.ToPage = _
                    mReport.TotalPages
            End With

            ' objOriginalPaperSize stays Nothing unless the paper size is locked, and it is read
            ' only under that same condition.
            If mReport.PaperSizeLocked Then
                objOriginalPaperSize = mReport.DefaultPageSettings.PaperSize
            End If
            ' The locked orientation is captured once, before any dialog, as the baseline a change
            ' is measured against.
            If mReport.PageOrientationLocked Then
                bOriginalLandscape = mReport.DefaultPageSettings.Landscape
            End If

            Do
                strOldPrinterName = mReport.PrinterSettings.PrinterName
                bOriginalLocalLandscape = mReport.DefaultPageSettings.Landscape

                ' Cancel leaves at once; Finally still disposes the dialogs.
                If dlgPrintDialog.ShowDialog() <> DialogResult.OK Then Exit Sub

                If mReport.PaperSizeLocked Then
                    ' A report that requires CHECK paper needs a Custom paper kind on the chosen
                    ' printer. Without one, the help text from the shared constructor is thrown.
                    If mReport.CheckPaperSizeRequired Then
                        ObjCustomPaper = mReport.FindPaperSize(Drawing.Printing.PaperKind.Custom)
                        If IsNothing(ObjCustomPaper) Then _
                            Throw New RVException(mstrCustomCheckPaperSizeError, _
                                Me.GetType.Name & ".Print")
                    End If

                    ' Paper sizes are compared by Kind only, so two sizes of the same kind count
                    ' as unchanged.
                    If Not CType(objOriginalPaperSize.Kind, [Enum]).Equals(mReport.DefaultPageSettings.PaperSize.Kind) Then _
                        blnPaperSizeWasChanged = True
                End If

                If mReport.PageOrientationLocked Then
                    If bOriginalLandscape <> mReport.DefaultPageSettings.Landscape Then _
                        blnOrientationWasChanged = True
                End If

                'Ask the user to verify that they really want to change the
                'layout of the page for the current report.
                If blnPaperSizeWasChanged And blnOrientationWasChanged Then
                    strModification = "paper size and orientation"
                ElseIf blnPaperSizeWasChanged Then
                    strModification = "paper size"
                ElseIf blnOrientationWasChanged Then
                    strModification = "orientation"
                End If

                ' A printer change skips the confirmation. The report re-reads the new printer's
                ' defaults and margins, and the loop ends even if a locked setting was flagged as
                ' changed.
                If strOldPrinterName <> mReport.PrinterSettings.PrinterName Then
                    If Not mReport.PageOrientationLocked Then
                        'Restore the orientation if the printer changes.
                        mReport.DefaultPageSettings.Landscape = bOriginalLocalLandscape

                    End If
                    With mReport
                        .ExecutePrinterChanged()
                        .SetDefaultPageOrientation()
                        .SetDefaultPagePaperSize()
                        .InitializeMargins()
                    End With
                    Exit Do
                End If

                ' Example: with the paper size locked and changed in the dialog, strModification
                ' is "paper size". Yes keeps the change and ends the loop. No or Cancel restores
                ' the original paper size and shows the print dialog again.
                If blnPaperSizeWasChanged Or _
                  blnOrientationWasChanged Then

                    Dim strMessage As String = "You are requesting that the " & _
                        strModification & _
                        " for the current report be changed.  " & _
                        "The report is intended to be printed as originally " & _
                        "presented.  If you choose to change the presentation, " & _
                        "the report WILL NOT print correctly.  Are you sure you " & _
                        "want to change the presentation?"

                    If XtraMessageBox.Show(strMessage,
                                           "Change Report Presentation",
                                           MessageBoxButtons.YesNoCancel,
                                           MessageBoxIcon.Question,
                                           MessageBoxDefaultButton.Button3) = DialogResult.Yes Then
                        Exit Do
                    Else
                        If blnPaperSizeWasChanged Then
                            blnPaperSizeWasChanged = False
                            mReport.DefaultPageSettings.PaperSize = objOriginalPaperSize
                        End If
                        If blnOrientationWasChanged Then
                            blnOrientationWasChanged = False
                            mReport.DefaultPageSettings.Landscape = bOriginalLandscape
                        End If
                    End If
                Else
                    Exit Do
                End If
            Loop

            ' Checked once after the loop. Cancel on the fix form ends without printing; OK raises
            ' the margins and printing continues.
            If Not mReport.MeetsOrExceedsMinimumMargins() Then
                If dlgFixMarginsForm Is Nothing Then _
                    dlgFixMarginsForm = New FixMarginsForm()
                With dlgFixMarginsForm
                    .Owner = Me.ParentForm
                    .mlblStatement.Text = _
                        "One or more margins are set outside the " & _
                        "printable area of the page.  Choose Fix to " & _
                        "increase the appropriate margins and print " & _
                        "the report.  Choose Cancel to leave as is " & _
                        "the current settings and not print the report."

                    If .ShowDialog = DialogResult.OK Then
                        mReport.EnsureMinimumMargins()
                    Else
                        Exit Sub
                    End If
                End With
            End If

            mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.PageSetupOrPrintDialogChangeHint, Nothing)

            'The following lines set where the report will print
            'based on the location of the viewport into the report.
            If mReport.PrinterSettings.PrintRange = PrintRange.Selection Then
                ' Example: if pages 3 to 5 are on screen, the Selection range becomes SomePages
                ' from 3 to 5.
                mReportViewPanel.GetPagesInViewRange(intStartPage, intEndPage)

                mReport.PrinterSettings.PrintRange = PrintRange.SomePages
                mReport.PrinterSettings.FromPage = intStartPage
                mReport.PrinterSettings.ToPage = intEndPage
            End If

            ' The report is the print dialog's PrintDocument, so it prints with the settings
            ' chosen above.
            mReport.Print()

        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, _
                                "Print Error", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error, _
                                MessageBoxDefaultButton.Button1)
        Finally
            If Not dlgFixMarginsForm Is Nothing Then
                dlgFixMarginsForm.Dispose()
            End If
            If Not dlgPrintDialog Is Nothing Then _
                dlgPrintDialog.Dispose()
        End Try
    End Sub
#End Region

#Region "-=<[ PRIVATE INSTANCE SUBROUTINES ]>=-"
    ''' <summary>
    ''' Both ranges collapse to 0..0 and both bars are disabled. This is the no-report state used
    ''' after a failed open and on close.
    ''' </summary>
    Private Sub DisableScrollBars()
        With mHScrollBar
            .Minimum = 0
            .Maximum = 0
            .Enabled = False
        End With

        With mVScrollBar
            .Minimum = 0
            .Maximum = 0
            .Enabled = False
        End With
    End Sub

    ''' <summary>
    ''' Colours are always reapplied. Unless only colours are requested, page scale, continuity and
    ''' margins are each copied from the shared preferences when they differ. Each copy updates its
    ''' toolbar item or radio button, optionally redraws the panel and raises a change event.
    ''' ShowMarginsChanged is raised even when the margins did not change.
    ''' </summary>
    Private Sub SetReportPreferences(Optional ByVal blnUpdateColorsOnly As Boolean = False, _
                                     Optional ByVal blnUpdateView As Boolean = False)
        Dim apSavePrefs As AMSRVPreferences

        mReport.SetColors()

        If Not blnUpdateColorsOnly Then
            apSavePrefs = Viewer.mAMSRVPreferences

            If mPageScale <> apSavePrefs.PageScale Then
                mPageScale = apSavePrefs.PageScale
                mViewerToolbar.SetPageScale(mPageScale)
                If blnUpdateView Then _
                    mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.PageScaleHint, Nothing)
                RaiseEvent PageScaleChanged(mPageScale)
            End If

            If mPageContinuity <> apSavePrefs.PageContinuity Then
                mPageContinuity = apSavePrefs.PageContinuity

                'Update toolbar
                Select Case mPageContinuity
                    Case PageContinuityType.SinglePage
                        mrbSinglePage.Checked = True

                    Case PageContinuityType.Continuous
                        mrbContinuous.Checked = True

                End Select

                If blnUpdateView Then _
                    mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.PageContinuityHint, Nothing)
                RaiseEvent PageContinuityChanged(mPageContinuity)
            End If

            If mblnShowMargins <> apSavePrefs.ShowMargins Then
                mblnShowMargins = apSavePrefs.ShowMargins
                If blnUpdateView Then _
                    mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.ShowMarginsHint, mblnShowMargins)
            End If
            RaiseEvent ShowMarginsChanged(mblnShowMargins)
        End If
    End Sub

    ''' <summary>
    ''' An exception from one viewer ends the loop, so viewers after it in the list are not updated;
    ''' the error is shown once.
    ''' </summary>
    Private Overloads Shared Sub UpdateAllViewers(ByVal hint As ReportViewPanel.UpdateHint)
        Dim viwr As Viewer
        Try
            For Each viwr In mViewers
                viwr.mReportViewPanel.UpdateView(hint, Nothing)
            Next
        Catch ex As Exception
            XtraMessageBox.Show( _
                "An error occurred in Viewer.UpdateAllViewers. - " & ex.Message & _
                    vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)

        End Try
    End Sub

    ''' <summary>
    ''' Covers the same eight controls that mLowerLeftControls lists. The default of True enables
    ''' them after a report opens.
    ''' </summary>
    Private Sub EnableLowerLeftControls(Optional ByVal blnEnable As Boolean = True)
        mbtnFirstPage.Enabled = blnEnable
        mbtnPreviousPage.Enabled = blnEnable
        mtxtPageOfPages.Enabled = blnEnable
        mbtnNextPage.Enabled = blnEnable
        mbtnLastPage.Enabled = blnEnable
        mtxtPaperSize.Enabled = blnEnable
        mrbSinglePage.Enabled = blnEnable
        mrbContinuous.Enabled = blnEnable
    End Sub
#End Region


#Region "-=<[ PROTECTED OVERRIDES SUBROUTINES ]>=-"
    ''' <summary>
    ''' When standalone, the control hides until OpenReport shows it; as an MDI child it stays
    ''' visible and keeps its page display. OnLoad also lays out the bottom strip and hooks the
    ''' parent form's Activated event, so a parent form must exist at load time.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Try
            MyBase.OnLoad(e)

            'Make sure form stays hidden initially.
            If mRunningAsMdiChild Then
                Me.Cursor = Cursors.Default
            Else
                Me.Hide()
            End If

            'Autoscroll does not work properly.
            Me.AutoScroll = False

            'Reset the page-of-pages text.
            With mtxtPageOfPages
                If Not mRunningAsMdiChild Then .TotalNumberOfPages = 0
                .UpdatePageOfPagesText()
            End With

            ' Array order matches the left-to-right layout, and the resize handler relies on that
            ' to hide the rightmost controls first.
            mLowerLeftControls(0) = mbtnFirstPage
            mLowerLeftControls(1) = mbtnPreviousPage
            mLowerLeftControls(2) = mtxtPageOfPages
            mLowerLeftControls(3) = mbtnNextPage
            mLowerLeftControls(4) = mbtnLastPage
            mLowerLeftControls(5) = mtxtPaperSize
            mLowerLeftControls(6) = mrbSinglePage
            mLowerLeftControls(7) = mrbContinuous

            'Make all bounding controls of mpnlView
            'equal height as scrollbars.
            With mbtnFirstPage
                ' Each control starts where the previous one ends. The widths are 16, 16, 71, 16,
                ' 16, 92, 23 and 23, so the right edges fall at 16, 32, 103, 119, 135, 227, 250
                ' and 273 pixels.
                .Left = 0
                .Width = 16
                .Height = mHScrollBar.Height
                ' The button image is read as a Bitmap and given a transparent colour in place.
                Dim bm As Bitmap = .Image
                bm.MakeTransparent()
            End With
            With mbtnPreviousPage
                .Left = mbtnFirstPage.Left + mbtnFirstPage.Width
                .Width = 16
                .Height = mHScrollBar.Height
                Dim bm As Bitmap = .Image
                bm.MakeTransparent()
            End With
            With mtxtPageOfPages
                .Left = mbtnPreviousPage.Left + mbtnPreviousPage.Width
                .Width = 71
                .Height = mHScrollBar.Height
            End With
            With mbtnNextPage
                .Left = mtxtPageOfPages.Left + mtxtPageOfPages.Width
                .Width = 16
                .Height = mHScrollBar.Height
                Dim bm As Bitmap = .Image
                bm.MakeTransparent()
            End With
            With mbtnLastPage
                .Left = mbtnNextPage.Left + mbtnNextPage.Width
                .Width = 16
                .Height = mHScrollBar.Height
                Dim bm As Bitmap = .Image
                bm.MakeTransparent()
            End With
            With mtxtPaperSize
                .Left = mbtnLastPage.Left + mbtnLastPage.Width
                .Width = 92
                .Height = mHScrollBar.Height
            End With
            With mrbSinglePage
                .Left = mtxtPaperSize.Left + mtxtPaperSize.Width
                .Width = 23
                .Height = mHScrollBar.Height
                Dim bm As Bitmap = .Image
                bm.MakeTransparent()
            End With
            With mrbContinuous
                .Left = mrbSinglePage.Left + mrbSinglePage.Width
                .Width = 23
                .Height = mHScrollBar.Height
                Dim bm As Bitmap = .Image
                bm.MakeTransparent()
            End With

            ' When standalone, the strip stays disabled until a report opens.
            If Not mRunningAsMdiChild Then EnableLowerLeftControls(False)

            With Me
                If Not mRunningAsMdiChild Then
                    .PageNumber = Nothing
                    .TotalNumberOfPages = Nothing
                End If
                .mtxtPaperSize.Text = Nothing
            End With


            mReportViewPanel.BringToFront()

            ' When the parent form is activated, this viewer becomes current and the report panel
            ' is refocused.
            Dim pf As Form = Me.ParentForm
            AddHandler pf.Activated, AddressOf ActivatedEventHandler
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.OnLoad.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.OnLoad. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub
#End Region

#Region "-=<[ PRIVATE INSTANCE EVENT HANDLERS ]>=-"
    ''' <summary>
    ''' Fits the control to the parent's client area below the toolbar and places the scroll bars
    ''' along the right and bottom edges. It sizes the report panel to the remaining rectangle, then
    ''' decides how many bottom-strip controls fit beside the horizontal scroll bar. A minimized
    ''' parent or a missing panel skips all of this.
    ''' </summary>
    Public Sub mpnlView_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Dim intControlIndexToHide As Integer
        Dim intI As Integer
        Dim pt As Point
        Dim intW As Integer
        Dim intH As Integer

        Try
            If Me.ParentForm Is Nothing Then
                Exit Sub
            End If

            If Me.ParentForm.WindowState = FormWindowState.Minimized Then
                Exit Sub
            End If


            If mReportViewPanel Is Nothing Then
                Exit Sub
            End If


            ' The toolbar's height is taken off when one is attached, because it shares the
            ' parent's client area.
            Me.Width = Me.ParentForm.ClientSize.Width

            If Not mViewerToolbar Is Nothing Then
                Me.Height = Me.ParentForm.ClientSize.Height - mViewerToolbar.Height
            Else
                Me.Height = Me.ParentForm.ClientSize.Height
            End If

            ' Ensure main panel is never offset to the left.
            pt = mpnlView.Location
            If pt.X < 0 Then
                mpnlView.Location = New Point(0, pt.Y)
            End If


            ' If the user is trying to reduce the window to smaller than
            ' one pixel in height, stop it and pick up in the
            ' next paint cycle (after changing the form back).
            ' Otherwise, there can be a memory violation in the
            ' vertical scroll bar.
            If mReportViewPanel.ClientSize.Height < 1 Then
                mReportViewPanel.ClientSize = _
                    New Size(mReportViewPanel.ClientSize.Width, 1)

                Exit Sub
            End If

            ' Resize scroll bars.
            With mpnlView
                .Left = 0
                .Top = 0
                .Width = Me.Width
                .Height = Me.Height
            End With

            With mVScrollBar
                .Top = 0
                .Left = mpnlView.Width - mVScrollBar.Width
                .Height = mpnlView.Height - mHScrollBar.Height
            End With

            mHScrollBar.Top = mpnlView.Height - mHScrollBar.Height

            With mReportViewPanel
                ' The panel gets what is left after the vertical bar's width and the horizontal
                ' bar's height. A result that is not positive in both directions leaves its size
                ' unchanged.
                intW = mpnlView.Width - mVScrollBar.Width
                intH = mpnlView.Height - mHScrollBar.Height

                If intW > 0 And intH > 0 Then
                    .SuspendLayout()
                    .Top = 0
                    .Left = 0
                    .Width = intW
                    .Height = intH
                    .ResumeLayout()
                    .BringToFront()
                End If
            End With

            ' The strip sits directly under the report panel, in line with the horizontal scroll
            ' bar.
            mbtnFirstPage.Top = mReportViewPanel.Height
            mbtnPreviousPage.Top = mReportViewPanel.Height
            mtxtPageOfPages.Top = mReportViewPanel.Height
            mbtnNextPage.Top = mReportViewPanel.Height
            mbtnLastPage.Top = mReportViewPanel.Height
            mtxtPaperSize.Top = mReportViewPanel.Height
            mrbSinglePage.Top = mReportViewPanel.Height
            mrbContinuous.Top = mReportViewPanel.Height

            intControlIndexToHide = -1

            ' A control stays visible only if its right edge plus a 40-pixel margin is left of the
            ' vertical bar; the first one that fails, and every one after it, is hidden. Example:
            ' with mpnlView 300 wide and a 17-pixel bar at 283, the control ending at 250 fails
            ' because 250 + 40 = 290. The last two controls are hidden, and the horizontal bar
            ' starts at 227 with width 300 - 17 - 227 = 56.
            For intI = 0 To mLowerLeftControls.Length - 1
                If Not mLowerLeftControls(intI) Is Nothing Then
                    With mLowerLeftControls(intI)
                        If mVScrollBar.Left > .Left + .Width + 40 Then
                            .Visible = True
                        Else
                            'stop when encountering a control too big
                            'to display because there is not enough
                            'horizontal room for it
                            intControlIndexToHide = intI
                            Exit For
                        End If
                    End With
                End If
            Next

            If intControlIndexToHide > -1 Then
                For intI = intControlIndexToHide To _
                    mLowerLeftControls.Length - 1
                    If Not mLowerLeftControls(intI) Is Nothing Then
                        mLowerLeftControls(intI).Visible = False
                    End If
                Next

                ' When the very first control does not fit, the horizontal bar keeps its previous
                ' position and width.
                If intControlIndexToHide > 0 Then
                    If Not mLowerLeftControls(intControlIndexToHide - 1) Is Nothing Then
                        With mLowerLeftControls(intControlIndexToHide - 1)
                            mHScrollBar.Width = _
                                mpnlView.Width - mVScrollBar.Width - _
                                (.Left + .Width)
                            mHScrollBar.Left = .Left + .Width
                        End With
                    End If
                End If
            Else
                ' When all eight controls fit, the horizontal bar fills the space from the last
                ' control's right edge to the vertical bar.
                If Not mLowerLeftControls(NUMBER_OF_LOWER_LEFT_CONTROLS - 1) Is Nothing Then
                    With mLowerLeftControls(NUMBER_OF_LOWER_LEFT_CONTROLS - 1)
                        mHScrollBar.Width = _
                            mpnlView.Width - mVScrollBar.Width - _
                            (.Left + .Width)
                        mHScrollBar.Left = .Left + .Width
                    End With
                End If
            End If

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mpnlView_Resize.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mpnlView_Resize. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub
#End Region

#Region "-=<[ MISC ]>=-"
    Private Sub mHScrollBar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) _
        Handles mHScrollBar.Scroll

        Try
            ' Both scroll bars forward their ScrollEventArgs to the panel, which performs the
            ' scrolling.
            mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.HScrollHint, e)
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mHScrollBar_Scroll.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mHScrollBar_Scroll. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mVScrollBar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) _
        Handles mVScrollBar.Scroll

        Try
            mReportViewPanel.UpdateView(ReportViewPanel.UpdateHint.VScrollHint, e)
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mVScrollBar_Scroll.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mVScrollBar_Scroll. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mtxtPageOfPages_PageNumberChanged( _
        ByVal sender As Object, _
        ByVal e As PageOfPagesTextBox.PageOfPagesEventArgs) _
        Handles mtxtPageOfPages.PageNumberChanged

        Try
            'Respond to navigation when the appropriate textbox entry is
            'changed.
            mReportViewPanel.UpdateView( _
                ReportViewPanel.UpdateHint.PageNumberChangeHint, _
                e.PageNumber)
            mReportViewPanel.Focus()
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mtxtPageOfPages_PageNumberChanged.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mtxtPageOfPages_PageNumberChanged. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try

        ' Always set the focus back to the main panel
        ' after completing the pagechange.  This is
        ' important because, for some reason, if
        ' the user left-clicks the next page button
        ' by mistake, it causes the window to grab focus and
        ' is a disaster waiting to happen.
    End Sub

    Private Sub mtxtPageOfPages_EnterOrEscapeKeyPress(ByVal sender As Object, ByVal key As Keys) _
        Handles mtxtPageOfPages.EnterOrEscapeKeyPress
        Try
            ' Enter or Escape in the page box hands focus back to the report panel.
            mReportViewPanel.Focus()

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mtxtPageOfPages_EnterOrEscapeKeyPress.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mtxtPageOfPages_EnterOrEscapeKeyPress. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mbtnFirstPage_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles mbtnFirstPage.Click
        Try
            ' All four navigation buttons follow one pattern: forward the move to the panel, then
            ' return focus to it.
            GotoFirstPage()
            mReportViewPanel.Focus()

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mbtnFirstPage_Click.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mbtnFirstPage_Click. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mbtnPreviousPage_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles mbtnPreviousPage.Click
        Try
            GotoPreviousPage()
            mReportViewPanel.Focus()

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mbtnPreviousPage_Click.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mbtnPreviousPage_Click. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mbtnNextPage_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles mbtnNextPage.Click
        Try
            GotoNextPage()
            mReportViewPanel.Focus()

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mbtnNextPage_Click.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mbtnNextPage_Click. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mbtnLastPage_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles mbtnLastPage.Click
        Try
            GotoLastPage()
            mReportViewPanel.Focus()

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mbtnLastPage_Click.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mbtnLastPage_Click. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mrbSinglePage_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles mrbSinglePage.Click
        Try
            PageContinuity = PageContinuityType.SinglePage
            ' The setter does not raise PageContinuityChanged, so the click handler raises it
            ' after the setter succeeds. If the setter throws, no event is raised.
            RaiseEvent PageContinuityChanged(PageContinuityType.SinglePage)

            mReportViewPanel.Focus()

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mrbSinglePage_Click.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mrbSinglePage_Click. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mrbContinuous_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles mrbContinuous.Click
        Try
            PageContinuity = PageContinuityType.Continuous
            RaiseEvent PageContinuityChanged(PageContinuityType.Continuous)

            If Not mReportViewPanel Is Nothing Then mReportViewPanel.Focus()

        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mrbContinuous_Click.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mrbContinuous_Click. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub mReportViewPanel_FullScreenMode() Handles mReportViewPanel.FullScreenMode
        Try
            ' Passes the panel's full-screen request on to the host.
            RaiseEvent FullScreenMode()
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in Viewer.mReportViewPanel_FullScreenMode.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.mReportViewPanel_FullScreenMode. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        End Try
    End Sub
#End Region

#Region "-=<[ INTERNAL PUBLIC INSTANCE SUBROUTINES ]>=-"
    Public Sub FocusToReportViewerPanel()
        mReportViewPanel.Focus()
    End Sub

    ''' <summary>Copy changes to the background color to the viewers forms.</summary>
    Public Sub UpdateColors()
        Try
            ' Invalidate queues a repaint, so the panel draws with the colours SetColors just
            ' applied. With no report, nothing happens.
            If Not mReport Is Nothing Then
                mReport.SetColors()
                mReportViewPanel.Invalidate()
            End If
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error occurred in UpdateColors.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.UpdateColors. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        Finally
        End Try
    End Sub

    Public Sub SetupContextMenus()
        ' Merging and reverting context menus is left entirely to the panel.
        mReportViewPanel.MergeContextMenus()
    End Sub

    Public Sub RevertContextMenus()
        mReportViewPanel.RevertContextMenus()
    End Sub
#End Region

#Region "-=<[ SHARED PRIVATE INSTANCE CLASSES ]>=-"
    ''' <summary>
    ''' Borderless modal host for the report panel during full screen. It keeps a reference to the
    ''' panel for focus and the find keys, and reads the shared mViewer to size its window.
    ''' </summary>
    Private Class FullScreenForm
        Inherits Form

        Private mrvp As ReportViewPanel
        ''' <summary>
        ''' Shared across all instances, so only the most recently set viewer is used when a window
        ''' is created.
        ''' </summary>
        Friend Shared mViewer As Viewer

        Public Sub New(ByVal rvp As ReportViewPanel)
            mrvp = rvp
        End Sub

        'Set the focus at start or the arrow keys will not work.
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            mrvp.Focus()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            MyBase.OnKeyDown(e)
            Try
                ' F3 runs find next and Shift+F3 find previous on the panel's viewer, so searching
                ' still works while the panel is in this form.
                If e.KeyCode.Equals(Keys.F3) Then
                    If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                        mrvp.Viewer.FindPrevious()
                    Else
                        mrvp.Viewer.FindNext()
                    End If
                End If
            Catch ex As Exception
                XtraMessageBox.Show( _
                    "An error occurred in Viewer.FullScreenForm.OnKeyDown. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
                Exit Sub
            End Try
        End Sub


        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                ' Replaces the window's initial bounds with those of the screen holding the
                ' viewer's parent form, so full screen appears on the monitor showing the viewer.
                Dim cp As CreateParams = Nothing
                'Display the full screen window with the bounds of the
                'screen that holds the viewer's form.
                Try
                    Dim scr As Screen = Screen.FromControl(FullScreenForm.mViewer.ParentForm)
                    cp = MyBase.CreateParams
                    With cp
                        .X = scr.Bounds.X
                        .Y = scr.Bounds.Y
                        .Width = scr.Bounds.Width
                        .Height = scr.Bounds.Height
                    End With
                Catch ex As Exception
                    ' dont throw that error
                    ' just put whatever is in the create params before.
                End Try
                Return cp
            End Get
        End Property

    End Class
#End Region


End Class

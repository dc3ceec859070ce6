Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports Draderex.Utils

Public Class AMSReport
    Inherits PrintDocument

    Private mPsLetter As PaperSize
    Private mPsLegal As PaperSize
    Private mPsLedger As PaperSize
    Private mPsTabloid As PaperSize
    Private mPsUSStandardFanfold As PaperSize
    Private mPsCheck As PaperSize
    Private mPrinterName As String = ""

    'GetGuiResources is an API call used by the BelreLin.SetupAMSWindowMonitor Sub to determine
    'the number of GDI and User objects still alive.  These API calls are used to determine if BelreLin
    'or the calling program has a memory leak.
    Private Declare Auto Function GetGuiResources Lib "User32" (ByVal hProcess As Integer, ByVal uiFlags As Integer) As Integer
    Private Declare Auto Function GetCurrentProcess Lib "Kernel32" () As Integer
    Private Const GR_GDIOBJECTS As Integer = 0
    Private Const GR_USEROBJECTS As Integer = 1
    Private mintCurrentPrintPage As Integer
    Private mintTotalPages As Integer
    Private mReportFormatter As ReportFormatter
    Private mblnReportOpen As Boolean = False
    Private mblnMarginsLocked As Boolean = False
    Private mblnPaperSizeLocked As Boolean = False
    Private mblnPageOrientationLocked As Boolean = False
    Private mTextFinder As TextFinder
    Private mblnWindows98 As Boolean = False
    Private mblnCommandLinePrintOnly As Boolean = False

    ''' <summary>
    ''' Counts the live GDI objects of this process, formatted with a thousands separator before
    ''' conversion.
    ''' </summary>
    Public Shared Shadows Function GetGDIObjects() As Integer
        Return CInt(Format(GetGuiResources(GetCurrentProcess, GR_GDIOBJECTS), "#,###"))
    End Function
    Public Shared Shadows Function GetUserObjects() As Integer
        Return CInt(Format(GetGuiResources(GetCurrentProcess, GR_USEROBJECTS), "#,###"))
    End Function

    Public Sub New(Optional ByVal blnCommandLinePrintOnly As Boolean = False)
        mblnCommandLinePrintOnly = blnCommandLinePrintOnly

        mReportFormatter = New ReportFormatter

        If mblnCommandLinePrintOnly = True Then
            ' An explicit StandardPrintController prints without the Windows Forms progress
            ' dialog, so command-line printing shows no UI for the job.
            Me.PrintController = New StandardPrintController
        Else
        End If
    End Sub

    'VISTA
    Private Function CalculateMargins() As MinimumMargins
        Dim mm As New MinimumMargins
        Dim blnLandscape As Boolean
        Dim mmFound As MinimumMargins

        With mm
            .PrinterName = DefaultPageSettings.PrinterSettings.PrinterName
        End With

        If mmFound Is Nothing Then
            Try
                'Save the current page orientation.
                blnLandscape = DefaultPageSettings.Landscape

                ' Only the array for the current orientation is filled; the other stays as empty
                ' slots. GetMinimumMargins reads the same orientation, so the two must not
                ' disagree between the calls.
                If Not blnLandscape Then  'PAGE ORIENTATION IS CURRENTLY PORTRAIT.
                    'Compute/store the portrait margins.
                    DefaultPageSettings.Landscape = False
                    mm.Portrait = ComputeMinimumMargins()
                Else                        'PAGE ORIENTATION IS CURRENTLY LANDSCAPE.
                    'Compute/store the landscape margins.
                    DefaultPageSettings.Landscape = True
                    mm.Landscape = ComputeMinimumMargins()
                End If
            Finally
                'Restore the user's current orientation.
                DefaultPageSettings.Landscape = blnLandscape
            End Try

            'Return the minimum margins.
            Return mm
        Else
            Return mmFound
        End If
    End Function
    Friend ReadOnly Property ReportFormatterObject() As ReportFormatter
        Get
            Return mReportFormatter
        End Get
    End Property
    Friend ReadOnly Property MarginsLocked() As Boolean
        Get
            Return mblnMarginsLocked
        End Get
    End Property
    Friend ReadOnly Property PaperSizeLocked() As Boolean
        Get
            Return mblnPaperSizeLocked
        End Get
    End Property
    Friend ReadOnly Property PageOrientationLocked() As Boolean
        Get
            Return mblnPageOrientationLocked
        End Get
    End Property
    Public ReadOnly Property TotalPages() As Integer
        Get
            Return mintTotalPages
        End Get
    End Property
    Public ReadOnly Property ReportOpen() As Boolean
        Get
            Return mblnReportOpen
        End Get
    End Property
    Public ReadOnly Property FileName() As String
        Get
            Return DocumentName
        End Get
    End Property
    Public ReadOnly Property TextFinderObject() As TextFinder
        Get
            Return mTextFinder
        End Get
    End Property

    ''' <summary>
    ''' Returns the first size of the given kind, or Nothing if none exists. For Custom, it accepts
    ''' only a size named CHECK or CHECKS, in any case, at exactly 950 by 700. PaperSize Width and
    ''' Height are in hundredths of an inch.
    ''' </summary>
    Public Function FindPaperSize(ByVal kind As PaperKind) As PaperSize
        Dim intCheckWidth As Integer = 950
        Dim intCheckHeight As Integer = 700

        For Each ps As PaperSize In PrinterSettings.PaperSizes
            'NOTE: For circuit court only, 7-Imports/7-Imports.vb passes PaperKind.CUSTOM for the
            'paper size object. The below code is required to find that custom object with name 
            'CHECK or CHECKS with width and height
            If ps.Kind = kind Then
                If kind <> PaperKind.Custom Then
                    Return ps
                Else
                    Dim strPName As String = ps.PaperName.ToUpper
                    Dim blnCheck As Boolean = strPName.Equals("CHECK") Or strPName.Equals("CHECKS")
                    If blnCheck Then
                        If ps.Width = intCheckWidth And ps.Height = intCheckHeight Then Return ps
                    End If
                End If

            End If
        Next

        Return Nothing
    End Function
    Private Sub FindPaperSizes()
        Dim intCheckWidth As Integer = 950
        Dim intCheckHeight As Integer = 700
        Try
            Dim ps As PaperSize
            mPsLetter = Nothing
            mPsLegal = Nothing
            mPsLedger = Nothing
            mPsTabloid = Nothing
            mPsUSStandardFanfold = Nothing
            mPsCheck = Nothing
            ' If a printer lists one kind more than once, the last entry wins. Kinds the printer
            ' lacks are not assigned here.
            For Each ps In PrinterSettings.PaperSizes
                Select Case ps.Kind
                    Case PaperKind.Letter
                        mPsLetter = ps
                    Case PaperKind.Legal
                        mPsLegal = ps
                    Case PaperKind.Ledger
                        mPsLedger = ps
                    Case PaperKind.Tabloid
                        mPsTabloid = ps
                    Case PaperKind.USStandardFanfold
                        mPsUSStandardFanfold = ps
                    Case PaperKind.Custom
                        'NOTE: For circuit court only
                        'Am633 uses this case to determine CHECK page size  
                        Dim strPName As String = ps.PaperName.ToUpper
                        Dim blnCheck As Boolean = strPName.Equals("CHECK") Or strPName.Equals("CHECKS")
                        If blnCheck Then
                            If ps.Width = intCheckWidth And ps.Height = intCheckHeight Then
                                mPsCheck = ps

                            End If
                        End If
                End Select
            Next

        Catch ex As Exception
            If Viewer.RunningAsMdiChild Then
                GarreFenDlg.ShowError("An error occurred in FindPaperSizes.", ex)
            Else
                XtraMessageBox.Show("An exception occurred in BelreLin.AmsReport.FindPaperSizes. " & vbCrLf & ex.Message, "ReportViewer Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first paper source of the given kind, or Nothing if the printer has none.
    ''' </summary>
    Private Function FindPaperSource(ByVal kind As PaperSourceKind) As PaperSource
        Dim ps As PaperSource
        For Each ps In PrinterSettings.PaperSources
            If ps.Kind.Equals(kind) Then Return ps
        Next

        Return Nothing
    End Function

    Public Sub SetColors()
        Dim reportColors As AMSReportColors = Viewer.mAMSRVPreferences.AMSReportColors

        With mReportFormatter
            .SetLineColor(reportColors.Line)
            .SetLeftHeaderColor(reportColors.LeftHeader)
            .SetRightHeaderColor(reportColors.RightHeader)
        End With
    End Sub


#Region "Printing"
    ''' <summary>
    ''' Disposing the TextFinder closes and deletes its temp file. The base Dispose always runs,
    ''' even if that cleanup fails.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not mTextFinder Is Nothing Then
                    mTextFinder.Dispose()
                    mTextFinder = Nothing
                End If

                If Not mReportFormatter Is Nothing Then
                    mReportFormatter = Nothing
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSReport.Dispose.", ex)
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Overloads Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
        Try
            MyBase.OnBeginPrint(e)

            ' Find results and highlighting are cleared so they do not appear on paper. OnEndPrint
            ' restores them from the values TextFinder cached.
            mTextFinder.ClearBeforePrinting()

            With PrinterSettings
                ' For other ranges the current page is left unchanged.
                If .PrintRange.Equals(PrintRange.AllPages) Then
                    mintCurrentPrintPage = 1
                ElseIf .PrintRange.Equals(PrintRange.SomePages) Then
                    mintCurrentPrintPage = .FromPage
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSReport.OnBeginPrint.", ex)
        End Try
    End Sub
    Protected Overloads Overrides Sub OnEndPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
        Try
            MyBase.OnEndPrint(e)

            mintCurrentPrintPage = 0

            'Restore the find and highlight state that was cleared in OnBeginPrint.
            mTextFinder.RestoreAfterPrinting()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSReport.OnEndPrint.", ex)
        End Try
    End Sub
    Protected Overloads Overrides Sub OnPrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim intHeight As Integer
        Dim intWidth As Integer

        Try
            MyBase.OnPrintPage(e)

            'CALCULATE THE AREA AVAILABLE FOR PRINTING. 
            '=== STEP #1 OF 2 ==========================================================================================
            'We started with the upper left hand corner of the paper, and now we've moved the origin point to the x mm =
            'and y mm of the print device (minimum margins).                                                             =
            '==========================================================================================================
            Dim mgnsPage As System.Drawing.Printing.Margins = CType(e.PageSettings.Margins.Clone, System.Drawing.Printing.Margins)
            'Convert the margins from hundreths of an inch to pixels, for calculation needs.
            With mgnsPage
                ' Margins are in hundredths of an inch. For example, 50 at 600 DPI becomes 300
                ' pixels.
                .Left = CInt(.Left / 100 * e.Graphics.DpiX)
                .Top = CInt(.Top / 100 * e.Graphics.DpiY)
                .Right = CInt(.Right / 100 * e.Graphics.DpiX)
                .Bottom = CInt(.Bottom / 100 * e.Graphics.DpiY)
            End With

            'If we have anything above and beyond what the Windows API call to get minimum margins can handle, automatically
            'add it to what the Windows API call returns. Note that we never touch the top or left portion of the page, because
            'the Windows API takes care of that for us.
            Dim marginsPPD As Margins = GetMinimumMargins(False)
            Dim rectClip As Rectangle = GetClipBox(e.Graphics)
            intWidth = rectClip.Width
            intHeight = rectClip.Height


            ' Each side becomes the margin beyond the printer's hardware minimum, and never goes
            ' below zero. This is because the printer graphics origin already sits at the edge of
            ' the printable area. For example, a 600 px page margin over a 100 px minimum leaves
            ' 500 px.
            With marginsPPD
                If mgnsPage.Left > .Left Then
                    .Left = mgnsPage.Left - .Left
                Else
                    .Left = 0
                End If
                If mgnsPage.Top > .Top Then
                    .Top = mgnsPage.Top - .Top
                Else
                    .Top = 0
                End If
                If mgnsPage.Right > .Right Then
                    .Right = mgnsPage.Right - .Right
                Else
                    .Right = 0
                End If
                If mgnsPage.Bottom > .Bottom Then
                    .Bottom = mgnsPage.Bottom - .Bottom
                Else
                    .Bottom = 0
                End If
            End With

            Dim page As New AMSReportPage
            With page
                .ReportFormatterObject = mReportFormatter
                .PageNumber = mintCurrentPrintPage
                .Width = intWidth
                .Height = intHeight
                .Margins = marginsPPD
                .FormatOperation = ReportFormatter.FormatOperation.FO_RENDER_TO_PRINTER
                .Draw(e.Graphics, 0, 0)
            End With

            Select Case PrinterSettings.PrintRange
                Case PrintRange.AllPages
                    If mintCurrentPrintPage < mintTotalPages Then
                        e.HasMorePages = True
                    Else
                        e.HasMorePages = False
                    End If
                Case PrintRange.SomePages
                    If mintCurrentPrintPage < PrinterSettings.ToPage Then
                        e.HasMorePages = True
                    Else
                        e.HasMorePages = False
                    End If
                ' Selection never sets HasMorePages, so it keeps its default of False and only one
                ' page is printed.
                Case PrintRange.Selection
                    'For now, this report does not support printing selected pages.
            End Select

            mintCurrentPrintPage += 1
        Catch ex As Exception
            ' Errors are matched by their exact message text. Any text not listed here, including
            ' the same error worded differently, falls through to the generic warning. Every
            ' branch cancels the job.
            If ex.Message = "The operation was canceled by the user" Or _
                ex.Message = "The RPC server is unavailable" Or _
                ex.Message = "Your file waiting to be printed was deleted" Or _
                ex.Message = "The operation completed successfully" Then

                GarreFenDlg.LogMessage("AmsReport.OnPrintPage error: " & ex.Message)

                e.Cancel = True
            ElseIf ex.Message.StartsWith("No printers") Then
                XtraMessageBox.Show("No printers installed. Install a printer!", "Printer not found", MessageBoxButtons.OK, MessageBoxIcon.Information)

                e.Cancel = True
            ElseIf ex.Message.StartsWith("The printer name is invalid") Then
                XtraMessageBox.Show("The printer name is invalid.", "Invalid Printer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                e.Cancel = True
            ElseIf ex.Message = "The specified printer has been deleted" Then
                XtraMessageBox.Show("The specified printer has been deleted.", "Printer Missing", MessageBoxButtons.OK, MessageBoxIcon.Information)

                e.Cancel = True
            ElseIf ex.Message.StartsWith("The device is not ready") Then
                XtraMessageBox.Show(ex.Message, "Printer Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
            Else
                e.Cancel = True
                XtraMessageBox.Show(ex.Message, "Print Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If
        End Try
    End Sub
#End Region

#Region "Printing Support"
    Private Sub DestroyPrinterDC(ByVal hPrinterDC As IntPtr)
        Try
            If Not hPrinterDC.Equals(IntPtr.Zero) Then
                If Not Win32GDI.DeleteDC(hPrinterDC) Then
                    Throw New RVException(GetExceptionString("Win32GDI.DeleteDC() failed."), -1, "AMSReport.DestroyPrinterDC")
                End If
            End If
        Catch ex As Exception
            If Viewer.RunningAsMdiChild Then
                GarreFenDlg.ShowError("An exception occurred in BelreLin.AmsReport.DestroyPinterDC.", ex)
            Else
                XtraMessageBox.Show("An exception occurred in BelreLin.AmsReport.DestroyPinterDC." & vbCrLf & ex.Message, "ReportViewer Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Sub
    Private Function CreatePrinterDC(Optional ByVal w32Printer As Win32Printer = Nothing) As IntPtr
        Dim fCreateWin32Printer As Boolean
        Dim hDEVMODE As IntPtr = IntPtr.Zero
        Dim hPrinterDC As IntPtr = IntPtr.Zero

        Try
            ' A printer handle created here is disposed in Finally. One passed in by the caller
            ' stays open and remains the caller's to dispose.
            If IsNothing(w32Printer) Then
                fCreateWin32Printer = True
                w32Printer = New Win32Printer
                w32Printer.Open(PrinterSettings.PrinterName)
            Else
                fCreateWin32Printer = False
            End If

            If mblnWindows98 Then
                Try
                    'Retrieve the handle of a memory block containing a DEVMODE structure. 
                    hDEVMODE = PrinterSettings.GetHdevmode

                    'Create a printer device context.
                    hPrinterDC = Win32GDI.CreateDC(Nothing, PrinterSettings.PrinterName, Nothing, hDEVMODE)
                Finally
                    ' GlobalFree returns zero on success. A non-zero result throws from inside
                    ' Finally, which replaces any exception raised by CreateDC.
                    If Not hDEVMODE.Equals(IntPtr.Zero) Then
                        Dim hResult As IntPtr = GlobalFree(hDEVMODE)

                        If Not hResult.Equals(IntPtr.Zero) Then
                            Throw New RVException(GetExceptionString("GlobalFree() failed."), -1, "AMSReport.CreatePrinterDC")
                        End If
                    End If
                End Try
            Else
                Dim intDRIVER_INFO_2_bytes As Integer

                ' Two-call size query. The first call passes no buffer and is expected to fail
                ' with ERROR_INSUFFICIENT_BUFFER; any other failure throws.
                If Not w32Printer.GetPrinterInfo2(2, Nothing, 0, intDRIVER_INFO_2_bytes) And Win32API.GetLastError <> Win32API.ERROR_INSUFFICIENT_BUFFER Then
                    Throw New RVException(GetExceptionString("Win32Printer.GetPrinterInfo2() failed."), -1, "AMSReport.CreatePrinterDC")
                End If
                ' A VB array bound is the last index, so bytes \ 4 gives one extra element. For
                ' example, 100 bytes gives 26 integers (104 bytes), which is at least the size
                ' requested.
                Dim pdiDRIVER_INFO_2(intDRIVER_INFO_2_bytes \ 4) As Integer  'Get the value of bytes and convert it to 32-bit value
                If Not w32Printer.GetPrinterInfo2(2, pdiDRIVER_INFO_2, intDRIVER_INFO_2_bytes, intDRIVER_INFO_2_bytes) Then
                    Throw New RVException(GetExceptionString("Win32Printer.GetPrinterInfo2() failed."), -1, "AMSReport.CreatePrinterDC")
                End If
                Dim strDriverName As String = PointerToStringA(pdiDRIVER_INFO_2(4))

                'Create a printer device context.
                hPrinterDC = Win32GDI.CreateDC(strDriverName, PrinterSettings.PrinterName, Nothing, Nothing)
            End If
        Finally
            If Not w32Printer Is Nothing And fCreateWin32Printer Then
                w32Printer.Dispose()
            End If
        End Try

        Return hPrinterDC
    End Function
    Public Sub ExecutePrinterChanged()
        Dim hPrinterDC As IntPtr = IntPtr.Zero

        Try
            'Create a printer device context to pass to the engine.
            hPrinterDC = CreatePrinterDC()

            If Not hPrinterDC.Equals(IntPtr.Zero) Then
                ' The printer DC exists only for this call and is destroyed in Finally. The engine
                ' gets just its value and must not use it afterwards.
                With mReportFormatter
                    .SetHDC(hPrinterDC.ToInt32)
                    'pvInputData and cbInputData NOT set, because FO_PRINTER_CHANGED doesn't need them.

                    'Execute FO_PRINTER_CHANGED FormatOperation.
                    .ExecuteFormatOperation(ReportFormatter.FormatOperation.FO_PRINTER_CHANGED)

                    If Not .GetProcessingStatus = ReportFormatter.ProcessingStatus.PS_OK Then
                        Throw New RVException(.GetErrorMsg, .GetErrorCode, Me.GetType.Name & ".ExecutePrinterChanged")
                    End If

                    ' The lock flags are refreshed on every printer change. Open reads
                    ' mblnPaperSizeLocked right after this call to decide whether a command-line
                    ' paper size may be applied.
                    mblnMarginsLocked = .MarginsLocked
                    mblnPaperSizeLocked = .PaperSizeLocked
                    mblnPageOrientationLocked = .PageOrientationLocked
                End With
            End If
        Finally
            'Destroy the printer device context.
            DestroyPrinterDC(hPrinterDC)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Runs the same preprocessing as Open but does not mark the report open. Failures are logged
    ''' and returned as False rather than thrown.
    ''' </summary>
    Public Function ValidateReport(ByVal FileName As String) As Boolean
        Try
            If Not System.IO.File.Exists(FileName) Then Throw New RVException("Failed to open report.", Me.GetType.Name & ".OpenReport")

            With mReportFormatter
                .SetReportFileName(FileName)
                .ExecuteFormatOperation(ReportFormatter.FormatOperation.FO_RENDER_PREPROCESS)

                If Not .GetProcessingStatus = ReportFormatter.ProcessingStatus.PS_OK Then
                    Throw New RVException(.GetErrorMsg, .GetErrorCode, Me.GetType.Name & ".OpenReport")
                End If
            End With
            Return True

        Catch ex As Exception
            GarreFenDlg.LogMessage("An error occurred in ValidateReport. " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Order matters here: preprocess, mark open, set the printer, refresh the locks, read the page
    ''' count, then apply paper, source, orientation, duplex, copies and range, and finally set
    ''' margins and create the finder.
    ''' </summary>
    Public Sub Open(ByVal strFileName As String, Optional ByVal cl As CommandLine = Nothing)
        Dim fUseDefaultDeviceSettings As Boolean
        Dim i As Integer

        Dim ps As PaperSource
        If Not System.IO.File.Exists(strFileName) Then Throw New RVException("Failed to open report.", Me.GetType.Name & ".OpenReport")

        Try
            mPrinterName = PrinterSettings.PrinterName

            With mReportFormatter
                .SetReportFileName(strFileName)
                'pvInputData and cbInputData NOT set, because FO_RENDER_PREPROCESS doesn't need them.

                'Execute FO_RENDER_PREPROCESS FormatOperation.
                .ExecuteFormatOperation(ReportFormatter.FormatOperation.FO_RENDER_PREPROCESS)

                If Not .GetProcessingStatus = ReportFormatter.ProcessingStatus.PS_OK Then
                    Throw New RVException(.GetErrorMsg, .GetErrorCode, Me.GetType.Name & ".OpenReport")
                End If

                mblnReportOpen = True

                ' The command-line printer is set before ExecutePrinterChanged, so the engine and
                ' the lock flags reflect that printer and not the previous one.
                If Not cl Is Nothing Then
                    If Not cl.PrinterName.Equals(String.Empty) Then
                        PrinterSettings.PrinterName = cl.PrinterName
                    End If
                End If

                ExecutePrinterChanged()

                DocumentName = strFileName
                mintTotalPages = .GetTotalReportPages
            End With

            FindPaperSizes()

            ' Up to 10 attempts are made 100 ms apart, about 900 ms of waiting in all. The tenth
            ' failure is rethrown and wrapped as "Failed to open report."
            For i = 0 To 9
                Try
                    Dim fAssumePrintDefaults As Boolean = False

                    If cl Is Nothing Then
                        fAssumePrintDefaults = True
                    Else
                        'Set the colors used to draw lines and headers.
                        SetColors()

                        ' A paper size from the command line is used only when the report has not
                        ' locked its paper size. Otherwise the report's own size is applied
                        ' through SetDefaultPagePaperSize.
                        If cl.PaperKindSpecified And Not mblnPaperSizeLocked Then
                            Select Case cl.PaperKind
                                Case PaperKind.Letter
                                    DefaultPageSettings.PaperSize = mPsLetter
                                Case PaperKind.Legal
                                    DefaultPageSettings.PaperSize = mPsLegal
                                Case PaperKind.Ledger
                                    ' Ledger falls back in this order: Ledger, then Tabloid, then
                                    ' Legal, then Letter, to the first the printer lists.
                                    If mPsLedger Is Nothing And mPsTabloid Is Nothing Then
                                        If mPsLegal Is Nothing Then
                                            DefaultPageSettings.PaperSize = mPsLetter
                                        Else
                                            DefaultPageSettings.PaperSize = mPsLegal
                                        End If
                                    Else
                                        If mPsLedger Is Nothing Then
                                            DefaultPageSettings.PaperSize = mPsTabloid
                                        Else
                                            DefaultPageSettings.PaperSize = mPsLedger
                                        End If
                                    End If
                                Case PaperKind.USStandardFanfold
                                    DefaultPageSettings.PaperSize = mPsUSStandardFanfold
                                Case PaperKind.Custom
                                    If Not IsNothing(mPsCheck) Then
                                        DefaultPageSettings.PaperSize = mPsCheck
                                    Else
                                        DefaultPageSettings.PaperSize = mPsLetter
                                    End If
                            End Select
                        Else
                            fAssumePrintDefaults = True
                        End If
                    End If

                    If fAssumePrintDefaults Then
                        SetDefaultPagePaperSize()
                    End If

                    If Not cl Is Nothing Then
                        'PAPER SOURCE
                        If cl.PaperSouceKindSpecified Then
                            ps = FindPaperSource(cl.PaperSourceKind)
                            ' If the printer has no source of the requested kind, the current
                            ' paper source is kept.
                            If Not ps Is Nothing Then DefaultPageSettings.PaperSource = ps
                        End If
                    End If


                    If cl Is Nothing Then
                        fUseDefaultDeviceSettings = True
                    Else
                        'ORIENTATION
                        Select Case cl.ReportOrientationType
                            Case CommandLine.ReportOrientation.PORTRAIT
                                DefaultPageSettings.Landscape = False
                            Case CommandLine.ReportOrientation.LANDSCAPE
                                DefaultPageSettings.Landscape = True
                            Case CommandLine.ReportOrientation.NotSpecified
                                fUseDefaultDeviceSettings = True
                        End Select
                    End If


                    Exit For
                Catch ex As Exception
                    If i < 9 Then
                        System.Threading.Thread.Sleep(100)
                    Else
                        Throw ex
                    End If
                End Try
            Next

            If fUseDefaultDeviceSettings Then
                'ORIENTATION
                SetDefaultPageOrientation()
            End If
            'OTHER
            If Not cl Is Nothing Then
                'DUPLEX
                Dim resultDuplex As Duplex = cl.Duplex
                ' 0 is not a member of the Duplex enumeration. It is read as "not given", so the
                ' printer's duplex setting is left alone.
                If resultDuplex = 0 Then
                Else
                    PrinterSettings.Duplex = cl.Duplex
                End If
            End If
            'COPIES
            If Not cl Is Nothing Then If cl.Copies > 0 Then PrinterSettings.Copies = System.Convert.ToInt16(cl.Copies)


            'BEG & END PAGE NUMBER
            If Not cl Is Nothing Then
                ' A missing begin page defaults to 1 and a missing end page to the last page. For
                ' example, BeginPage 3 with EndPage 0 on a 12-page report prints pages 3 to 12.
                If (cl.BeginPage > 0) Or (cl.EndPage > 0) Then
                    PrinterSettings.PrintRange = PrintRange.SomePages

                    If cl.BeginPage > 0 Then
                        PrinterSettings.FromPage = cl.BeginPage
                    Else
                        PrinterSettings.FromPage = 1
                    End If

                    If cl.EndPage > 0 Then
                        PrinterSettings.ToPage = cl.EndPage
                    Else
                        PrinterSettings.ToPage = mintTotalPages
                    End If
                Else
                    PrinterSettings.PrintRange = PrintRange.AllPages
                    PrinterSettings.FromPage = 1
                    PrinterSettings.ToPage = mintTotalPages
                End If
            End If

            ' Margins must be set after orientation and paper size, because the minimum margins
            ' depend on both.
            InitializeMargins()
            ' The TextFinder is created last. It hands its temp file to the formatter, and
            ' OnBeginPrint and OnEndPrint need it, so printing before Open fails.
            mTextFinder = New TextFinder(Me)

        Catch ex As RVException
            Throw ex

        Catch ex As Exception
            Throw New RVException("Failed to open report.", Me.GetType.Name & ".OpenReport", ex)

        End Try
    End Sub
    ''' <summary>
    ''' The engine's default orientation is treated as portrait.
    ''' </summary>
    Public Sub SetDefaultPageOrientation()
        Select Case mReportFormatter.GetPageOrientation
            Case ReportFormatter.RFPaperOrientation.PO_PORTRAIT, ReportFormatter.RFPaperOrientation.PO_NOT_DETERMINED
                DefaultPageSettings.Landscape = False
            Case ReportFormatter.RFPaperOrientation.PO_LANDSCAPE
                DefaultPageSettings.Landscape = True
        End Select
    End Sub
    Public Function CheckPaperSizeRequired() As Boolean
        If mReportFormatter.GetRFPaperSize = ReportFormatter.RFPaperSize.PS_CHECK Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' This starts again from the printer's default page settings, so earlier changes to size and
    ''' source are dropped. Paper sizes are rescanned first so the fields match the current printer.
    ''' </summary>
    Public Sub SetDefaultPagePaperSize()
        If Not DefaultPageSettings Is PrinterSettings.DefaultPageSettings Then DefaultPageSettings = PrinterSettings.DefaultPageSettings
        FindPaperSizes()
        Select Case mReportFormatter.GetRFPaperSize
            Case ReportFormatter.RFPaperSize.PS_LETTER
                DefaultPageSettings.PaperSize = mPsLetter
            Case ReportFormatter.RFPaperSize.PS_LEGAL
                DefaultPageSettings.PaperSize = mPsLegal
            Case ReportFormatter.RFPaperSize.PS_LEDGER
                If mPsLedger Is Nothing And mPsTabloid Is Nothing Then
                    If mPsLegal Is Nothing Then
                        DefaultPageSettings.PaperSize = mPsLetter
                    Else
                        DefaultPageSettings.PaperSize = mPsLegal
                    End If
                Else
                    If mPsLedger Is Nothing Then
                        DefaultPageSettings.PaperSize = mPsTabloid
                    Else
                        DefaultPageSettings.PaperSize = mPsLedger
                    End If
                End If
            ' If the printer does not list a size, it falls back to Letter.
            Case ReportFormatter.RFPaperSize.PS_US_STANDARD_FANFOLD
                If Not IsNothing(mPsUSStandardFanfold) Then
                    DefaultPageSettings.PaperSize = mPsUSStandardFanfold
                Else
                    DefaultPageSettings.PaperSize = mPsLetter
                End If
            Case ReportFormatter.RFPaperSize.PS_CHECK
                If Not IsNothing(mPsCheck) Then
                    DefaultPageSettings.PaperSize = mPsCheck
                Else
                    DefaultPageSettings.PaperSize = mPsLetter
                End If
        End Select
    End Sub

    Public Sub SaveAs(ByVal strSaveAsFileName As String)
        ' Open sets DocumentName and the open flag, and Close clears both; these mark an open report.
        If Not mblnReportOpen OrElse DocumentName = Nothing Then
            Throw New RVException("Can't save a report where the report file hasn't first been opened.", Me.GetType.Name & ".OpenReport")
        End If

        ' The target file is overwritten if it exists.
        System.IO.File.Copy(DocumentName, strSaveAsFileName, True)
    End Sub

    Public Sub Close()
        If Not DocumentName = Nothing Then
            ' The name is cleared first, so a second Close skips cleanup and only resets the page
            ' count.
            DocumentName = Nothing

            With mReportFormatter
                Try
                    mblnReportOpen = False

                    If Not mTextFinder Is Nothing Then
                        mTextFinder.Dispose()
                        mTextFinder = Nothing
                    End If

                    'pvInputData and cbInputData NOT set, because FO_RENDER_CLEANUP doesn't need them.
                    .ExecuteFormatOperation(ReportFormatter.FormatOperation.FO_RENDER_CLEANUP)

                    If Not .GetProcessingStatus = ReportFormatter.ProcessingStatus.PS_OK Then
                        Throw New RVException(.GetErrorMsg, .GetErrorCode, Me.GetType.Name & ".OpenReport")
                    End If

                Catch ex As RVException
                    Throw ex

                Catch ex As Exception
                    Throw New RVException("Failed to open report.", Me.GetType.Name & ".OpenReport", ex)

                End Try
            End With
        End If

        mintTotalPages = 0
    End Sub
    Public Sub ExportReportToPDF(ByVal strExportFileName As String, Optional ByVal intFirstPageNumber As Integer = 1, Optional ByVal intLastPageNumber As Integer = -1)
        ExportReportToCommon(strExportFileName, ReportFormatter.FormatOperation.FO_EXPORT_TO_PDF, intFirstPageNumber, intLastPageNumber)
    End Sub
    Public Sub ExportReportToText(ByVal strExportFileName As String, Optional ByVal intFirstPageNumber As Integer = 1, Optional ByVal intLastPageNumber As Integer = -1)
        ExportReportToCommon(strExportFileName, ReportFormatter.FormatOperation.FO_EXPORT_TO_TEXT, intFirstPageNumber, intLastPageNumber)
    End Sub
    Public Sub ExportReportToCSV(ByVal strExportFileName As String, Optional ByVal intFirstPageNumber As Integer = 1, Optional ByVal intLastPageNumber As Integer = -1)
        ExportReportToCommon(strExportFileName, ReportFormatter.FormatOperation.FO_EXPORT_TO_CSV, intFirstPageNumber, intLastPageNumber)
    End Sub
    Private Sub ExportReportToCommon(ByVal strExportFileName As String, ByVal fo As ReportFormatter.FormatOperation, ByVal intFirstPageNumber As Integer, ByVal intLastPageNumber As Integer)
        If Not mblnReportOpen OrElse DocumentName = Nothing Then
            Throw New RVException("Can't export a report where the report file hasn't first been opened.", Me.GetType.Name & ".OpenReport")
        End If

        With mReportFormatter
            .SetExportFileName(strExportFileName)
            .SetExportFirstPageNumber(intFirstPageNumber)

            ' -1 or any page past the end is clamped to the last page. For example, with 8 pages a
            ' request for page 20 exports up to page 8. The first page number is passed on
            ' unchanged.
            If intLastPageNumber = -1 Or intLastPageNumber > mintTotalPages Then
                intLastPageNumber = mintTotalPages
            End If

            .SetExportLastPageNumber(intLastPageNumber)
            'pvInputData and cbInputData NOT set, because None of the export format operations need them.

            .ExecuteFormatOperation(fo)

            If Not .GetProcessingStatus = ReportFormatter.ProcessingStatus.PS_OK Then
                Throw New RVException(.GetErrorMsg, .GetErrorCode, Me.GetType.Name & ".ExportReportToCommon")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each side is raised to the printer minimum on its own, and never lowered. Values are in
    ''' hundredths of an inch.
    ''' </summary>
    Public Sub EnsureMinimumMargins()
        Dim mgnsMinimum As Margins = GetMinimumMargins(True)
        With DefaultPageSettings.Margins
            If .Left < mgnsMinimum.Left Then .Left = mgnsMinimum.Left
            If .Top < mgnsMinimum.Top Then .Top = mgnsMinimum.Top
            If .Right < mgnsMinimum.Right Then .Right = mgnsMinimum.Right
            If .Bottom < mgnsMinimum.Bottom Then .Bottom = mgnsMinimum.Bottom
        End With
    End Sub
    ''' <summary>
    ''' Returns False as soon as any one side is below the printer minimum.
    ''' </summary>
    Public Function MeetsOrExceedsMinimumMargins() As Boolean
        Dim mgnsMinimum As Margins = GetMinimumMargins(True)
        With DefaultPageSettings.Margins
            If .Left < mgnsMinimum.Left Then Return False
            If .Top < mgnsMinimum.Top Then Return False
            If .Right < mgnsMinimum.Right Then Return False
            If .Bottom < mgnsMinimum.Bottom Then Return False
        End With
        Return True
    End Function
    Public Sub InitializeMargins()
        With mReportFormatter
            ' The engine writes the report's margins into the page settings, and those are then
            ' raised to the hardware minimum.
            .GetMargins(DefaultPageSettings.Margins)
        End With

        EnsureMinimumMargins()
    End Sub
    Public Function GetMinimumMargins(ByVal blnHundrethsOfAnInch As Boolean) As Margins
        Dim mm As MinimumMargins = CalculateMargins()
        If DefaultPageSettings.Landscape = True Then
            'VISTA
            If blnHundrethsOfAnInch Then
                ' A clone is returned, so callers may change it without altering the computed
                ' values.
                Return CType(mm.Landscape(MinimumMargins.ScaleType.HundrethsOfAnInch).Clone, Margins)
            Else
                Return CType(mm.Landscape(MinimumMargins.ScaleType.Pixels).Clone, Margins)
            End If
        Else
            If blnHundrethsOfAnInch Then
                Return CType(mm.Portrait(MinimumMargins.ScaleType.HundrethsOfAnInch).Clone, Margins)
            Else
                Return CType(mm.Portrait(MinimumMargins.ScaleType.Pixels).Clone, Margins)
            End If
        End If
    End Function

    Private Class MinimumMargins
#Region "Cache"
        Private Shared mhtCache As New Hashtable

        Public Shared Function Find(ByVal mm As MinimumMargins) As MinimumMargins
            Return CType(mhtCache.Item(mm.ToKey), MinimumMargins)
        End Function
        Public Shared Sub AddToCache(ByVal mm As MinimumMargins)
            ' Hashtable.Add throws if the key is already present.
            mhtCache.Add(mm.ToKey, mm)
        End Sub
        Public Function ToKey() As String
            ' The key is the printer name followed by the X and Y resolution. For example, "P" at
            ' 600 by 600 gives "P600600".
            Return mstrPrinterName & mPrinterResolution.X.ToString & mPrinterResolution.Y.ToString
        End Function
#End Region

#Region "Implementation"
        Private Const NoOfScaleTypes As Integer = 2
        Public Enum ScaleType
            Pixels
            HundrethsOfAnInch
        End Enum

        Private mstrPrinterName As String
        Private mPrinterResolution As PrinterResolution
        Private mmgnsPortrait() As Margins = New Margins(NoOfScaleTypes - 1) {}
        Private mmgnsLandscape() As Margins = New Margins(NoOfScaleTypes - 1) {}

        Public Property PrinterName() As String
            Get
                Return mstrPrinterName
            End Get
            Set(ByVal Value As String)
                mstrPrinterName = Value
            End Set
        End Property
        Public Property PrinterResolution() As PrinterResolution
            Get
                Return mPrinterResolution
            End Get
            Set(ByVal Value As PrinterResolution)
                mPrinterResolution = Value
            End Set
        End Property

        Public Property Portrait() As Margins()
            Get
                Return mmgnsPortrait
            End Get
            Set(ByVal Value() As Margins)
                mmgnsPortrait = Value
            End Set
        End Property
        Public Property Portrait(ByVal st As ScaleType) As Margins
            Get
                Return mmgnsPortrait(st)
            End Get
            Set(ByVal Value As Margins)
                mmgnsPortrait(st) = Value
            End Set
        End Property

        Public Property Landscape() As Margins()
            Get
                Return mmgnsLandscape
            End Get
            Set(ByVal Value() As Margins)
                mmgnsLandscape = Value
            End Set
        End Property
        Public Property Landscape(ByVal st As ScaleType) As Margins
            Get
                Return mmgnsLandscape(st)
            End Get
            Set(ByVal Value As Margins)
                mmgnsLandscape(st) = Value
            End Set
        End Property
#End Region

#Region "Initialization"
        Public Sub New()
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' Measures the printer's unprintable edges for the current orientation. It returns two
    ''' Margins, one in pixels and one in hundredths of an inch.
    ''' </summary>
    Private Function ComputeMinimumMargins() As Margins()
        Dim pbytDEVMODE() As Byte
        Dim cbBytesNeeded As Integer
        'VISTA
        Dim g As Graphics = Nothing
        Dim hPrinterDC As IntPtr
        Dim hdcResult As IntPtr
        Dim m As DeviceCaps
        Dim intIPos_X As Integer
        Dim intIPos_Y As Integer
        Dim intPAAS_X As Integer
        Dim intPAAS_Y As Integer
        Dim intAIX_Left As Integer
        Dim intAIY_Top As Integer
        Dim mmgns() As Margins = New Margins(1) {}
        Dim w32Printer As Win32Printer

        'DECLARE VARIABLES
        Dim rectClipBox As Rectangle

        Dim intIWidth As Integer
        Dim intIHeight As Integer

        hdcResult = IntPtr.Zero
        hPrinterDC = IntPtr.Zero
        cbBytesNeeded = Nothing

        Try
            mmgns(0) = New Margins
            mmgns(1) = New Margins

            ' In landscape the DC is built from a DEVMODE changed to landscape and applied with
            ' ResetPrinterDC. Portrait uses the printer's measurement graphics as they are.
            If DefaultPageSettings.Landscape = True Then
                '== PRINT ORIENTATION IS LANDSCAPE ========================================================================

                Try
                    w32Printer = New Win32Printer
                    w32Printer.Open(PrinterSettings.PrinterName)

                    'Compute the byte-size of the DEVMODE for this printer.
                    cbBytesNeeded = Win32Printer.DocumentProperties(IntPtr.Zero, w32Printer.Handle, PrinterSettings.PrinterName, pbytDEVMODE, pbytDEVMODE, 0)
                    If cbBytesNeeded = Nothing Then
                        Throw New RVException(GetExceptionString("DocumentProperties() failed."), -1, "AMSReport.ComputeMinimumMargins")
                    End If

                    'Retrieve the DEVMODE for this printer, and change it's orientation to LANDSCAPE.
                    ReDim pbytDEVMODE(0 To cbBytesNeeded - 1)
                    cbBytesNeeded = Win32Printer.DocumentProperties(IntPtr.Zero, w32Printer.Handle, PrinterSettings.PrinterName, pbytDEVMODE, pbytDEVMODE, Win32Printer.DM_OUT_BUFFER)
                    If cbBytesNeeded = Nothing Then
                        Throw New RVException(GetExceptionString("DocumentProperties() failed."), -1, "AMSReport.ComputeMinimumMargins")
                    End If

                    pbytDEVMODE(40) = 1
                    pbytDEVMODE(41) = 0
                    pbytDEVMODE(42) = 0
                    pbytDEVMODE(43) = 0
                    pbytDEVMODE(44) = 2
                    pbytDEVMODE(45) = 0
                    cbBytesNeeded = Win32Printer.DocumentProperties(IntPtr.Zero, w32Printer.Handle, PrinterSettings.PrinterName, pbytDEVMODE, pbytDEVMODE, Win32Printer.DM_IN_BUFFER Or Win32Printer.DM_OUT_BUFFER)
                    If cbBytesNeeded = Nothing Then
                        Throw New RVException(GetExceptionString("DocumentProperties() failed."), -1, "AMSReport.ComputeMinimumMargins")
                    End If

                    'Create the printer DC.
                    hPrinterDC = CreatePrinterDC(w32Printer)

                    ' A zero DC here throws. DestroyPrinterDC skips a zero handle, so the Finally
                    ' cleanup still works.
                    If Not hPrinterDC.Equals(IntPtr.Zero) Then
                        Dim intResult As Integer

                        'Reset the printer, so that it takes on the settings in the DEVMODE structure.
                        intResult = Win32GDI.ResetPrinterDC(hPrinterDC, pbytDEVMODE)
                        If intResult = 0 Then
                            Throw New RVException(GetExceptionString("Win32GDI.ResetPrinterDC() failed."), -1, "AMSReport.ComputeMinimumMargins")
                        End If

                        'We have a good printer DC, so use it to create our graphics object.
                        g = System.Drawing.Graphics.FromHdc(hPrinterDC)
                    Else
                        Throw New System.Exception("Failed to create PrinterDC for '" & PrinterSettings.PrinterName & "'")
                    End If
                Finally
                End Try
            Else
                '== PRINT ORIENTATION IS PORTRAIT =========================================================================
                ' Mono has no PrinterSettings.CreateMeasurementGraphics; the printer's DC gives the same
                ' measuring graphics, as in the landscape branch.
                hPrinterDC = CreatePrinterDC()
                g = System.Drawing.Graphics.FromHdc(hPrinterDC)
            End If

            'Get the DPI, in pixels, with which the graphics object is working.
            intIPos_X = CInt(g.DpiX)
            intIPos_Y = CInt(g.DpiY)

            'From the graphics object it self, get the clipping rectangle.
            rectClipBox = GetClipBox(g)

            m = New DeviceCaps(g)
            'Get the clipping rectangle offsets, in 'margin pixels', and width and height, in pixels.
            intAIX_Left = m.PhysicalOffsetX
            If intAIX_Left < 0 Then intAIX_Left = 0

            intAIY_Top = m.PhysicalOffsetY
            If intAIY_Top < 0 Then intAIY_Top = 0

            intIWidth = m.PhysicalWidth
            intIHeight = m.PhysicalHeight

            'FIX FOR PRINTING WHEN DEFAULT PRINTER HAS A HIGH RESOLUTION
            'THIS WILL DOWNSCALE ALL MEASUREMENTS TO MATCH THE PrinterResolution DEFINED IN PageSettings
            With DefaultPageSettings.PrinterResolution
                ' Rescaling runs only when the page-settings resolution is positive and differs
                ' from the DPI of the graphics object. Each value is multiplied by the resolution
                ' ratio and rounded up. For example, at 600 DPI with a 300 DPI page resolution the
                ' factor is 0.5, so an offset of 25 becomes 12.5 and then 13.
                If ((.X <> intIPos_X) Or (.Y <> intIPos_Y)) And (.X > 0 And .Y > 0) Then

                    Dim sngFactorX As Single = Convert.ToSingle(.X / intIPos_X)
                    Dim sngFactorY As Single = Convert.ToSingle(.Y / intIPos_Y)
                    Dim sngScaled As Single

                    Dim intScaled As Integer

                    sngScaled = intIPos_X * sngFactorX
                    intScaled = Convert.ToInt32(Decimal.Truncate(Convert.ToDecimal(sngScaled)))
                    If sngScaled > intScaled Then
                        intScaled = intScaled + 1
                    End If
                    intIPos_X = intScaled

                    sngScaled = intIPos_Y * sngFactorY
                    intScaled = Convert.ToInt32(Decimal.Truncate(Convert.ToDecimal(sngScaled)))
                    If sngScaled > intScaled Then
                        intScaled = intScaled + 1
                    End If
                    intIPos_Y = intScaled

                    sngScaled = rectClipBox.Width * sngFactorX
                    intScaled = Convert.ToInt32(Decimal.Truncate(Convert.ToDecimal(sngScaled)))
                    If sngScaled > intScaled Then
                        intScaled = intScaled + 1
                    End If
                    rectClipBox.Width = intScaled
                    sngScaled = rectClipBox.Height * sngFactorY
                    intScaled = Convert.ToInt32(Decimal.Truncate(Convert.ToDecimal(sngScaled)))
                    If sngScaled > intScaled Then
                        intScaled = intScaled + 1
                    End If
                    rectClipBox.Height = intScaled

                    sngScaled = intAIX_Left * sngFactorX
                    intScaled = Convert.ToInt32(Decimal.Truncate(Convert.ToDecimal(sngScaled)))
                    If sngScaled > intScaled Then
                        intScaled = intScaled + 1
                    End If
                    intAIX_Left = intScaled
                    sngScaled = intAIY_Top * sngFactorY
                    intScaled = Convert.ToInt32(Decimal.Truncate(Convert.ToDecimal(sngScaled)))
                    If sngScaled > intScaled Then
                        intScaled = intScaled + 1
                    End If
                    intAIY_Top = intScaled

                    sngScaled = intIWidth * sngFactorX
                    intScaled = Convert.ToInt32(Decimal.Truncate(Convert.ToDecimal(sngScaled)))
                    If sngScaled > intScaled Then
                        intScaled = intScaled + 1
                    End If
                    intIWidth = intScaled
                    sngScaled = intIHeight * sngFactorY
                    intScaled = Convert.ToInt32(Decimal.Truncate(Convert.ToDecimal(sngScaled)))
                    If sngScaled > intScaled Then
                        intScaled = intScaled + 1
                    End If
                    intIHeight = intScaled
                End If
            End With

            'Compute the CURRENT right/bottom offsets for the clipping region.
            intPAAS_X = intIWidth - intAIX_Left - rectClipBox.Width
            If intPAAS_X < 0 Then intPAAS_X = 0
            intPAAS_Y = intIHeight - intAIY_Top - rectClipBox.Height
            If intPAAS_Y < 0 Then intPAAS_Y = 0

            'Calculate and save the minimum margins (in printer DPI units).
            With mmgns(MinimumMargins.ScaleType.Pixels)
                .Left = intAIX_Left
                .Top = intAIY_Top
                .Right = intPAAS_X
                .Bottom = intPAAS_Y
            End With
            'Calculate and save the minimum margins (in hundreths of an inch).
            With mmgns(MinimumMargins.ScaleType.HundrethsOfAnInch)
                ' Pixels are converted to hundredths of an inch with the DPI, possibly rescaled
                ' above. For example, 100 pixels at 600 DPI gives 16.67, which CInt rounds to 17.
                .Left = CInt(intAIX_Left / intIPos_X * 100.0F)
                .Top = CInt(intAIY_Top / intIPos_Y * 100.0F)
                .Right = CInt(intPAAS_X / intIPos_X * 100.0F)
                .Bottom = CInt(intPAAS_Y / intIPos_Y * 100.0F)
            End With
        Finally
            If Not g Is Nothing Then
                g.Dispose()
            End If

            Call DestroyPrinterDC(hPrinterDC)
            If Not w32Printer Is Nothing Then
                w32Printer.Dispose()
            End If
        End Try

        Return mmgns
    End Function

#Region "Private Support"
    Private Function PointerToStringA(ByVal lpStringA As Integer) As String
        Dim bytA() As Byte
        Dim intLen As Integer
        Dim strResult As String

        ' Returns Nothing for a zero pointer or an empty string. The bytes are read as ASCII.
        If lpStringA <> 0 Then
            intLen = lstrlenA(lpStringA)

            If intLen > 0 Then
                ReDim bytA(0 To intLen - 1)
                CopyMemory(bytA, lpStringA, intLen)
                strResult = System.Text.Encoding.ASCII.GetString(bytA)
            End If
        End If

        Return strResult
    End Function

    Private Function GetExceptionString(ByVal strError As String) As String
        ' Appends the Win32 last-error code so failed API calls can be traced.
        Return strError & "  Error = " & Win32API.GetLastError
    End Function

#Region "API"
    Private Declare Function GlobalFree Lib "kernel32" (ByVal hMem As IntPtr) As IntPtr
    Private Declare Function lstrlenA Lib "kernel32" (ByVal lpString As Integer) As Integer
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal bytDestination() As Byte, ByVal intSource As Integer, ByVal Length As Integer)
#End Region

#End Region
#Region "Get Clip Box"
    Private Function GetClipBox(ByVal g As Graphics) As Rectangle
        Dim hdc As IntPtr = IntPtr.Zero
        Dim intResult As Integer
        Dim rectClipBox As Rectangle
        Dim rect As New Win32GDI.RECT

        Try
            'Get graphics DC.
            hdc = g.GetHdc

            'Get the clipping rectangle.
            intResult = Win32GDI.GetClipBox(hdc, rect)

            ' Only a simple rectangular clip is accepted; any other region type throws.
            If intResult = Win32GDI.SIMPLEREGION Then
                rectClipBox = New Rectangle(rect.left, rect.top, rect.right - rect.left, rect.bottom - rect.top)
            Else
                Throw New RVException("Internal error: simple region not returned from call to GetClipBox", -1, "Win32GDI.GetClipBox")
            End If
        Finally
            ' The HDC must be released before the Graphics object is used again.
            If Not hdc.Equals(IntPtr.Zero) Then
                g.ReleaseHdc(hdc)
            End If
        End Try

        Return rectClipBox
    End Function
#End Region

#Region "AMSReport.TextFinder"
    ''' <summary>
    ''' Search over report text. Results are fixed 48-byte records, written by the engine into a
    ''' temp file this class owns.
    ''' </summary>
    Public Class TextFinder
        Implements IDisposable

        Private Const FIXED_RECORD_LENGTH As Integer = 48
        Private Const PAGE_NUMBER_LENGTH As Integer = 5
        Private Const LINE_NUMBER_LENGTH As Integer = 3
        Private Const TEXT_LENGTH As Integer = 40

        Private mblnDisposed As Boolean = False
        Private mFileStream As System.IO.FileStream
        Private mFileName As String
        Private mReport As AMSReport
        Private mintFindTextPointer As Integer = 0
        Private mstrHighlightText As String = String.Empty

        Public Sub New(ByVal report As AMSReport)
            'Save a reference to the report.
            mReport = report

            'Create the temp file that is passed to Report Engine to record find results.
            mFileName = System.IO.Path.GetTempFileName()
            mFileStream = System.IO.File.Open(mFileName, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite)
            If mFileStream Is Nothing Then Throw New RVException("Failed to create temporary file.", -1, Me.GetType().Name & ".New")

            ' GetTempFileName creates an empty file, so a new finder passes this check with zero
            ' records.
            If Not mFileStream.Length Mod FIXED_RECORD_LENGTH = 0 Then
                Throw New RVException("Length of file containing find results is not an even multiple of the fixed record length.", -1, "TextFinder.New")
            End If

            ' The engine writes find results straight into this file through its handle. The
            ' stream must stay open until Dispose.
            mReport.ReportFormatterObject.SetFindTextHandle(mFileStream.SafeFileHandle.DangerousGetHandle)
        End Sub


        Public Sub FindAllText(ByVal strFindText As String)
            With mReport.mReportFormatter
                .SetFindText(strFindText)
                ' The length is a count of UTF-16 characters in the string.
                .SetFindTextLength(strFindText.Length)
                .ExecuteFormatOperation(ReportFormatter.FormatOperation.FO_FIND_ALL_TEXT)
                If Not .GetProcessingStatus = ReportFormatter.ProcessingStatus.PS_OK Then
                    Throw New RVException(.GetErrorMsg, .GetErrorCode, Me.GetType.Name & ".FindAllText")
                End If
            End With
        End Sub

        Public Property FindTextPointer() As Integer
            Get
                Return mReport.mReportFormatter.GetFindTextPointer
            End Get
            Set(ByVal Value As Integer)
                mReport.mReportFormatter.SetFindTextPointer(Value)
                ' Cached so RestoreAfterPrinting can put it back after printing.
                mintFindTextPointer = Value
            End Set
        End Property
        Public ReadOnly Property RecordCount() As Integer
            Get
                ' Integer division ignores a partial record at the end of the file.
                Return Convert.ToInt32(mFileStream.Length \ FIXED_RECORD_LENGTH)
            End Get
        End Property
        Public Sub GetRecord(ByVal intIndex As Integer, ByRef intPageNumber As Integer, ByRef strText As String)
            Dim abytPageNumber(0 To PAGE_NUMBER_LENGTH - 1) As Byte
            Dim abytLineNumber(0 To LINE_NUMBER_LENGTH - 1) As Byte
            Dim abytText(0 To TEXT_LENGTH - 1) As Byte
            Dim abytRecord(0 To FIXED_RECORD_LENGTH - 1) As Byte

            Try
                ' Records are numbered from 1: index 1 reads from byte 0 and index 3 from byte 96.
                ' Index 0 or below gives a negative offset, which Seek rejects; that error is
                ' wrapped below.
                mFileStream.Seek((intIndex - 1) * FIXED_RECORD_LENGTH, IO.SeekOrigin.Begin)

                If mFileStream.Read(abytRecord, 0, FIXED_RECORD_LENGTH) <> FIXED_RECORD_LENGTH Then
                    Throw New RVException("Failed to read the fixed-length record from the find file.", -1, Me.GetType.Name & ".GetRecord")
                End If

                Array.Copy(abytRecord, 0, abytPageNumber, 0, PAGE_NUMBER_LENGTH)
                ' Text starts at byte 8, which is PAGE_NUMBER_LENGTH + LINE_NUMBER_LENGTH. The
                ' three-byte line number between bytes 5 and 7 is not read. The 40 text bytes run
                ' to the end of the 48-byte record and are returned untrimmed.
                Array.Copy(abytRecord, PAGE_NUMBER_LENGTH + LINE_NUMBER_LENGTH, abytText, 0, TEXT_LENGTH)

                ' The five page bytes are parsed as ASCII digits; anything that is not an integer
                ' raises a FormatException, which the catch wraps in an RVException.
                intPageNumber = System.Convert.ToInt32(System.Text.Encoding.ASCII.GetString(abytPageNumber))
                strText = System.Text.Encoding.ASCII.GetString(abytText)
            Catch exRV As RVException
                Throw exRV
            Catch ex As Exception
                Throw New RVException(ex.Message, Me.GetType.Name & ".GetRecord", ex)
            End Try
        End Sub

        Public WriteOnly Property HighlightText() As String
            Set(ByVal Value As String)
                With mReport.mReportFormatter
                    .SetHighlightText(Value)
                    .SetHighlightTextLength(Value.Length)
                End With

                ' Cached so it can be restored after printing.
                mstrHighlightText = Value
            End Set
        End Property

        ''' <summary>
        ''' Only the engine state is cleared; the cached values stay for RestoreAfterPrinting.
        ''' </summary>
        Public Sub ClearBeforePrinting()
            With mReport.mReportFormatter
                .SetFindTextPointer(0)
                .SetHighlightText(String.Empty)
                .SetHighlightTextLength(0)
            End With
        End Sub
        Public Sub RestoreAfterPrinting()
            With mReport.mReportFormatter
                ' This restores the last values passed through FindTextPointer and HighlightText,
                ' not whatever the engine holds now.
                .SetFindTextPointer(mintFindTextPointer)
                .SetHighlightText(mstrHighlightText)
                .SetHighlightTextLength(mstrHighlightText.Length)
            End With
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            Try
                ' The file is closed and deleted only on an explicit Dispose; the flag is set
                ' either way, so a second call does nothing.
                If Not mblnDisposed Then
                    If disposing Then
                        If Not mFileStream Is Nothing Then
                            mFileStream.Close()
                            System.IO.File.Delete(mFileName)
                        End If
                    End If
                End If

                mblnDisposed = True
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in AMSReport.Dispose.", ex)
            End Try
        End Sub
    End Class
#End Region
End Class

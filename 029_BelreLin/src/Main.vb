''' <summary>
''' Starts the application by parsing the command line. With print-only or export-to-PDF it opens
''' the named report, applies the user's preferences file, prints or exports, and shows no window.
''' Otherwise it shows a splash briefly, then runs the main form and passes it the command line when
''' a report name was given. Errors are shown in a message box only in interactive mode, and the
''' Finally block releases the report and forms on every path.
''' </summary>
Module Main

    ''' <summary>
    ''' Removes one surrounding pair of double quotes in place through ByRef, so a quoted Sales.rpt
    ''' becomes Sales.rpt, and a value quoted on one side only is left unchanged. Callers check for
    ''' an empty string first because Chars(0) needs at least one character.
    ''' </summary>
    Private Sub StripDoubleQuotes(ByRef s As String)

        Dim lLength As Integer
        lLength = s.Length

        If s.Chars(0).Equals(""""c) And s.Chars(lLength - 1).Equals(""""c) Then
            s = s.Substring(1, lLength - 2)
        End If

    End Sub

    Public Function GetVersion() As String

        Return Application.ProductVersion

    End Function

    <System.STAThread()> _
    Sub Main()

        Dim lFrmMain As MainForm
        Dim lFrmSplash As SplashForm

        Dim lCommandLine As TalmeLio.CommandLine
        Dim lReport As TalmeLio.AMSReport

        Try

            lCommandLine = New TalmeLio.CommandLine()

            With lCommandLine
                .Parse()

                Dim lReportPathName As String
                lReportPathName = .ReportPathName
                ' Quotes are stripped from this local copy only; the command line object passed on
                ' later is not changed here.
                If Not lReportPathName.Equals(System.String.Empty) Then
                    StripDoubleQuotes(lReportPathName)
                End If

                If Not lCommandLine.PrintOnly And Not lCommandLine.ExportToPDF Then

                    lFrmSplash = New SplashForm()
                    lFrmSplash.TopMost = True
                    lFrmSplash.Show()
                    ' Refresh paints the splash at once, because no message loop is running yet
                    ' while the thread sleeps for half a second.
                    lFrmSplash.Refresh()
                    System.Threading.Thread.Sleep(500)
                    lFrmSplash.Close()
                    lFrmSplash.Dispose()
                    lFrmSplash = Nothing

                    lFrmMain = New MainForm()

                End If

                If Not lReportPathName.Equals(System.String.Empty) Then
                    If lCommandLine.PrintOnly OrElse lCommandLine.ExportToPDF Then
                        lReport = New TalmeLio.AMSReport(True)

                        With lReport

                            Try
                                .Open(lReportPathName, lCommandLine)
                                Dim lProfileDirectory As TalmeLio.AMSUserProfileDirectory
                                lProfileDirectory = New TalmeLio.AMSUserProfileDirectory()
                                Dim lPreferencesPathName As String
                                lPreferencesPathName = lProfileDirectory.GetUserProfilePathName("AMSRVPreferences.INI")
                                ' The preferences file is read only when the profile lookup
                                ' returns a non-empty path, and this happens before SetColors is
                                ' called.
                                If Not lPreferencesPathName.Equals(System.String.Empty) Then
                                    TalmeLio.Viewer.AMSRVPreferences.ReadINIFile(lPreferencesPathName, True)
                                End If
                                .SetColors()

                                If lCommandLine.PrintOnly Then
                                    .Print()
                                Else
                                    Dim l_sPDFPath As String
                                    ' The last three characters are replaced with pdf, so
                                    ' Sales.rpt becomes Sales.pdf in the same folder as the
                                    ' report.
                                    l_sPDFPath = lReportPathName.Substring(0, lReportPathName.Length - 3) & "pdf"
                                    .ExportReportToPDF(l_sPDFPath, .PrinterSettings.FromPage, .PrinterSettings.ToPage)
                                End If

                            Finally
                                ' Closes the report even when opening, printing or exporting
                                ' throws, so the exception reaches the outer handler with the
                                ' report already closed.
                                If .ReportOpen Then .Close()
                            End Try

                        End With
                    Else

                        lFrmMain.CommandLine = lCommandLine

                    End If
                ElseIf lCommandLine.PrintOnly Then
                    Throw New ApplicationException("The command line is invalid.  A report name must be specified for the print only option.")
                End If

            End With

            ' The message loop runs only in interactive mode. In print or export mode, including
            ' export with no report name, Main returns once the work above is done.
            If Not lCommandLine.PrintOnly AndAlso Not lCommandLine.ExportToPDF Then
                Application.Run(lFrmMain)
            End If

        Catch anException As Exception
            ' Headless runs show no dialog, so an error there ends the program silently.
            If Not lCommandLine.PrintOnly And Not lCommandLine.ExportToPDF Then
                System.Windows.Forms.MessageBox.Show(anException.Message, _
                               "DRADEREX Report Viewer Error", _
                               System.Windows.Forms.MessageBoxButtons.OK, _
                               System.Windows.Forms.MessageBoxIcon.Exclamation, _
                               System.Windows.Forms.MessageBoxDefaultButton.Button1)
            End If
            Exit Sub
        Finally
            ' Also runs after Exit Sub in the Catch block. The report is closed again only if it
            ' is still open, and then it is disposed.
            If Not lReport Is Nothing Then
                If lReport.ReportOpen Then
                    lReport.Close()
                End If
                lReport.Dispose()
            End If
            If Not lFrmSplash Is Nothing Then
                lFrmSplash.Dispose()
            End If
            If Not lFrmMain Is Nothing Then
                lFrmMain.Dispose()
            End If
        End Try

    End Sub

End Module

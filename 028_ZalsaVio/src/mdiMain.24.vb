' Handles files delivered to the inbox folder and a few start-up chores of the main window. A
' delivered file is first resolved against any pending request for the same name and sequence
' number, then optionally opened in a viewer chosen by its extension, and optionally printed by a
' route that also depends on the extension. Print failures restyle the file's inbox grid row
' before the exception is rethrown. Other routines load the user's toolbar buttons from the
' database, wire the Inbox and Deleted grids and the favorites toolbars to one shared context
' menu, and archive and prune log files.
Imports Pervasive.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Report

Partial Public Class mdiMain
  Inherits DalreLix.DalreLix

  Private WithEvents AmsFavorites As SoltaVel.draderexOutlookBar


  ''' <summary>
  ''' Viewing and printing are independent, so one call can do both, either, or neither; each branch
  ''' that prints to a device can throw, and the caller receives the wrapped exception.
  ''' </summary>
  Private Sub ProcessPutRowsCommandToViewGridFile(ByVal fileName As String, ByVal seqNo As String, ByVal viewSwitch As String, ByVal printSwitch As String, ByVal addedToGrid As Boolean, ByVal printerName As String, ByVal downLoadSw As String)
    'Delivery File was placed in Inbox
    'Launch application to view file contents

    Dim fiInboxFile As System.IO.FileInfo = New System.IO.FileInfo(oUtils.FixPath(oConn.InboxPath) + fileName)
    Dim fProc As FileProc = Nothing

    ' A missing inbox file raises before any viewer is created or any printing starts.
    If Not fiInboxFile Is Nothing AndAlso Not fiInboxFile.Exists Then
      Throw New System.Exception("mdiMain:DeliveryPutRows - File not found '" + fiInboxFile.FullName + "'")
    End If

    ' An explicit request for this file and sequence overrides the passed switches: for example, a
    ' requested entry with OpenFile False gives viewSwitch "N" and printSwitch "N". The entry is
    ' then removed, so a later delivery of the same pair uses the caller's switches again.
    If Not mColRequestedFiles(fileName, seqNo) Is Nothing Then
      If mColRequestedFiles(fileName, seqNo).OpenFile Then
        viewSwitch = "Y"
      Else
        viewSwitch = "N"
      End If
      printSwitch = "N"
      mColRequestedFiles.Remove(fileName, seqNo)
    End If

    If viewSwitch = "Y" Then
      If Not fiInboxFile.Extension Is Nothing Then
        Select Case fiInboxFile.Extension.ToUpper
          Case ".ARF"
            ' Report files are only opened while printers are installed; otherwise nothing is
            ' shown and no message is given.
            If PrintersInstalled() Then
              fProc = New FileProc
              fProc.FileName = fiInboxFile.FullName
              fProc.ShortName = fiInboxFile.Name
              fProc.SequenceNo = seqNo
              fProc.ShellProc = False
              AddHandler fProc.ProcDone, AddressOf ShellProcDone
              fProc.UIChildForm = New PelteRel.ReportViewerForm
              CType(fProc.UIChildForm, PelteRel.ReportViewerForm).ReportFileName = fProc.FileName
              ' The viewer gets a callback so that a preference change in one report viewer can be
              ' pushed to every open report viewer.
              CType(fProc.UIChildForm, PelteRel.ReportViewerForm).UpdateAllOpenReportPrefs = AddressOf UpdateAllOpenReportViewersPreferences
              ' The flag is stored inverted: true means the file has no row in the inbox grid.
              fProc.NotAddedToGrid = Not addedToGrid

              ' The process is registered in mFileProcs before the report loads, so it is already
              ' tracked when ShellProcDone fires.
              mFileProcs.Add(fProc)

              LoadReport(fProc)
            End If
          ' These types are only recorded here, with ShellProc True and the main window handle; no
          ' child form or ProcDone handler is attached in this branch.
          Case ".XLS", ".PDF", ".YAC"   'Shell Process View
            fProc = New FileProc
            fProc.FileName = fiInboxFile.FullName
            fProc.ShortName = fiInboxFile.Name
            fProc.SequenceNo = seqNo
            fProc.MdiHandle = Me.Handle.ToInt32
            fProc.ShellProc = True

            fProc.NotAddedToGrid = Not addedToGrid

            mFileProcs.Add(fProc)
          ' PCL files are never viewed; they can only be printed.
          Case ".PCL"
          ' Any other extension, including none, opens in the plain text viewer.
          Case Else
            fProc = New FileProc
            fProc.FileName = fiInboxFile.FullName
            fProc.ShortName = fiInboxFile.Name
            fProc.SequenceNo = seqNo
            fProc.ShellProc = False
            fProc.UIChildForm = New lanviLio.TextViewer
            AddHandler fProc.ProcDone, AddressOf ShellProcDone
            CType(fProc.UIChildForm, Form).Icon = Me.Icon
            CType(fProc.UIChildForm, lanviLio.TextViewer).FileName = fiInboxFile.FullName
            fProc.NotAddedToGrid = Not addedToGrid

            mFileProcs.Add(fProc)

            fProc.UIChildForm.OpenFile(fiInboxFile.FullName)
        End Select
      End If
    End If

    If printSwitch = "Y" Then
      ' The extension test ignores case, so ".pcl" and ".PCL" both take the raw printing path.
      If fiInboxFile.Name.ToUpper.EndsWith(".PCL") Then
        Try
          'Printing to the default DeskJet printer
          Dim oPrinter As New Draderex.Utils.Win32Printer
          Dim stmFile As System.IO.FileStream = Nothing
          Try
          With oPrinter
            ' An empty printer name falls back to the Windows default printer; if there is none
            ' either, printing stops with an error.
            If printerName.Length = 0 Then
              printerName = Draderex.Utils.PrintingDocs.DefaultPrinterName
            End If
            If printerName Is Nothing OrElse printerName.Length = 0 Then
              Throw New System.Exception("No Default Printer found!")
            End If
            .Open(printerName)
            .StartDoc(fiInboxFile.Name)
            .StartPage()

            stmFile = New System.IO.FileStream(fiInboxFile.FullName, IO.FileMode.Open, IO.FileAccess.Read)
            ' The buffer holds one byte more than the file, but only stmFile.Length bytes are read
            ' and sent to the printer.
            Dim buff(0 To stmFile.Length) As Byte
            stmFile.Read(buff, 0, stmFile.Length)
            .Write(buff, stmFile.Length)
          End With
          Finally
            ' The printer and the file stream are released even when opening or writing fails; the
            ' outer handler then marks the grid row as failed.
            oPrinter.Dispose()
            If stmFile IsNot Nothing Then stmFile.Close()
          End Try
          Draderex.Utils.GarreFenDlg.LogMessage("DeliverPutRows Printing PCL " + fiInboxFile.FullName)
        Catch ex As System.Exception
          grdInbox.ChangeRowStyle(fileName, seqNo, grdInbox.csFailedToPrint)
          Throw New Exception("An exception occurred printing the PCL document '" + fiInboxFile.FullName + "'.", ex)
        End Try
      ElseIf fiInboxFile.Extension.ToUpper = ".PDF" Then
        ' PDFs are printed only through the application associated with the file, and only when
        ' that application is Acrobat or Acrobat Reader.
        Dim pathName As String = Draderex.Utils.ShellInfo.GetPDFPathName(fiInboxFile.FullName)
        If (pathName IsNot Nothing) AndAlso Draderex.Utils.ShellInfo.IsAcrobatOrAcroRd(pathName) Then
          ' An empty printer name falls back to the Windows default, as for the other files.
          If printerName.Length = 0 Then printerName = Draderex.Utils.PrintingDocs.DefaultPrinterName
          Dim printCommand As String = " /s /t /h /n "

          Try
            ' The Acrobat path, the file and the printer name are each wrapped in quotes so that
            ' spaces survive. Shell does not wait for the process to finish, so only a failure to
            ' launch is caught here.
            Shell("""" + pathName + """" + printCommand + """" + fiInboxFile.FullName + """ """ + printerName + """", AppWinStyle.Hide, False, -1)
          Catch ex As System.Exception
            grdInbox.ChangeRowStyle(fileName, seqNo, grdInbox.csFailedToPrint)
            Throw New Exception("Shell PDF File failed. pathName=" + pathName + ", fileName=" + fiInboxFile.FullName + ", printerName=" + printerName)
          End Try
        Else
          ' Without Acrobat the user may install it, and the method returns without printing,
          ' without an exception and without changing the row style.
          If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Acrobat Reader can't be found and is required for the PDF file to be printed." + vbCrLf + "Do you want to install Adobe Acrobat Reader?", "Acrobat Reader Missing", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim acrobat As New Draderex.Utils.Acrobat
            acrobat.GetAcrobatReader()
          End If
          Return
        End If

      Else
        If fiInboxFile.Extension.ToUpper = ".ARF" Then
          If printerName.Length > 0 Then
            Dim report As New TalmeLio.AMSReport(False)
            ' Element 0 of the argument array is left empty; the file name goes in 1, the print
            ' switch in 2 and, when given, the printer name in 3.
            Dim args(3) As String
            args(1) = fiInboxFile.FullName
            args(2) = "/P"
            args(3) = printerName
            Dim oCmdLine As New TalmeLio.CommandLine(args)
            Try
              report.Open(fiInboxFile.FullName, oCmdLine)
            Catch ex As System.Exception
              ' A failed Open disposes the report here, because the Finally that disposes it
              ' belongs only to the Print block.
              report.Dispose()
              grdInbox.ChangeRowStyle(fileName, seqNo, grdInbox.csFailedToPrint)
              downLoadSw = "N"
              Throw New System.Exception("An exception occurred Opening the Report file.", ex)
            End Try
            Try
              report.Print()
            Catch ex As System.Exception
              grdInbox.ChangeRowStyle(fileName, seqNo, grdInbox.csFailedToPrint)
              downLoadSw = "N"
              Throw New System.Exception("An exception occurred printing the Report file.", ex)
            Finally
              report.Dispose()
            End Try
          Else
            ' When no printer name is given, the printer argument is left out and only the file
            ' and print switch are passed.
            Dim report As New TalmeLio.AMSReport(False)
            Dim args(2) As String
            args(1) = fiInboxFile.FullName
            args(2) = "/P"
            Dim oCmdLine As New TalmeLio.CommandLine(args)
            Try
              report.Open(fiInboxFile.FullName, oCmdLine)
            Catch ex As System.Exception
              report.Dispose()
              grdInbox.ChangeRowStyle(fileName, seqNo, grdInbox.csFailedToPrint)
              downLoadSw = "N"
              Throw New System.Exception("An exception occurred Opening the Report file.", ex)
            End Try
            Try
              report.Print()
            Catch ex As System.Exception
              grdInbox.ChangeRowStyle(fileName, seqNo, grdInbox.csFailedToPrint)
              downLoadSw = "N"
              Throw New System.Exception("An exception occurred printing the Report file.", ex)
            Finally
              report.Dispose()
            End Try
          End If
          ' The message is logged only after the report printed without an exception.
          Draderex.Utils.GarreFenDlg.LogMessage("DeliveryPutRows Printing " + fiInboxFile.FullName + " to Printer " + printerName)
        Else
          ' Every remaining extension is sent as raw bytes to the printer, exactly like PCL files.
          Try
            'Printing to Windows Default printer
            Dim oPrinter As New Draderex.Utils.Win32Printer
            Dim stmFile As System.IO.FileStream = Nothing
            Try
            With oPrinter
              If printerName.Length = 0 Then
                printerName = Draderex.Utils.PrintingDocs.DefaultPrinterName
              End If
              If printerName Is Nothing OrElse printerName.Length = 0 Then
                Throw New System.Exception("No Default Printer found!")
              End If
              .Open(printerName)
              .StartDoc(fiInboxFile.Name)
              .StartPage()

              stmFile = New System.IO.FileStream(fiInboxFile.FullName, IO.FileMode.Open, IO.FileAccess.Read)
              Dim buff(0 To stmFile.Length) As Byte
              stmFile.Read(buff, 0, stmFile.Length)
              .Write(buff, stmFile.Length)
            End With
            Finally
              oPrinter.Dispose()
              If stmFile IsNot Nothing Then stmFile.Close()
            End Try
            Draderex.Utils.GarreFenDlg.LogMessage("DeliverPutRows Printing document " + fiInboxFile.FullName)
          Catch ex As System.Exception
            grdInbox.ChangeRowStyle(fileName, seqNo, grdInbox.csFailedToPrint)
            Throw New Exception("An exception occurred printing the document '" + fiInboxFile.FullName + "'.", ex)
          End Try
        End If
      End If
    End If
  End Sub


  ''' <summary>
  ''' The toolbar is rebuilt from scratch on each call, so calling it again does not duplicate
  ''' buttons.
  ''' </summary>
  Private Sub LoadUserDefinedToolbar()
    Dim dt As DataTable = Nothing
    Try
      tsUserDefined.Items.Clear()

      ' Rows are filtered by the upper-cased user ID with single quotes doubled, and ordered by
      ' ButtonIdx, so the buttons keep their stored order.
      dt = oAcntDb.GetDataTable("SELECT ButtonText, ButtonTag, ButtonToolTipText, ButtonImageName, ButtonIdx FROM MuClientUDFToolbarID " & _
                                "Where UserName = '" & oConn.UserID.ToUpper.Replace("'", "''") & "' order by ButtonIdx", False)
      tsUserDefined.Font = Draderex.Utils.Common.FontInfoList(Draderex.Utils.cUtils.MenuFontIndex).RegFontNL

      If dt Is Nothing = False Then
        For Each drRow As DataRow In dt.Rows
          Dim button As New ToolStripButton
          Dim tnt As New Draderex.Utils.TreeNodeTag
          With tnt
            .MenuOption = CType(drRow("ButtonTag"), String).Trim
            .ModDescription = FindMenuOptionModDescription(.MenuOption)
            .ButtonText = CType(drRow("ButtonText"), String).Trim
            .ImageName = CType(drRow("ButtonImageName"), String).Trim

            ' A button without an image name shows its text; a button with an image shows only the
            ' icon, since its Text is never set.
            If .ImageName.Length = 0 Then
              button.Text = CType(drRow("ButtonText"), String).Trim
              button.ImageIndex = -1            'No Icon
            Else
              button.ImageIndex = oResources.Icons(tnt.ImageName).IconIndex
            End If
          End With

          button.Tag = tnt
          ' The tooltip shows the module description looked up from the menu option, not the
          ' stored ButtonToolTipText.
          button.ToolTipText = tnt.ModDescription
          tsUserDefined.Items.Add(button)
        Next
      End If

      ' The toolbar is shown only when at least one button was added; if loading fails, this line
      ' is skipped and the visibility is left unchanged.
      tsUserDefined.Visible = tsUserDefined.Items.Count > 0

    Catch ex As Exception
      ShowError("Error loading User Defined Toolbar", ex)
    Finally
      If dt Is Nothing = False Then
        ' The data table is disposed whether or not the buttons loaded.
        dt.Dispose()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' The Inbox and Deleted grids, and the favorites bar, all use one context-menu instance. Its
  ''' events therefore reach this form whichever bar raised them.
  ''' </summary>
  Private Sub InitializeGrids()
    'Share the same grid between Inbox and Deleted
    Try
      ctxOutBar = New ctxOutLookBar                                 'Shared instance between Inbox & Deleted

      ctxOutBar.AddOutPageFavorites = AddressOf AddOutPageFavorites
      Me.AmsFiles.ContextMenuStrip = CType(ctxOutBar, System.Windows.Forms.ContextMenuStrip)
      Me.AmsFavorites.ContextMenuStrip = CType(ctxOutBar, System.Windows.Forms.ContextMenuStrip)

      ' Grids added later through the context menu get the same delegate wiring as the grids set
      ' up below.
      AddHandler ctxOutBar.GridAdded, AddressOf UpdateFilesGridsDelegates
      AddHandler ctxOutBar.DeletePageFromDatabase, AddressOf DeletePageFromDatabase
      AddHandler ctxOutBar.RenamePageInDatabase, AddressOf RenamePageInDatabase
      AddHandler ctxOutBar.AddPageToDatabase, AddressOf AddPageToDatabase
      For Each f As C1.Win.C1Command.C1OutPage In Me.AmsFiles.Pages
        ' The Inbox and Deleted grids are created only on pages that are still empty, so pages
        ' that already hold controls keep them.
        If f.Controls.Count = 0 Then
          Select Case f.Text.ToUpper
            Case "INBOX"
              grdInbox = New DeliveryGrid()
              f.Controls.Add(grdInbox)
            Case "DELETED"
              grdDeleted = New DeliveryGrid
              f.Controls.Add(grdDeleted)
          End Select
        End If

        If TypeOf f.Controls(0) Is DeliveryGrid Then
          Dim g As DeliveryGrid = CType(f.Controls(0), DeliveryGrid)
          With g
            .Dock = DockStyle.Fill
            .oConn = Me.oConn
            .MenuTreeNodes = tvMenu.Nodes
            ' The page caption doubles as the grid name passed to DefineGrid.
            .DefineGrid(f.Text)             'Page Text is same as Grid name
          End With
          ' Wiring runs after DefineGrid, so each grid is fully defined before it gets the form's
          ' delegates.
          UpdateFilesGridsDelegates(g)
        End If
      Next

      ' Each favorites toolbar is made vertical, stretched to the page, drawn with text only, and
      ' opened to closing, deleting and renaming through its context menu.
      For Each f As C1.Win.C1Command.C1OutPage In Me.AmsFavorites.Pages
        If TypeOf f.Controls(0) Is C1.Win.C1Command.C1ToolBar Then
          Dim t As C1.Win.C1Command.C1ToolBar = CType(f.Controls(0), C1.Win.C1Command.C1ToolBar)
          t.ButtonLookEnforceVert = True
          ' Buttons take the full toolbar width so that the labels line up in a single column.
          t.ButtonWidth = t.Width
          t.CustomizeOptions = C1.Win.C1Command.CustomizeOptionsFlags.CustomizeContextMenu Or _
                               C1.Win.C1Command.CustomizeOptionsFlags.AllowClose Or _
                               C1.Win.C1Command.CustomizeOptionsFlags.AllowDelete Or _
                               C1.Win.C1Command.CustomizeOptionsFlags.AllowRename
          t.Dock = DockStyle.Fill
          t.BackColor = Color.White
          t.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.TextBelow
          t.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text
          t.ButtonAlign = StringAlignment.Near
          t.ButtonLookHorz = C1.Win.C1Command.ButtonLookFlags.Default
          t.ButtonLayoutHorz = C1.Win.C1Command.ButtonLayoutEnum.TextOnRight
          t.Horizontal = False
        End If
      Next

    Catch ex As Exception
      ShowError("An error occurred in InitializeGrids", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Errors here are reported to the user but never stop start-up.
  ''' </summary>
  Private Sub CleanUpErrorLogFiles()
    Try
      Dim dir As New System.IO.DirectoryInfo(appsPath.Directory + "\")
      Dim f As System.IO.FileInfo
      Dim unsentLogsDir As String = appsPath.Directory + "\UnSentLogs"

      If Not System.IO.Directory.Exists(unsentLogsDir) Then
        ' The archive folder is created on demand, so the move below always has a target.
        System.IO.Directory.CreateDirectory(unsentLogsDir)
      End If

      ' Only top-level ZALSAVIO*.log files are moved; subfolders are not searched.
      Dim files As System.IO.FileInfo() = dir.GetFiles("ZALSAVIO*.log")

      For Each f In files
        Try
          Dim destFile As Object = unsentLogsDir + "\" + f.Name

          ' An archived log with the same name is deleted first, so the newer log replaces it.
          If System.IO.File.Exists(destFile) Then
            System.IO.File.Delete(destFile)
          End If

          ' A file that cannot be moved, for example one that is still open, is skipped so the
          ' remaining logs are still moved.
          f.MoveTo(destFile)
        Catch ex As Exception
          'Intentional
        End Try
      Next f

      'Delete any files in the UnsentLogs folder that are over 3 days old
      Dim sentDir As New System.IO.DirectoryInfo(unsentLogsDir)
      ' Every file in the archive folder is checked, not only log files.
      Dim sentFiles As System.IO.FileInfo() = sentDir.GetFiles("*")

      For Each f In sentFiles
        ' The age is measured against the time from cUtils.GetDateTime: a file last written five
        ' days earlier gives 5 > 3 and is deleted, and one written two days earlier is kept.
        If DateDiff(DateInterval.Day, f.LastWriteTime, Draderex.Utils.cUtils.GetDateTime) > 3 Then
          System.IO.File.Delete(f.FullName)
        End If
      Next
    Catch ex As Exception
      'Doesn't really matter if removing files fails
      Draderex.Utils.GarreFenDlg.ShowError("An error occurred in MoveLogFilesToUnsentFolder.", ex)
    Finally

    End Try
  End Sub

End Class

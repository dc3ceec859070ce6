' Shows a text or delimited file in a form that can switch between a rich text view and a grid
' view, and can save, print, e-mail, copy, export and search the contents. OpenFile is the entry
' point. It runs the form setup, stores the path in mFileName and fi, and decides from the
' extension and the comma density of the first line whether grid views are offered. It then loads
' the text through ReadFileToText. ReadFileToGrid fills the grid only when a grid view is first
' chosen, and mGridLoaded stops later view switches from reloading it. Menu, context-menu and
' toolbar handlers all route into a few shared view, save, print and find routines, and the view
' routines set the checked state of every parallel menu item so the menus stay in step.
Option Explicit On 
Option Strict On
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils
Imports Draderex.Utils.cUtils
Imports Draderex.Utils.Common
Imports System.IO
Imports TelvaRen
Imports System.Threading
Imports FenvoZa.Messaging
Imports DevExpress.XtraEditors

Public Class TextViewer

#Region " Member Variables "

    ''' <summary>
    ''' Set to True while a toolbar Send To click is inside its mail send.
    ''' </summary>
    Private mSendingFromToolBarButton As Boolean
    ''' <summary>
    ''' Full path of the opened file, set by OpenFile and read by the grid view routines when they
    ''' call ReadFileToGrid.
    ''' </summary>
    Private mFileName As String
    ''' <summary>
    ''' True when OpenFile judged the file comma separated. ReadFileToGrid then loads it as
    ''' comma-delimited even without a .csv extension.
    ''' </summary>
    Private mGridViewOK As Boolean

#End Region


#Region " Properties "
    ''' <summary>
    ''' Shared by every viewer instance. FindText uses it to prefill the find box when nothing is
    ''' selected in the text view.
    ''' </summary>
    Friend Shared mLastTextToFind As String = ""
    Public Shared FileFilter As String = "Text Files (*.txt;*.csv)|*.txt;*.csv"

    ''' <summary>
    ''' Set once the grid has been filled, so ReadFileToGrid returns at once on every later view
    ''' switch for this form.
    ''' </summary>
    Private mGridLoaded As Boolean

    ''' <summary>
    ''' Line count accumulated by ReadFileToText. It is never reset here, so it grows if the method
    ''' runs again on the same form.
    ''' </summary>
    Private mRowCnt As Integer
    ''' <summary>
    ''' Column estimate from the first line's commas, worked out in ReadFileToText.
    ''' </summary>
    Private mColCnt As Integer

#End Region

#Region " Methods "
    ''' <summary>
    ''' One "please wait" label shared by both viewers. ShowWaitingLabel re-parents it onto
    ''' whichever viewer is loading.
    ''' </summary>
    Private mLbl As New Label

    Public Property FileName As String
        Get
            Return mFileName
        End Get
        Set(Value As String)
            mFileName = Value
        End Set

    End Property

    ''' <summary>
    ''' Select Case True takes the first visible viewer, so the text box wins if both are visible.
    ''' If neither is visible, the whole form's client area is used. The rectangle is in screen
    ''' coordinates.
    ''' </summary>
    Public Overrides Function GetPrintableRectangle() As System.Drawing.Rectangle
        Select Case True
            Case rtbViewer.Visible
                Return rtbViewer.RectangleToScreen(rtbViewer.ClientRectangle)
            Case fgViewer.Visible
                Return fgViewer.RectangleToScreen(fgViewer.ClientRectangle)
        End Select
        Return Me.RectangleToScreen(Me.ClientRectangle)
    End Function
#End Region

#Region " Public Constructors "

    ''' <summary>
    ''' Subscribes to the shared font-index and icon-height events, so menu and toolbar icons are
    ''' rebuilt whenever those global settings change.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'set the default font used in the viewers.
        fgViewer.Font = GridFontList(StdGridFontIndex).RegFont

        GetToolStripImages()
        InitializeContextMenu()
        AddHandler cUtils.OnMenuFontIndexChange, AddressOf MenuFontChanged
        AddHandler cUtils.OnIconHeightChange, AddressOf UpdateToolStripImages
        BuildMenuImages()
    End Sub

#End Region

    ''' <summary>
    ''' Escape closes the form whether it was shown modally or not.
    ''' </summary>
    Private Sub TextViewer_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        'if this is modal, escape would close it out.
        If (e.KeyCode = Keys.Escape) Then Me.Close()

    End Sub

    ''' <summary>
    ''' Wires both viewers to the form's context menu and styles the wait label. OpenFile also calls
    ''' this directly, so everything here must tolerate running more than once.
    ''' </summary>
    Private Sub TextViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            rtbViewer.ContextMenuStrip = ContextMenuStrip
            rtbViewer.TextViewerForm = Me

            fgViewer.ContextMenuStrip = ContextMenuStrip

            With mLbl
                .Text = "Loading File Please Wait..."
                .Width = 300
                .Height = 100
                .BorderStyle = BorderStyle.FixedSingle
                .BackColor = Color.LightGoldenrodYellow
                .Font = New Font(.Font.FontFamily, 12, FontStyle.Bold, GraphicsUnit.Point)
                .TextAlign = ContentAlignment.MiddleCenter
            End With

            'set alternate color from a light blue to something less offensive.
            fgViewer.Styles.Alternate.BackColor = Color.LavenderBlush

            ' The main menu starts hidden. TextViewer_ParentChanged later shows it only when the
            ' form has no MDI parent.
            MainMenuStrip.Visible = False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in lanviLio.TextViewer_Load", ex)
        End Try
    End Sub
#Region " Toolstrip Images "

    Private Sub UpdateToolStripImages()
        GetToolStripImages()
    End Sub

    ''' <summary>
    ''' Toolbar icons use the global icon height and are re-fetched on each icon-height change.
    ''' Layout is suspended so the strip resizes once rather than once per image.
    ''' </summary>
    Private Sub GetToolStripImages()
        Try

            Me.ToolStrip1.SuspendLayout()

            Me.ToolStrip1.ImageScalingSize = New Size(cUtils.IconHeight, cUtils.IconHeight)

            tsbViewDocAs.Image = cUtils.GetIcon("listing_option_drop", 0)
            tsbSendTo.Image = cUtils.GetIcon("email_or_send_to", 0)
            tsbPrint.Image = cUtils.GetIcon("printing", 0)
            tsbSaveAs.Image = cUtils.GetIcon("save", 0)
            tsbFind.Image = cUtils.GetIcon("magnifying_glass", 0)
            tsbFullScreenToggle.Image = cUtils.GetIcon("FullScreenToggleAsSvg", 0)

            Me.ToolStrip1.ResumeLayout()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in lanviLio:GetToolStripImages", ex)
        End Try
    End Sub

#End Region

#Region "Open and Save File Methods"
    ''' <summary>
    ''' Loads the whole file into the text view, then rereads it line by line to fill mColCnt and
    ''' mRowCnt. The file is opened read-only and shared for reading, so other readers are not
    ''' blocked. Errors are reported rather than thrown, and the Finally block always hides the wait
    ''' label and restores the cursor.
    ''' </summary>
    Private Sub ReadFileToText(ByVal FileName As String)
        Dim fsr As FileStream
        Dim sr As StreamReader
        Dim aLine, sAllData As String
        Dim chars As Char()
        Try
            'Create a fs filestream
            fsr = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)

            'Create a stream reader based on the filestream returned above.
            sr = New StreamReader(fsr)

            Me.Cursor = Cursors.WaitCursor
            ShowWaitingLabel(rtbViewer)

            ' The full text is taken first. The stream is then rewound so a second reader can walk
            ' the same bytes line by line for counting.
            sAllData = sr.ReadToEnd
            fsr.Seek(0, SeekOrigin.Begin)

            ' An empty file leaves the text view unchanged. The early exit still passes through
            ' Finally, so the label and cursor are reset.
            If (fsr.Length = 0) Then
                Exit Sub    'There's no data
            End If

            sr = New StreamReader(fsr)

            'If the data is not delimited, then count only the first line.
            'If the data IS delimited, count all of the lines.
            mColCnt = -1
            ' Columns come from the first line only: mColCnt starts at -1 and gains one per comma.
            ' For "a,b,c" the two commas give 1; a line with no commas ends at -1 and is set to 0.
            ' Every ReadLine, including the final one that returns Nothing, adds one to mRowCnt.
            Do
                aLine = sr.ReadLine
                If (mColCnt = -1) Then
                    'Get the number of columns
                    'If last char was a comma, then there was one column less than the number of comma
                    'Else the last field did not have a comma after it, a comma would not preceed a <cr>.
                    chars = aLine.ToCharArray
                    For I As Integer = 0 To chars.Length - 1
                        If CStr(chars(I)) = "," Then
                            mColCnt += 1
                        End If
                    Next

                    If (mColCnt = -1) Then
                        mColCnt = 0
                    End If

                End If

                'Count the rows
                mRowCnt += 1

            Loop While (Not aLine Is Nothing)
            ' Embedded null characters are shown as "@" so they appear as a visible mark in the
            ' text box.
            sAllData = sAllData.Replace(vbNullChar, "@")
            rtbViewer.Text = sAllData

            rtbViewer.BackColor = SystemColors.Window
        Catch ex As System.IO.IOException
            XtraMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "TextViewer Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ReadFileToText.", ex)
        Finally
            HideWaitingLabel()
            If Not (sr Is Nothing) Then sr.Close()
            If Not (fsr Is Nothing) Then fsr.Close()
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Handles the older MenuItem view menu by matching the clicked item's caption text, so
    ''' changing a caption in the designer changes which branch runs. Any caption other than the
    ''' text and plain grid captions falls to the header-grid branch.
    ''' </summary>
    Private Sub ViewersMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim mnu As MenuItem
            For Each mnu In ViewDocAsMenu.MenuItems
                mnu.Checked = False
            Next
            mnu = CType(sender, MenuItem)

            Dim s As String = mnu.Text

            Select Case s

                ' Text view re-enables Find in the menu, the context menu and the toolbar, because
                ' finding works only on the rich text box.
                Case "&Text View"
                    fgViewer.Visible = False
                    rtbViewer.Visible = True
                    mnu.Checked = True
                    tsmiGridView.Checked = False
                    tsmiTextView.Checked = True
                    tsmiGridViewWHeader.Checked = False
                    ctx2ViewAsGridView.Checked = False
                    ctx2ViewAsGridViewHeader.Checked = False
                    ctx2ViewAsTextView.Checked = True
                    tsmiFind.Enabled = True 'This enables finding
                    ContextMenuStrip.Items(cUtils.FindMenuItemOrdinal("&Find...", ContextMenuStrip)).Enabled = True
                    tsbFind.Enabled = True

                Case "&Grid View"
                    ' Loads the grid on first use. Zero fixed rows means the file's first line is
                    ' shown as ordinary data.
                    ReadFileToGrid(mFileName)
                    With fgViewer
                        .Rows.Fixed = 0
                        .Cols.Fixed = 0
                        rtbViewer.Visible = False
                        .Visible = True
                        ' Moves the cursor to the first non-fixed cell only when the grid holds
                        ' more than one row and more than one column.
                        If (.Rows.Count > 1 And .Cols.Count > 1) Then
                            .Col = .Cols.Fixed
                            .Row = .Rows.Fixed
                        End If
                        mnu.Checked = True
                        tsmiGridView.Checked = True
                        tsmiGridViewWHeader.Checked = False
                        tsmiTextView.Checked = False
                        ctx2ViewAsGridView.Checked = True
                        ctx2ViewAsGridViewHeader.Checked = False
                        ctx2ViewAsTextView.Checked = False
                        tsmiFind.Enabled = False 'This prevents finding when in grid view
                        ContextMenuStrip.Items(cUtils.FindMenuItemOrdinal("&Find...", ContextMenuStrip)).Enabled = False
                        tsbFind.Enabled = False

                    End With
                    ActiveControl = fgViewer

                Case Else
                    With fgViewer
                        ' One fixed row turns the file's first line into a column header.
                        .Rows.Fixed = 1
                        .Cols.Fixed = 0
                        rtbViewer.Visible = False
                        .Visible = True
                        If (.Rows.Count > 1 And .Cols.Count > 1) Then
                            .Col = .Cols.Fixed
                            .Row = .Rows.Fixed
                        End If
                        mnu.Checked = True
                        tsmiGridView.Checked = False
                        tsmiGridViewWHeader.Checked = True
                        tsmiTextView.Checked = False
                        ctx2ViewAsGridView.Checked = False
                        ctx2ViewAsGridViewHeader.Checked = True
                        ctx2ViewAsTextView.Checked = False
                        tsmiFind.Enabled = False 'disable for grids
                        ContextMenuStrip.Items(cUtils.FindMenuItemOrdinal("&Find...", ContextMenuStrip)).Enabled = False 'disable for grids
                        tsbFind.Enabled = False
                    End With
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ViewersMenuItemClick.", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Fills the grid from the file at most once per form because of mGridLoaded. Clearing the row
    ''' and column counts first drops anything left from the designer.
    ''' </summary>
    Private Sub ReadFileToGrid(ByVal FileName As String)

        Try
            If (mGridLoaded = True) Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            ShowWaitingLabel(fgViewer)
            ActiveControl = fgViewer
            With fgViewer

                .Rows.Count = 0
                .Cols.Count = 0

                ' The format follows the extension, or comma-separated when OpenFile found the file
                ' to be comma separated, and anything else is loaded as tab-delimited.
                If FileName.EndsWith("xls", StringComparison.CurrentCultureIgnoreCase) Then
                    .LoadGrid(FileName, FileFormatEnum.Excel)
                ElseIf FileName.EndsWith("csv", StringComparison.CurrentCultureIgnoreCase) OrElse mGridViewOK Then
                    .LoadGrid(FileName, FileFormatEnum.TextComma)
                Else
                    .LoadGrid(FileName, FileFormatEnum.TextTab)
                End If

                ' Left-aligns every column and then sizes each column to its content across all
                ' rows and columns.
                For Each c As Column In .Cols
                    c.TextAlign = TextAlignEnum.LeftCenter
                Next

                .AutoSizeCols(0, 0, fgViewer.Rows.Count - 1, fgViewer.Cols.Count - 1, 5, AutoSizeFlags.IgnoreHidden)
                .Focus()
            End With
            ' Only set after a load without an exception, so a failed load is tried again on the
            ' next grid view request.
            mGridLoaded = True

        Catch ex As IO.IOException
            XtraMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "TextViewer Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in lanviLio.ReadFileToGrid.", ex)
        Finally
            Me.Cursor = Cursors.Default
            HideWaitingLabel()
        End Try

    End Sub

    ''' <summary>
    ''' FileInfo for the opened file. Save, print and send all read it, so they depend on OpenFile
    ''' having run first.
    ''' </summary>
    Private fi As FileInfo

    ''' <summary>
    ''' Entry point for showing a file. Order matters: setup runs first, the view handlers are
    ''' attached, text view is made the default, and then the file is checked and loaded. The grid
    ''' is never loaded here.
    ''' </summary>
    Public Overrides Sub OpenFile(ByVal strFileName As String)
        Me.Cursor = Cursors.WaitCursor
        Try

            ' Runs the Load setup directly so the viewers and label are ready even if the Load
            ' event has not fired yet.
            TextViewer_Load(Me, New EventArgs)

            If strFileName Is Nothing Then Exit Sub
            mFileName = strFileName
            ' These handlers are added on every call, so calling OpenFile twice on one form
            ' attaches them twice.
            AddHandler miTextViewer.Click, AddressOf ViewersMenuItemClick
            AddHandler miGridViewer.Click, AddressOf ViewersMenuItemClick
            AddHandler miGridViewerHeader.Click, AddressOf ViewersMenuItemClick
            miGridViewer.Checked = False
            fgViewer.Visible = False
            tsmiGridView.Checked = False
            miTextViewer.Checked = True
            rtbViewer.Visible = True
            tsmiTextView.Checked = True
            ctx2ViewAsTextView.Checked = True
            ctx2ViewAsGridView.Checked = False
            If (strFileName Is Nothing) Then
                XtraMessageBox.Show("Missing a file name for the TextViewer. A file name must be supplied, the TextViewer is closing.", "Missing File!",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                'use me.close instead of unload me (unload is deprecated and me.close does much more).
                Me.Close()
                Exit Sub
            End If

            ShowForm(Nothing)

            If Not (IO.File.Exists(strFileName)) Then
                XtraMessageBox.Show("The file '" & strFileName & "' could not be found!", "File Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Exit Sub
            End If

            fi = New FileInfo(strFileName)
            If Not (fi.Exists) Then Exit Sub

            Me.Text = Me.Text & " - " & fi.Name

            ' Or evaluates both sides, so the first line is always scanned, even for a .csv.
            ' Either test enables grid viewing and marks the file as comma-delimited for
            ' ReadFileToGrid.
            If fi.Extension.ToLower = ".csv" Or CommaSeparatedFile(strFileName) Then
                mGridViewOK = True
                ReadFileToText(strFileName)


                miGridViewer.Enabled = True
                miGridViewerHeader.Enabled = False
                ctx2ViewAsGridView.Enabled = True
                ctx2ViewAsGridViewHeader.Enabled = True
            Else
                ReadFileToText(strFileName)
                miGridViewer.Enabled = False
                miGridViewerHeader.Enabled = False
                ctx2ViewAsGridView.Enabled = False
                ctx2ViewAsGridViewHeader.Enabled = False
                tsmiGridView.Enabled = False
                tsmiGridViewWHeader.Enabled = False
            End If

            ' With no text loaded, the third and fourth toolbar items are disabled by position.
            ' Reordering the toolbar changes which buttons this affects.
            If (rtbViewer.Text.Length = 0) Then
                'This is a new form. If a user clicked on 'preview' when printing, this would allow
                'the print preview to call this form to be created for printing.
                If (ToolStrip1.Items.Count > 2) Then
                    If Me.ToolStrip1.Items.Item(2) IsNot Nothing Then Me.ToolStrip1.Items.Item(2).Enabled = False
                    If Me.ToolStrip1.Items.Item(3) IsNot Nothing Then Me.ToolStrip1.Items.Item(3).Enabled = False
                End If
            End If

            If (rtbViewer IsNot Nothing) Then
                If (rtbViewer.CanFocus) Then
                    Me.ActiveControl = rtbViewer
                    rtbViewer.Focus()
                End If
            End If


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TxtViewer:OpenFile.", ex)

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Parents the shared label onto the given viewer and centres it using the form's size, not the
    ''' viewer's. Adding it to a new parent removes it from the old one. DoEvents lets the label
    ''' paint before the caller starts its blocking load.
    ''' </summary>
    Private Sub ShowWaitingLabel(ControlToShowOver As Control)
        Try
            If Not (ControlToShowOver.Contains(mLbl)) Then
                ControlToShowOver.Controls.Add(mLbl)
            End If
            With mLbl
                .Left = CInt((Me.Width - .Width) / 2)
                .Top = CInt((Me.Height - .Height) / 2)
                .BringToFront()
                .Show()
            End With

            Application.DoEvents()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ShowWaitingLabel.", ex)
        Finally
        End Try

    End Sub

    Private Sub HideWaitingLabel()
        Try
            mLbl.Hide()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in HideWaitingLabel.", ex)
        Finally
        End Try
    End Sub

    'This function views the first line of a standard text file and if more than 5% of its
    'characters are commas, we can assume the file is a comma separated file
    Private Function CommaSeparatedFile(ByVal fileName As String) As Boolean
        ' Scans only the first line. On any exception the function ends with no Return, so it
        ' yields False, the default for Boolean.
        Dim aChar As Char

        Try
            Dim fi As New FileInfo(fileName)
            Dim firstLine As String = Nothing
            Dim cnt As Integer

            'First open the file and get the first line for the purpose of 
            'deciding if it is comma delimited
            If (fi Is Nothing) = False Then
                ' A zero-length file is never comma separated. Otherwise the first line is read
                ' and its commas are counted.
                If (fi.Length > 0) Then
                    ' Open the stream and read it to a local variable
                    Dim sr As StreamReader = fi.OpenText
                    firstLine = sr.ReadLine
                    For Each aChar In firstLine
                        If CStr(aChar) = "," Then
                            cnt += 1
                        End If
                    Next
                    sr.Close()
                Else
                    Return False
                End If
            End If

            ' The comma count is divided by the line length. "a,b,c" gives 2/5 = 0.4, which is
            ' True. A 100-character line with 5 commas gives exactly 0.05, which is not above the
            ' limit, so it is False. An empty first line gives 0/0, which is NaN, and that also
            ' compares as False.
            If (CSng(cnt / firstLine.Length)) > 0.05 Then
                Return True
            Else
                Return False
            End If

        Catch ex As IO.IOException
            XtraMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "TextViewer Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CommaSeparatedFile.", ex)
        Finally
        End Try
    End Function
#End Region


#Region "Mail Methods"
    ''' <summary>
    ''' The mail library invokes this callback. If the calling thread has a synchronization context,
    ''' the completion handler is posted to it; otherwise it runs inline on that thread.
    ''' </summary>
    Private Sub SendMailComplete_Callback(ByVal lastEmailSent As Email)
        Dim uiContext As SynchronizationContext = SynchronizationContext.Current
        If uiContext IsNot Nothing Then
            uiContext.Post(Sub() SendMailComplete(lastEmailSent), Nothing)
        Else
            SendMailComplete(lastEmailSent)
        End If
    End Sub

    ''' <summary>
    ''' Only a successful send is logged. Any other status is ignored here.
    ''' </summary>
    Private Sub SendMailComplete(ByVal lastEmailSent As Email)

        Dim strProcedure As String = "(Email) - LanviLio TextViewer.SendMailComplete()"
        Dim ItWorked As Boolean = lastEmailSent.SendStatus = EmailSendStatus.SendSuccessful
        If (ItWorked) Then
            GarreFenDlg.LogMessage(strProcedure & " : Send Successful.")
        End If
    End Sub


#End Region

#Region " Methods "

    Private Sub miFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiClose.Click
        Me.Close()
    End Sub

    Private Sub miFileSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSaveAs.Click
        SaveTheFile()
    End Sub

    ''' <summary>
    ''' Offers a save dialog and keeps reopening it until a save succeeds, a save attempt fails, or
    ''' the user cancels. Excel formats appear in the filter list only while the grid is showing.
    ''' The old .xls format is offered only when the grid fits within 65536 rows and 256 columns,
    ''' the limits also enforced below.
    ''' </summary>
    Private Sub SaveTheFile()

        Try
            Dim dlg As New SaveFileDialog
            Dim filt As String = "txt files (*.txt)|*.txt|csv files (*.csv)|*.csv|All files (*.*)|*.*"

            If (fgViewer.Visible) Then
                If (fgViewer.Rows.Count <= 65536 AndAlso fgViewer.Cols.Count <= 256) Then
                    filt &= "|Excel workbook (old format - xls)|*.xls|Excel workbook (new format - xlsx)|*.xlsx"
                Else
                    filt &= "|Excel workbook (new format - xlsx)|*.xlsx"
                End If
            End If


            ' Defaults the name to the source file's name in the user's documents folder.
            ' FilterIndex is 1-based, so 2 preselects the csv entry for .csv sources.
            dlg.FileName = fi.Name
            dlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            dlg.Filter = filt
            If (fi.Extension.ToLower = ".csv") Then
                dlg.FilterIndex = 2
            Else
                dlg.FilterIndex = 1
            End If
            dlg.RestoreDirectory = True

            'Cant save to C:\DRADEREX. TX Users run their DRADEREX DBs here. An inadvdertant save could blow out the DB. 
            'Initiate a loop to deny later attempts to save to DRADEREX folder
            'Loop until a successful save or if the user clicks cancel for SaveFileDialog
            While dlg.ShowDialog() = DialogResult.OK
                ' Each test below compares Bool1 (True) with a condition, so each branch runs
                ' exactly when its condition holds. Every refusal shows a message and falls
                ' through to reopen the dialog.
                Dim Bool1 As Boolean = True
                ' This is a prefix test on the upper-cased path, so any path beginning with
                ' C:\DRADEREX is refused, including a folder such as C:\DRADEREX2.
                If (Bool1 = dlg.FileName.ToUpper.StartsWith("C:\DRADEREX")) Then
                    XtraMessageBox.Show("The file cannot be saved to the DRADEREX folder. Choose a different location for the file.", "DRADEREX Forbidden", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf (Bool1 = (dlg.FileName.ToUpper = fi.FullName.ToUpper)) Then
                    XtraMessageBox.Show("You cannot overwrite the original file. You must save it with a different name.", "Cannot Overwrite File", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf (Bool1 = (dlg.FileName.ToUpper.EndsWith(".XLS") AndAlso (fgViewer.Rows.Count > 65536 OrElse fgViewer.Cols.Count > 256))) Then
                    XtraMessageBox.Show("The data can not be saved in a .XLS file because it contains too many rows or columns for .XLS. Please save as .XLSX instead.", "Can't save as XLS; use XLSX.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    'execute only if file with same name on client filesystem exists
                    If (File.Exists(dlg.FileName)) Then
                        Try
                            File.Delete(dlg.FileName)
                        Catch xx As Exception
                            XtraMessageBox.Show("A file with that name already exists but can not be deleted. The specific error is: " & xx.Message, "File in use?", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If

                    'execute only if file was deleted from client filesystem
                    If (Not (File.Exists(dlg.FileName))) Then
                        Try
                            Me.Cursor = Cursors.WaitCursor


                            ' Excel output is written from the grid's visible cells only when the
                            ' grid is showing and an .xls or .xlsx name was chosen. In every other
                            ' case the source file is copied byte for byte, whatever extension was
                            ' picked.
                            If ((fgViewer.Visible) AndAlso ((dlg.FileName.ToLower.EndsWith(".xls")) OrElse (dlg.FileName.ToLower.EndsWith(".xlsx")))) Then
                                'user picked excel option, is grid viewer, is excel format
                                fgViewer.SaveExcel(dlg.FileName, FileFlags.VisibleOnly)
                            Else
                                File.Copy(fi.FullName, dlg.FileName, True)
                            End If

                            Exit While

                        Catch ex As Exception
                            ' A save error is logged to the server and also shown to the user. The
                            ' loop then ends, so the dialog does not reopen after a failed write.
                            GarreFenDlg.ErrorToServerOnly("An error occurred in TextViewer:SaveTheFile. File name is " & dlg.FileName & ". " & ex.ToString)
                            XtraMessageBox.Show("An error occurred while trying to save the file. The specific error is: " & ex.Message, "File save failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit While
                        Finally
                            Me.Cursor = Cursors.Default
                        End Try
                    End If

                End If
            End While

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Textviewer:SaveTheFile.", ex)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Chooses the print path by extension: .PCL files are sent as raw bytes to a printer the user
    ''' picks, and all other files go through the shared print dialog routine. A missing file only
    ''' produces a message.
    ''' </summary>
    Public Overrides Sub PrintFile()
        Try
            If (fi.Exists) Then
                If (fi.Name.ToUpper.EndsWith(".PCL")) Then
                    'This is a PCL file, spool it out to the desired printer.
                    Try
                        Dim ph As New PrinterChooser
                        ph.StartPosition = FormStartPosition.CenterParent
                        If (ph.ShowDialog(cUtils.MdiMainForm) = Windows.Forms.DialogResult.OK) Then
                            If (Not ph.PrinterName Is Nothing) Then
                                Dim printerName As String = ph.PrinterName

                                ' The whole file is read into memory and written as one page of
                                ' one document. The Finally block closes the stream and disposes
                                ' the printer object even if a write fails.
                                Dim pcl As New Win32Printer
                                With pcl
                                    .Open(printerName)
                                    Dim fs As FileStream = Nothing
                                    Try
                                    .StartDoc(fi.Name)
                                    .StartPage()
                                    fs = New FileStream(fi.FullName, FileMode.Open, FileAccess.Read)
                                    Dim b(CInt(fs.Length)) As Byte
                                    fs.Read(b, 0, CInt(fs.Length))
                                    .Write(b, CInt(fs.Length))
                                    Finally
                                        If fs IsNot Nothing Then fs.Close()
                                        .Dispose()
                                    End Try
                                End With
                            End If
                        End If

                    Catch ex As Exception
                        ' Printer errors are rewrapped with the file path and caught by the outer
                        ' handler, which shows them.
                        Throw New Exception("An exception occurred printing the PCL document '" & fi.FullName & "'.", ex)
                    End Try
                Else
                    Dim pd As New PrintingDocs
                    pd.PrintDocumentWithDialog(fi.FullName, 10)
                End If
            Else
                XtraMessageBox.Show("File could not be found to print.", "Missing File!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in PrintFile.", ex)

        Finally
        End Try
    End Sub

    Private Sub miFilePrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiPrint.Click
        PrintFile()
    End Sub

    ''' <summary>
    ''' The mail is created before the busy check. A False result from the synchronous send, while
    ''' the manager is not in its runaway state, means the mail client is busy, so the user is told
    ''' to retry.
    ''' </summary>
    Private Sub miFileSendTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSendTo.Click

        GarreFenDlg.LogMessage("Send Email - TextViewer.miFileSendTo_Click")
        If fi Is Nothing Then Exit Sub
        Dim objEmail As Email = MailSendManager.CreateMail(fi.FullName)
        If (MailSendManager.RunawayState = True) Then
            MailSendManager.ShowRunawayMessage("TextViewer.miFileSendTo_Click()")

        Else
            Dim ItWorked As Boolean = MailSendManager.SendMail(objEmail, AddressOf SendMailComplete_Callback, MailSendType.Synchronous)
            If Not (ItWorked) AndAlso Not (MailSendManager.RunawayState) Then
                ShowBusyMailClientMessage()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Switches to the text view and resets the checked and enabled states on all four parallel
    ''' menu sets so they agree, then gives the text box focus so keyboard find works straight away.
    ''' </summary>
    Private Sub miViewViewAsText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiTextView.Click

        Try
            fgViewer.Visible = False
            rtbViewer.Visible = True
            tsmiTextView.Checked = True
            tsmiGridView.Checked = False
            tsmiGridViewWHeader.Checked = False
            TextViewToolStripMenuItem.Checked = True
            GridViewToolStripMenuItem.Checked = False
            GridViewWithHeaderToolStripMenuItem.Checked = False
            miTextViewer.Checked = True
            miGridViewer.Checked = False
            miGridViewerHeader.Checked = False
            ctx2ViewAsGridView.Checked = False
            ctx2ViewAsTextView.Checked = True
            ctx2ViewAsGridViewHeader.Checked = False
            tsmiFind.Enabled = True 'This enables finding
            ContextMenuStrip.Items(cUtils.FindMenuItemOrdinal("&Find...", ContextMenuStrip)).Enabled = True
            tsbFind.Enabled = True

            ActiveControl = rtbViewer
            rtbViewer.Focus()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in miViewViewAsText_Click.", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Loads the grid on first use and then shows it with no fixed rows, so the first line is
    ''' treated as data. Find is disabled because it searches only the text box.
    ''' </summary>
    Private Sub miViewViewAsGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiGridView.Click
        Try
            ReadFileToGrid(mFileName)
            rtbViewer.Visible = False
            fgViewer.Visible = True
            tsmiTextView.Checked = False
            tsmiGridView.Checked = True
            tsmiGridViewWHeader.Checked = False
            TextViewToolStripMenuItem.Checked = False
            GridViewToolStripMenuItem.Checked = True
            GridViewWithHeaderToolStripMenuItem.Checked = False
            miTextViewer.Checked = False
            miGridViewer.Checked = True
            miGridViewerHeader.Checked = False
            ctx2ViewAsGridView.Checked = True
            ctx2ViewAsTextView.Checked = False
            ctx2ViewAsGridViewHeader.Checked = False
            tsmiFind.Enabled = False  'This disables find when in grid view
            ContextMenuStrip.Items(cUtils.FindMenuItemOrdinal("&Find...", ContextMenuStrip)).Enabled = False
            tsbFind.Enabled = False

            fgViewer.Rows.Fixed = 0
            fgViewer.Cols.Fixed = 0

            ActiveControl = fgViewer
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in miViewViewAsGrid_Click.", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Same as the plain grid view but with one fixed row as a header. The selection moves to the
    ''' first data cell only when at least one data row and one column exist beyond the fixed ones.
    ''' </summary>
    Private Sub miViewViewAsGridHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiGridViewWHeader.Click
        Try
            ReadFileToGrid(mFileName)
            ActiveControl = fgViewer
            fgViewer.Rows.Fixed = 1
            fgViewer.Cols.Fixed = 0
            rtbViewer.Visible = False
            fgViewer.Visible = True
            tsmiTextView.Checked = False
            tsmiGridView.Checked = False
            tsmiGridViewWHeader.Checked = True
            TextViewToolStripMenuItem.Checked = False
            GridViewToolStripMenuItem.Checked = False
            GridViewWithHeaderToolStripMenuItem.Checked = True
            miTextViewer.Checked = False
            miGridViewer.Checked = False
            miGridViewerHeader.Checked = True
            ctx2ViewAsGridView.Checked = False
            ctx2ViewAsTextView.Checked = False
            ctx2ViewAsGridViewHeader.Checked = True
            tsmiFind.Enabled = False   'This disables find when in grid view
            ContextMenuStrip.Items(cUtils.FindMenuItemOrdinal("&Find...", ContextMenuStrip)).Enabled = False
            tsbFind.Enabled = False
            If (fgViewer.Rows.Count > fgViewer.Rows.Fixed AndAlso fgViewer.Cols.Count > fgViewer.Cols.Fixed) Then
                fgViewer.Select(fgViewer.Rows.Fixed, fgViewer.Cols.Fixed, True)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in miViewViewAsGridHeader_Click.", ex)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' The context-menu handlers below delegate to the main menu handlers, so each action has a
    ''' single implementation.
    ''' </summary>
    Private Sub ctx2SaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctx2SaveAs.Click
        Me.miFileSaveAs_Click(sender, e)
    End Sub

    Private Sub ctx2Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctx2Print.Click
        Me.miFilePrint_Click(sender, e)
    End Sub

    Private Sub ctx2SendTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctx2SendTo.Click
        Me.miFileSendTo_Click(sender, e)
    End Sub

    Private Sub ctx2ViewAsTextView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctx2ViewAsTextView.Click
        miViewViewAsText_Click(sender, e)
    End Sub

    Private Sub ctx2ViewAsGridView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctx2ViewAsGridView.Click
        miViewViewAsGrid_Click(sender, e)
    End Sub

    Private Sub ctx2viewgridheader_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctx2ViewAsGridViewHeader.Click
        miViewViewAsGridHeader_Click(sender, e)
    End Sub


    Private Sub mnuFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiFind.Click, ctx2Find.Click
        FindText()
    End Sub

    ''' <summary>
    ''' Opens a non-modal, topmost find window bound to the text box. It is seeded with the current
    ''' selection, or else with the last search text shared by every viewer. Each call creates a new
    ''' window.
    ''' </summary>
    Private Sub FindText()
        Try
            Dim f As New Find
            f.TextViewerToSearch = rtbViewer
            If (rtbViewer.SelectedText.Length > 0) Then
                f.txtFind.Text = rtbViewer.SelectedText
            ElseIf (mLastTextToFind.Length > 0) Then
                f.txtFind.Text = mLastTextToFind
            End If


            f.StartPosition = FormStartPosition.CenterScreen
            f.TopMost = True

            f.Show()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindText.", ex)
        End Try
    End Sub

    Private Sub rtbViewer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbViewer.KeyUp
        'Adding a ctrl-F function to the app, to allow the user to find stuff!
        If (e.KeyCode = Keys.F And e.Control = True) Then
            FindText()
        End If
    End Sub


    ''' <summary>
    ''' Select All acts on whichever viewer has focus. A grid with no rows or no columns is left
    ''' untouched, so a range select is never attempted on it.
    ''' </summary>
    Private Sub mnuSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctx2SelectAll.Click
        Try
            Select Case True
                Case TypeOf ActiveControl Is RichTextBox
                    Dim rtb As RichTextBox = CType(ActiveControl, RichTextBox)
                    rtb.SelectAll()
                Case TypeOf ActiveControl Is C1FlexGrid
                    Dim grid As C1FlexGrid = CType(ActiveControl, C1FlexGrid)
                    If (grid.Rows.Count > 0 And grid.Cols.Count > 0) Then
                        grid.Select(0, 0, grid.Rows.Count - 1, grid.Cols.Count - 1, True)
                    End If
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mnuSelectAll_Click.", ex)

        Finally
        End Try
    End Sub

#Region "Menu Formatting"

    Private Sub MenuFontChanged()
        BuildMenuImages()
    End Sub


    ''' <summary>
    ''' Merging moves the designer's right-click items into the form's context menu, which both
    ''' viewers share. The Opening handler then adjusts the dynamic items each time the menu opens.
    ''' </summary>
    Private Sub InitializeContextMenu()
        Try
            'merge toolstrip with contextmenu
            ToolStripManager.Merge(DocRightClickMenu, ContextMenuStrip)

            'hook event to set property of dynamic toolstrip items
            AddHandler ContextMenuStrip.Opening, AddressOf ctxMenuStrip_Opening

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TextViewer:InitializeContextMenu.", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Context and main menu icons are sized to the menu font height, so they scale with each font
    ''' change. The main menu reuses the same context-menu images instead of fetching them again.
    ''' </summary>
    Private Sub BuildMenuImages()
        Try
            Dim sz As Integer = CInt(ContextMenuStrip.Font.GetHeight())
            ContextMenuStrip.ImageScalingSize = New Size(sz, sz)

            ctx2Print.Image = cUtils.GetIcon("printing", sz)
            ctx2SendTo.Image = cUtils.GetIcon("email_or_send_to", sz)
            ctx2ViewAs.Image = cUtils.GetIcon("listing_option_drop", sz)
            ctx2Find.Image = cUtils.GetIcon("magnifying_glass", sz)
            ctx2CopyToClipboard.Image = cUtils.GetIcon("copy_to_clipboard", sz)

            FormMenu.Font = FontInfoList(MenuFontIndex).RegFontNL

            tsmiSaveAs.Image = cUtils.GetIcon("save", sz)
            tsmiPrint.Image = ctx2Print.Image
            tsmiSendTo.Image = ctx2SendTo.Image
            tsmiFind.Image = ctx2Find.Image


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TextViewer:BuildMenuImages.", ex)

        End Try
    End Sub


    ''' <summary>
    ''' Export to Excel is shown only while the grid is visible. The menu font is refreshed on every
    ''' open, and any error here is ignored so the menu still opens.
    ''' </summary>
    Private Sub ctxMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ctx2ExportToExcel.Visible = fgViewer.Visible
            DocRightClickMenu.Font = FontInfoList(MenuFontIndex).RegFontNL
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "ViewMenu for Full Screen Toggle and Snap"

    Private Sub mnuViewFullScreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiFullScreen.Click
        ToggleFullScreenMode()
    End Sub

    Private Sub mnuViewSnap_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSnap.Click
        MyBase.ChangeSnapState()
    End Sub

#End Region

    ''' <summary>
    ''' The form's own main menu is shown only when the form has no MDI parent. The Disposing check
    ''' avoids touching the menu while the form is being torn down.
    ''' </summary>
    Private Sub TextViewer_ParentChanged(sender As Object, e As EventArgs) Handles Me.ParentChanged
        If Not (Me.Disposing) Then Me.MainMenuStrip.Visible = Me.MdiParent Is Nothing
    End Sub

    Private Sub TextViewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TextViewToolStripMenuItem.Click
        miViewViewAsText_Click(Me, e)
    End Sub

    Private Sub GridViewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GridViewToolStripMenuItem.Click
        miViewViewAsGrid_Click(Me, e)
    End Sub

    Private Sub GridViewWithHeaderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GridViewWithHeaderToolStripMenuItem.Click
        miViewViewAsGridHeader_Click(Me, e)
    End Sub

    ''' <summary>
    ''' Dispatches toolbar clicks by item Name, so renaming a button in the designer silently stops
    ''' its action. Send To repeats the menu's send logic here instead of calling the menu handler.
    ''' </summary>
    Private Sub ToolStrip1_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked

        Dim clickedItemName As String = e.ClickedItem.Name

        If (clickedItemName = "tsbSendTo") Then
            mSendingFromToolBarButton = True
            GarreFenDlg.LogMessage("Send Email - TextViewer.ToolStrip1_ItemClicked")
            Dim objEmail As Email = MailSendManager.CreateMail(fi.FullName)

            If (MailSendManager.RunawayState = True) Then
                MailSendManager.ShowRunawayMessage("TextViewer.ToolStrip1_ItemClicked()")
                Exit Sub
            End If
            Dim sendIsOngoing As Boolean = MailSendManager.SendMail(objEmail, AddressOf SendMailComplete_Callback, MailSendType.Synchronous)
            If Not (sendIsOngoing) AndAlso Not (MailSendManager.RunawayState) Then
                ShowBusyMailClientMessage()
            End If
            mSendingFromToolBarButton = False
        Else
            Select Case clickedItemName
                Case "tsbPrint"
                    PrintFile()
                Case "tsbSaveAs"
                    SaveTheFile()
                Case "tsbFind"
                    FindText()
                Case "tsbFullScreenToggle"
                    ToggleFullScreenMode()
            End Select
        End If
    End Sub

    Private Sub ShowBusyMailClientMessage()
        XtraMessageBox.Show(Me, MailSendManager.MAPIInfo.DefaultMailClient & " is busy servicing another Mail Send Request. Please try to send your mail again later.", "Send Main", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' In grid view the grid's current selection is copied as text and a Nothing result is skipped.
    ''' In text view the whole text is copied, not just the selection.
    ''' </summary>
    Private Sub CopyToClipboardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OptionsCopyToClipboardToolStripMenuItem.Click, ctx2CopyToClipboard.Click
        Try
            If (fgViewer.Visible) Then
                Dim strClipboard As String = fgViewer.Clip
                If Not (strClipboard Is Nothing) Then
                    Clipboard.SetDataObject(strClipboard)
                End If
            ElseIf (rtbViewer.Visible) Then
                Clipboard.SetDataObject(rtbViewer.Text)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CopyToClipboaToolStripMenuItem_Click.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Exports with fixed cells included, so a header row is kept, unlike Save As, which writes
    ''' only the visible cells. The .xls limits match those in SaveTheFile. An undeletable existing
    ''' target cancels the export instead of reopening the dialog.
    ''' </summary>
    Private Sub ExportToExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OptionsExportToExcelToolStripMenuItem.Click, ctx2ExportToExcel.Click
        Try
            Dim dlg As New SaveFileDialog
            If (fgViewer.Rows.Count <= 65536 AndAlso fgViewer.Cols.Count <= 256) Then
                dlg.Filter = "Excel workbook (old format - xls)|*.xls|Excel workbook (new format - xlsx)|*.xlsx"
            Else
                dlg.Filter = "Excel workbook (new format - xlsx)|*.xlsx"

            End If
            If (dlg.ShowDialog = DialogResult.OK) Then
                If (dlg.FileName.ToUpper.EndsWith(".XLS") AndAlso (fgViewer.Rows.Count > 65536 OrElse fgViewer.Cols.Count > 256)) Then
                    XtraMessageBox.Show("The data can not be saved in a .XLS file because it contains too many rows or columns for .XLS. Please save as .XLSX instead.", "Can't save as XLS; use XLSX.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If (File.Exists(dlg.FileName)) Then
                    Try
                        File.Delete(dlg.FileName)
                    Catch x As Exception
                        XtraMessageBox.Show(x.Message, "File in use?", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                End If
                Try
                    If (fgViewer.Visible) Then
                        fgViewer.SaveExcel(dlg.FileName, FileFlags.IncludeFixedCells)
                    ElseIf (rtbViewer.Visible) Then
                        rtbViewer.SaveFile(dlg.FileName, RichTextBoxStreamType.PlainText)
                    End If

                Catch ex As Exception
                    XtraMessageBox.Show(ex.Message, "File Save Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally

                End Try
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ExportToExcelToolStripMenuItem_Click.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Before the Options menu opens, Find is enabled only in text view and export only in grid
    ''' view. Copy is always enabled.
    ''' </summary>
    Private Sub tsmiOptions_DropDownOpening(sender As Object, e As EventArgs) Handles tsmiOptions.DropDownOpening
        Try
            tsmiFind.Enabled = rtbViewer.Visible
            OptionsCopyToClipboardToolStripMenuItem.Enabled = True
            OptionsExportToExcelToolStripMenuItem.Enabled = fgViewer.Visible
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Class

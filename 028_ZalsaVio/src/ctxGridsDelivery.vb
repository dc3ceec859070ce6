' Supplies the right-click menu for delivery file grids. It enables, disables or hides each entry
' based on the current row's file name, done switch, delivery type, client sent flag and row
' style, and on which grid opened the menu. The menu does almost no file work itself: the host
' assigns callback delegates through the public properties, and the click handlers pass the grid,
' and for printing a printer name, to those delegates. The Opening handler must run before any
' click, because it records the source control and the normalized selection that the click, print
' and open paths read. Items are addressed by position through the ctxMi enum, so the
' constructor's item order and that enum must stay aligned.
Imports Draderex.Utils
Imports C1.Win.C1FlexGrid
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors

''' <summary>
''' Because it inherits ContextMenuStrip, one instance can serve several grids, with SourceControl
''' telling the handlers which grid opened it. The handlers assign that control to DeliveryGrid
''' variables, so any control using this menu must be a DeliveryGrid.
''' </summary>
Public Class ctxGridsDelivery
    Inherits ContextMenuStrip

    ''' <summary>
    ''' Control that opened the menu, captured in the Opening handler; Printers_Click reads this
    ''' stored value rather than SourceControl.
    ''' </summary>
    Private mSourceControl As Control

    ''' <summary>
    ''' Set to True by the Opening handler only when the menu opens on a data row; it is exposed
    ''' through PoppedUp so other code can read or change it.
    ''' </summary>
    Private mPoppedUp As Boolean
    ''' <summary>
    ''' Callbacks assigned by the host through the properties below. Every one except the help
    ''' callback is invoked without a Nothing check. Each must therefore be set before its menu item
    ''' is used; otherwise Invoke raises and the handler's catch shows the error.
    ''' </summary>
    Private mRunJob As RunJobDelegate
    Private mReOpenFile As ReOpenFilesDelegate
    Private mResendFaxDelegate As ResendFaxDelegate
    Private mSendMailDelegate As SendMailDelegate
    Private mResendMailDelegate As ResendMailDelegate
    Private mCopyMoveDelteFile As CopyMoveDeleteFileDelegate
    Private mFindInMenuTree As FindInMenuTreeDelegate
    Private mIsInMenuTree As IsInMenuTreeDelegate
    Private mShowProperties As ShowPropertiesDelegate
    Private mRequestFileFromServer As RequestFileFromServerDelegate
    Private mShowHelp As ShowHelpDelegate
    Private mDeleteAllLocalFiles As DeleteAllLocalFilesDelegate

    ''' <summary>
    ''' Replaced from SourceControl on every menu click and from mSourceControl on every printer
    ''' click, so a value set through DelGrid does not carry into those handlers.
    ''' </summary>
    Private mDelGrid As DeliveryGrid
    ''' <summary>
    ''' Normalized copy of the grid selection taken when the menu opened, so r1 &lt;= r2. The click
    ''' handlers test IsValid on it, and FindInMenuTree reads its r1 row.
    ''' </summary>
    Private mGridSelection As CellRange

    ''' <summary>
    ''' One callback serves several file actions. PrinterName is a printer's display text for Print
    ''' and Nothing for the other calls made here.
    ''' </summary>
    Public Delegate Sub CopyMoveDeleteFileDelegate(grd As DeliveryGrid, FileFunction As FileFunction, PrinterName As String)
    ''' <summary>
    ''' This class passes only Copy, Move, Delete, Export and Print to the file callback; mail and
    ''' fax actions go through their own delegates.
    ''' </summary>
    Public Enum FileFunction
        Copy
        Move
        Delete
        Export
        SendMail
        ReSendMail
        ReSendFaxes
        Print
    End Enum

    Public Delegate Sub FindInMenuTreeDelegate(menuOption As String)
    ''' <summary>
    ''' Called once per selected, authorized, present, non-PCL row by OpenFile, with the row's file
    ''' name and the text of its SeqNo cell.
    ''' </summary>
    Public Delegate Sub ReOpenFilesDelegate(FileName As String, SeqNo As String, grd As DeliveryGrid)
    ''' <summary>
    ''' The openFile argument is False from the Request from Server item and True from OpenFile
    ''' after it finds files missing from the inbox folder.
    ''' </summary>
    Public Delegate Sub RequestFileFromServerDelegate(grd As DeliveryGrid, openFile As Boolean)
    Public Delegate Sub ResendFaxDelegate(delivGrid As DeliveryGrid)
    Public Delegate Sub ResendMailDelegate(delivGrid As DeliveryGrid)
    Public Delegate Sub RunJobDelegate(grd As DeliveryGrid)
    Public Delegate Sub SendMailDelegate(delivGrid As DeliveryGrid)
    Public Delegate Sub ShowHelpDelegate(FileName As String, KeyWord As String)
    Public Delegate Sub ShowPropertiesDelegate(grd As DeliveryGrid)
    Public Delegate Sub DeleteAllLocalFilesDelegate()
    ''' <summary>
    ''' Used by OpenFile in restricted mode to decide whether a row's menu option may be opened.
    ''' </summary>
    Public Delegate Function IsInMenuTreeDelegate(MenuOption As String) As Boolean

    ''' <summary>
    ''' Adds the items in exactly the order of the ctxMi enum, including separators, because both
    ''' the Opening and Click handlers address items by that index. Every item shares one click
    ''' handler, which tells items apart by their position.
    ''' </summary>
    Public Sub New()
        Try
            Dim ctxMenuItem As ToolStripMenuItem

            ' Keeps the menu font in step with the application-wide menu font setting whenever its
            ' index changes.
            AddHandler cUtils.OnMenuFontIndexChange, AddressOf ContextMenuFontChanged

            ctxMenuItem = New ToolStripMenuItem("Run...", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Open", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ' Separators take up index slots, which is why ctxMi has SepBar entries between the
            ' real commands.
            Me.Items.Add(New ToolStripSeparator)
            ctxMenuItem = New ToolStripMenuItem("Copy...", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Delete...", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Move...", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Export...", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Send Mail", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Re-send Unsent Mail", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Print", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Re-send Unsent Faxes", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Request from Server", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            ctxMenuItem = New ToolStripMenuItem("Refresh", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            Me.Items.Add(New ToolStripSeparator)
            ctxMenuItem = New ToolStripMenuItem("Find in Menu Tree", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            Me.Items.Add(New ToolStripSeparator)
            ctxMenuItem = New ToolStripMenuItem("Properties...", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            Me.Items.Add(New ToolStripSeparator)
            ctxMenuItem = New ToolStripMenuItem("Select All", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            Me.Items.Add(New ToolStripSeparator)
            ctxMenuItem = New ToolStripMenuItem("Delete ALL Local Files...", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            Me.Items.Add(New ToolStripSeparator)
            ctxMenuItem = New ToolStripMenuItem("Help...", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)
            Me.Items.Add(New ToolStripSeparator)
            ctxMenuItem = New ToolStripMenuItem("Close Menu", Nothing, New EventHandler(AddressOf ctxGridsDelivery_Click))
            Me.Items.Add(ctxMenuItem)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ctxGridsDelivery.New", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Looks up the regular font for the current menu font index; the Opening handler repeats this
    ''' check in case the font object has changed since.
    ''' </summary>
    Private Sub ContextMenuFontChanged()
        Me.Font = FontInfoList(cUtils.MenuFontIndex).RegFontNL
    End Sub
    ''' <summary>
    ''' True once the menu has opened on a data row.
    ''' </summary>
    Public Property PoppedUp() As Boolean
        Get
            Return mPoppedUp
        End Get
        Set(ByVal value As Boolean)
            mPoppedUp = value
        End Set
    End Property

    ''' <summary>
    ''' This and the following delegate properties are plain accessors over the callback fields; the
    ''' host must set them before the menu is used.
    ''' </summary>
    Public Property RunJob() As RunJobDelegate
        Get
            Return mRunJob
        End Get
        Set(ByVal value As RunJobDelegate)
            mRunJob = value
        End Set
    End Property
    Public Property ReOpenFile() As ReOpenFilesDelegate
        Get
            Return mReOpenFile
        End Get
        Set(ByVal value As ReOpenFilesDelegate)
            mReOpenFile = value
        End Set
    End Property

    Public Property ResendFaxAction() As ResendFaxDelegate
        Get
            Return mResendFaxDelegate
        End Get
        Set(ByVal value As ResendFaxDelegate)
            mResendFaxDelegate = value
        End Set
    End Property

    Public Property SendMailAction() As SendMailDelegate
        Get
            Return mSendMailDelegate
        End Get
        Set(ByVal value As SendMailDelegate)
            mSendMailDelegate = value
        End Set
    End Property

    Public Property ResendMailAction() As ResendMailDelegate
        Get
            Return mResendMailDelegate
        End Get
        Set(ByVal value As ResendMailDelegate)
            mResendMailDelegate = value
        End Set
    End Property


    Public Property CopyMoveDelteFile() As CopyMoveDeleteFileDelegate
        Get
            Return mCopyMoveDelteFile
        End Get
        Set(ByVal value As CopyMoveDeleteFileDelegate)
            mCopyMoveDelteFile = value
        End Set
    End Property

    Public Property FindInMenuTree() As FindInMenuTreeDelegate
        Get
            Return mFindInMenuTree
        End Get
        Set(ByVal value As FindInMenuTreeDelegate)
            mFindInMenuTree = value
        End Set
    End Property


    Public Property IsInMenuTree() As IsInMenuTreeDelegate
        Get
            Return mIsInMenuTree
        End Get
        Set(ByVal value As IsInMenuTreeDelegate)
            mIsInMenuTree = value
        End Set
    End Property

    Public Property ShowProperties() As ShowPropertiesDelegate
        Get
            Return mShowProperties
        End Get
        Set(ByVal value As ShowPropertiesDelegate)
            mShowProperties = value
        End Set
    End Property

    Public Property RequestFileFromServer() As RequestFileFromServerDelegate
        Get
            Return mRequestFileFromServer
        End Get
        Set(ByVal value As RequestFileFromServerDelegate)
            mRequestFileFromServer = value
        End Set
    End Property
    Public Property ShowHelp() As ShowHelpDelegate
        Get
            Return mShowHelp
        End Get
        Set(ByVal value As ShowHelpDelegate)
            mShowHelp = value
        End Set
    End Property
    Public Property DeletAllLocalFiles() As DeleteAllLocalFilesDelegate
        Get
            Return mDeleteAllLocalFiles
        End Get
        Set(ByVal value As DeleteAllLocalFilesDelegate)
            mDeleteAllLocalFiles = value
        End Set
    End Property

    ''' <summary>
    ''' Available to callers, but the click and printer handlers overwrite the field from the source
    ''' control before they use it.
    ''' </summary>
    Public Property DelGrid() As DeliveryGrid
        Get
            Return mDelGrid
        End Get
        Set(ByVal value As DeliveryGrid)
            mDelGrid = value
        End Set
    End Property

    ''' <summary>
    ''' Replaced on each opening that lands on a data row.
    ''' </summary>
    Public Property GridSelection() As CellRange
        Get
            Return mGridSelection

        End Get
        Set(ByVal value As CellRange)
            mGridSelection = value

        End Set
    End Property
    ''' <summary>
    ''' Values 0 to 24 match the item positions built in the constructor. They are used to set item
    ''' state by index and, through Items.IndexOf, to identify the clicked item.
    ''' </summary>
    Public Enum ctxMi
        Run
        Open
        SepBar
        Copy
        Delete
        Move
        Export
        SendMail
        ReSendMail
        Print
        ReSendFaxes
        RequestFromServer
        Refresh
        SepBar2
        FindInMenuTree
        SepBar3
        Properties
        SepBar4
        SelectAll
        SepBar5
        DeleteAllLocal
        SepBar6
        Help
        SepBar7
        CloseMenu

    End Enum

    ''' <summary>
    ''' True only for a valid file whose row is not styled as email pending, when the type is "I" or
    ''' when the type is "E" with client sent flag "Y" and the row is not styled as email/fax not
    ''' sent. Example: type "E", flag "Y", normal style gives True; type "E", flag "N" gives False.
    ''' </summary>
    Private Function CanSendMail(ByVal deliveryType As String, ByVal clientSentFlag As String,
                                ByVal fileIsValid As Boolean, ByVal delivGrid As DeliveryGrid,
                                ByVal rowStyle As CellStyle) As Boolean
        CanSendMail = False

        If fileIsValid Then
            ' A pending row blocks a new send even for type "I".
            If rowStyle.Name = delivGrid.csEmailPending.Name Then Return CanSendMail

            If deliveryType = "I" Then
                CanSendMail = True
            End If

            If deliveryType = "E" AndAlso
                 clientSentFlag = "Y" AndAlso
                 Not rowStyle.Name = delivGrid.csEmailFaxNotSent.Name Then
                CanSendMail = True
            End If

        End If



    End Function
    ''' <summary>
    ''' Allows a resend only for rows styled as email pending or email/fax not sent. Within those
    ''' rows, type "I" always qualifies, and type "E" qualifies unless the flag is "N". Example: a
    ''' not-sent row of type "E" with a blank flag gives True.
    ''' </summary>
    Private Function CanResendMail(ByVal deliveryType As String, ByVal clientSentFlag As String,
                                   ByVal fileIsValid As Boolean, ByVal delivGrid As DeliveryGrid,
                                   ByVal rowStyle As CellStyle) As Boolean
        CanResendMail = False

        If fileIsValid Then
            If (rowStyle.Name = delivGrid.csEmailPending.Name) Or (rowStyle.Name = delivGrid.csEmailFaxNotSent.Name) Then
                If deliveryType = "I" Then
                    CanResendMail = True

                End If

                If deliveryType = "E" And Not clientSentFlag = "N" Then
                    CanResendMail = True

                End If

            End If

        End If


    End Function
    ''' <summary>
    ''' Faxes ("F") can be resent when the client sent flag is anything but "Y". Example: type "F"
    ''' with flag "" gives True, and with flag "Y" gives False.
    ''' </summary>
    Private Function CanResendFax(ByVal deliveryType As String, ByVal clientSentFlag As String, ByVal fileIsValid As Boolean) As Boolean
        CanResendFax = False
        If fileIsValid Then
            If deliveryType = "F" AndAlso Not clientSentFlag = "Y" Then
                CanResendFax = True
            End If
        End If
    End Function
    ''' <summary>
    ''' All three inputs must be True. The Opening handler passes the row-style test (not
    ''' NotDownloaded) as the third input.
    ''' </summary>
    Private Function IsValidFile(hasFileName As Boolean, fileDoneSwitch As Boolean, theFileExists As Boolean) As Boolean
        IsValidFile = hasFileName And fileDoneSwitch AndAlso theFileExists
    End Function

    ''' <summary>
    ''' Runs before the menu shows. It records the source grid and selection, reads the cursor row's
    ''' cells, computes the permission flags, and then sets item state per grid name. Because item
    ''' state persists between openings, each branch must assign every item it depends on.
    ''' </summary>
    Private Sub ctxGridsDelivery_Popup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Opening
        Dim fileName As String = ""
        Dim fileNameIsValid As Boolean
        Dim fileIsDone As Boolean
        Dim fileIsSystemGen As Boolean
        Dim fileIsOnDisk As Boolean
        Dim clientSentFlag As String
        Dim deliveryType As String
        Dim rowHasAttachmentOrBody As Boolean
        Dim rowHasJobName As Boolean
        Dim rowHasPrintableExtension As Boolean
        Dim sendMailOk As Boolean
        Dim reSendMailOk As Boolean
        Dim reSendFaxOk As Boolean
        Dim oneFile As Boolean

        Try
            Dim grd As DeliveryGrid


            ' Stored for Printers_Click, which runs from the printer submenu.
            mSourceControl = SourceControl
            grd = SourceControl

            ' When the cursor row is a fixed header row, every item is hidden and the handler
            ' returns without updating mGridSelection or PoppedUp, so those keep their previous
            ' values.
            If grd.Row >= grd.Rows.Fixed Then
                ' Visibility is reset to True on each opening so branches that hide items start
                ' fresh. Enabled is not reset here, so an item whose Enabled is not assigned in a
                ' branch keeps its state from the previous opening.
                For i As Integer = 0 To Me.Items.Count - 1
                    Me.Items(i).Visible = True

                Next

            Else
                For i As Integer = 0 To Me.Items.Count - 1
                    Me.Items(i).Visible = False


                Next

                Return
            End If

            mPoppedUp = True

            Dim sel As CellRange = grd.Selection
            ' Normalize orders the corners so r1 <= r2 whichever direction the user dragged;
            ' oneRowOnly and FindInMenuTree rely on this.
            sel.Normalize()
            mGridSelection = sel

            ' Cells are found by column name, and Convert.ToString turns an empty (Nothing) cell
            ' into "", so the Length tests below treat empty cells as missing values.
            fileName = Convert.ToString(grd(grd.Row, grd.GetColumnNumber("FileName")))
            fileNameIsValid = fileName.Length > 0
            ' DoneSw "Y" marks a finished file, while "S" sets oneFile below. Example: DoneSw "s"
            ' upper-cases to "S", giving fileIsDone False and oneFile True, which also makes
            ' fileIsOnDisk False.
            fileIsDone = Convert.ToString(grd(grd.Row, grd.GetColumnNumber("DoneSw"))).ToUpper = "Y"
            ' Despite its name, this flag only means the row is not styled NotDownloaded.
            fileIsSystemGen = Not grd.Rows(grd.Row).Style.Name = "NotDownloaded"
            fileIsOnDisk = IsValidFile(fileNameIsValid, fileIsDone, fileIsSystemGen)
            deliveryType = Convert.ToString(grd(grd.Row, grd.GetColumnNumber("Type"))).ToUpper
            oneFile = Convert.ToString(grd(grd.Row, grd.GetColumnNumber("DoneSw"))).ToUpper = "S"
            clientSentFlag = Convert.ToString(grd(grd.Row, grd.GetColumnNumber("ClientSentFlag"))).ToUpper
            sendMailOk = CanSendMail(deliveryType, clientSentFlag, fileIsOnDisk, grd, grd.Rows(grd.Row).Style)
            reSendMailOk = CanResendMail(deliveryType, clientSentFlag, fileIsOnDisk, grd, grd.Rows(grd.Row).Style)
            reSendFaxOk = CanResendFax(deliveryType, clientSentFlag, fileIsOnDisk)
            rowHasAttachmentOrBody = (Convert.ToString(grd(grd.Row, grd.GetColumnNumber("AttachFlag"))).TrimEnd.Length > 0) Or
                (Convert.ToString(grd(grd.Row, grd.GetColumnNumber("BodyFileName"))).TrimEnd.Length > 0)
            rowHasJobName = Convert.ToString(grd(grd.Row, grd.GetColumnNumber("JobName"))).TrimEnd.Length > 0
            ' EndsWith here is case-sensitive, so "REPORT.PDF" counts as printable but
            ' "report.pdf" does not.
            rowHasPrintableExtension = (fileName.EndsWith(".ARF")) Or
                (fileName.EndsWith(".TXT")) Or
                (fileName.EndsWith(".CSV")) Or
                (fileName.EndsWith(".PDF")) Or
                (fileName.EndsWith(".PCL"))

            ' Example: a selection of rows 3 to 3 gives True, while rows 3 to 5 gives False.
            Dim oneRowOnly As Boolean = (mGridSelection.r2 = mGridSelection.r1)

            Dim isInboundType As Boolean = Convert.ToString(grd(grd.Row, grd.GetColumnNumber("Type"))).ToUpper = "I"
            ' Compares font object references and reassigns only when the current menu font object
            ' differs.
            If Me.Font IsNot FontInfoList(cUtils.MenuFontIndex).RegFontNL Then Me.Font = FontInfoList(cUtils.MenuFontIndex).RegFontNL

            ' Reads column index 12 directly instead of by name, so this depends on the grid's
            ' column order.
            Dim JobName As String = Convert.ToString(grd(grd.Row, 12))

            ' Each grid name gets its own rule set; any grid not named below falls to Case Else.
            Select Case SourceControl.Name

                ' The inbox requires a job name both in column 12 and in the JobName column before
                ' Run is enabled, and a single row that is not DoneSw "S".
                Case "grdInBox"
                    ' run selected item


                    Me.Items(ctxMi.Run).Enabled = (fileNameIsValid = True) And (JobName.Length > 0) _
                        And (oneRowOnly = True) And rowHasJobName And oneFile = False

                    ' open selected item
                    Me.Items(ctxMi.Open).Enabled = (fileNameIsValid = True) And (oneRowOnly = True) _
                        And Not oneFile = True

                    'A space
                    Me.Items(ctxMi.SepBar).Enabled = True
                    ' copy selected item
                    Me.Items(ctxMi.Copy).Visible = False

                    ' Delete and Move stay disabled while the row is styled FileOpen.
                    Me.Items(ctxMi.Delete).Enabled = (fileNameIsValid = True) _
                        And Not (grd.Rows(grd.Row).Style.Name = "FileOpen")

                    Me.Items(ctxMi.Move).Enabled = (fileNameIsValid = True) _
                        And Not (grd.Rows(grd.Row).Style.Name = "FileOpen")

                    Me.Items(ctxMi.Export).Enabled = fileIsOnDisk       ' if file not on disk can't export it
                    Me.Items(ctxMi.SendMail).Enabled = sendMailOk

                    Me.Items(ctxMi.ReSendMail).Enabled = reSendMailOk
                    Me.Items(ctxMi.ReSendFaxes).Enabled = reSendFaxOk

                    Me.Items(ctxMi.Print).Enabled = fileIsOnDisk And rowHasPrintableExtension

                    ' Files not yet marked done can be requested from the server.
                    Me.Items(ctxMi.RequestFromServer).Enabled = Not fileIsDone
                    Me.Items(ctxMi.Refresh).Enabled = True

                    'A space
                    Me.Items(ctxMi.SepBar2).Enabled = True
                    ' Find In Menu Tree
                    Me.Items(ctxMi.FindInMenuTree).Enabled = (JobName.Length > 0) And (oneRowOnly = True) And Not oneFile
                    'A space
                    Me.Items(ctxMi.SepBar3).Enabled = True
                    ' Properties needs exactly one selected row that is not DoneSw "S".
                    Me.Items(ctxMi.Properties).Enabled = oneRowOnly And Not oneFile
                    ' A space
                    Me.Items(ctxMi.SepBar4).Enabled = True
                    ' Select All
                    Me.Items(ctxMi.SelectAll).Enabled = True
                    ' a space
                    Me.Items(ctxMi.SepBar5).Enabled = True
                    Me.Items(ctxMi.DeleteAllLocal).Enabled = True
                    ' a space
                    Me.Items(ctxMi.SepBar6).Enabled = True
                    ' Help menu item
                    Me.Items(ctxMi.Help).Enabled = False
                    ' The printer list is rebuilt only for printable extensions; otherwise Print
                    ' keeps the submenu from an earlier opening, if there was one.
                    If rowHasPrintableExtension Then
                        CreatePrinterSubMenu()
                    End If


                ' Same rules as the inbox, except that Run checks only column 12 for a job name
                ' and does not also check the JobName column.
                Case "grdDeleted"
                    ' run selected item
                    Me.Items(ctxMi.Run).Enabled = (fileNameIsValid = True) And (JobName.Length > 0) _
                        And (oneRowOnly = True) And oneFile = False

                    ' open selected item
                    Me.Items(ctxMi.Open).Enabled = (fileNameIsValid = True) And (oneRowOnly = True) _
                        And Not oneFile
                    'A space
                    Me.Items(ctxMi.SepBar).Enabled = True
                    ' copy selected item
                    Me.Items(ctxMi.Copy).Visible = False
                    Me.Items(ctxMi.Delete).Enabled = (fileNameIsValid = True) _
                        And Not (grd.Rows(grd.Row).Style.Name = "FileOpen")
                    Me.Items(ctxMi.Move).Enabled = (fileNameIsValid = True) _
                        And Not (grd.Rows(grd.Row).Style.Name = "FileOpen")
                    Me.Items(ctxMi.Export).Enabled = fileIsOnDisk       ' if file not on disk can't export it
                    Me.Items(ctxMi.SendMail).Enabled = sendMailOk

                    Me.Items(ctxMi.ReSendMail).Enabled = reSendMailOk
                    Me.Items(ctxMi.ReSendFaxes).Enabled = reSendFaxOk

                    Me.Items(ctxMi.Print).Enabled = fileIsOnDisk And rowHasPrintableExtension

                    Me.Items(ctxMi.RequestFromServer).Enabled = Not fileIsDone
                    Me.Items(ctxMi.Refresh).Enabled = True

                    'A space
                    Me.Items(ctxMi.SepBar2).Enabled = True
                    ' Find In Menu Tree
                    Me.Items(ctxMi.FindInMenuTree).Enabled = (JobName.Length > 0) And (oneRowOnly = True) And Not oneFile
                    'A space
                    Me.Items(ctxMi.SepBar3).Enabled = True
                    Me.Items(ctxMi.Properties).Enabled = Not oneFile And oneRowOnly
                    ' A space
                    Me.Items(ctxMi.SepBar4).Enabled = True
                    ' Select All
                    Me.Items(ctxMi.SelectAll).Enabled = True
                    ' a space
                    Me.Items(ctxMi.SepBar5).Enabled = True
                    Me.Items(ctxMi.DeleteAllLocal).Enabled = True
                    ' a space
                    Me.Items(ctxMi.SepBar6).Enabled = True
                    ' Help menu item
                    Me.Items(ctxMi.Help).Enabled = False
                    If rowHasPrintableExtension Then
                        CreatePrinterSubMenu()
                    End If


                ' History rows hide the file-changing commands instead of disabling them. Send
                ' Mail is shown or hidden by sendMailOk rather than enabled or disabled.
                Case "grdHistory"
                    ' run selected item
                    Me.Items(ctxMi.Run).Visible = False

                    ' open selected item
                    Me.Items(ctxMi.Open).Enabled = (fileNameIsValid = True) And (oneRowOnly = True)
                    'A space
                    Me.Items(ctxMi.SepBar).Visible = False
                    ' copy selected item
                    Me.Items(ctxMi.Copy).Visible = False
                    Me.Items(ctxMi.Delete).Visible = False
                    Me.Items(ctxMi.Move).Visible = False
                    Me.Items(ctxMi.Export).Visible = False
                    Me.Items(ctxMi.SendMail).Visible = sendMailOk

                    Me.Items(ctxMi.ReSendMail).Enabled = reSendMailOk
                    Me.Items(ctxMi.ReSendFaxes).Enabled = reSendFaxOk

                    Me.Items(ctxMi.Print).Enabled = False
                    ' Example: a NotDownloaded row with DoneSw "Y" still enables the request,
                    ' because the first operand is True.
                    Me.Items(ctxMi.RequestFromServer).Enabled = Not fileIsSystemGen Or Not fileIsDone
                    Me.Items(ctxMi.Refresh).Enabled = True

                    Me.Items(ctxMi.SepBar2).Visible = False

                    ' Unlike the other grids, Find in Menu Tree here does not require a single-row
                    ' selection.
                    Me.Items(ctxMi.FindInMenuTree).Enabled = JobName.Length > 0
                    'A space
                    Me.Items(ctxMi.SepBar3).Visible = False
                    Me.Items(ctxMi.Properties).Visible = False
                    ' A space
                    Me.Items(ctxMi.SepBar4).Enabled = True
                    ' Select All
                    Me.Items(ctxMi.SelectAll).Enabled = True
                    ' a space
                    Me.Items(ctxMi.SepBar5).Enabled = True
                    Me.Items(ctxMi.DeleteAllLocal).Enabled = True
                    ' a space
                    Me.Items(ctxMi.SepBar6).Enabled = True
                    ' Help menu item
                    Me.Items(ctxMi.Help).Enabled = False


                ' Same rules as the inbox, except that Find in Menu Tree does not exclude DoneSw
                ' "S" rows.
                Case Else

                    ' run selected item
                    Me.Items(ctxMi.Run).Enabled = (fileNameIsValid = True) And (JobName.Length > 0) _
                        And (oneRowOnly = True) And rowHasJobName And oneFile = False

                    ' open selected item
                    Me.Items(ctxMi.Open).Enabled = (fileNameIsValid = True) And (oneRowOnly = True) _
                        And Not oneFile

                    'A space
                    Me.Items(ctxMi.SepBar).Enabled = True
                    ' copy selected item
                    Me.Items(ctxMi.Copy).Visible = False
                    Me.Items(ctxMi.Delete).Enabled = (fileNameIsValid = True) _
                        And Not (grd.Rows(grd.Row).Style.Name = "FileOpen")
                    Me.Items(ctxMi.Move).Enabled = (fileNameIsValid = True) _
                        And Not (grd.Rows(grd.Row).Style.Name = "FileOpen")
                    Me.Items(ctxMi.Export).Enabled = fileIsOnDisk       ' if file not on disk can't export it
                    Me.Items(ctxMi.SendMail).Enabled = sendMailOk

                    Me.Items(ctxMi.ReSendMail).Enabled = reSendMailOk
                    Me.Items(ctxMi.ReSendFaxes).Enabled = reSendFaxOk

                    Me.Items(ctxMi.Print).Enabled = fileIsOnDisk And rowHasPrintableExtension
                    Me.Items(ctxMi.RequestFromServer).Enabled = Not fileIsDone

                    Me.Items(ctxMi.Refresh).Enabled = True

                    'A space
                    Me.Items(ctxMi.SepBar2).Enabled = True
                    ' Find In Menu Tree
                    Me.Items(ctxMi.FindInMenuTree).Enabled = (JobName.Length > 0) And (oneRowOnly = True)
                    'A space
                    Me.Items(ctxMi.SepBar3).Enabled = True
                    Me.Items(ctxMi.Properties).Enabled = oneRowOnly And Not oneFile
                    ' A space
                    Me.Items(ctxMi.SepBar4).Enabled = True
                    ' Select All
                    Me.Items(ctxMi.SelectAll).Enabled = True
                    ' a space
                    Me.Items(ctxMi.SepBar5).Enabled = True
                    Me.Items(ctxMi.DeleteAllLocal).Enabled = True
                    ' a space
                    Me.Items(ctxMi.SepBar6).Enabled = True
                    ' Help menu item
                    Me.Items(ctxMi.Help).Enabled = False
                    If rowHasPrintableExtension Then
                        CreatePrinterSubMenu()
                    End If


            End Select

        Catch ex As Exception
            ' Errors are reported rather than rethrown, so the menu still opens with whatever
            ' state was set before the failure.
            GarreFenDlg.ShowError("An error occurred popping up delivery grid menu", ex)

        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Identifies the command by the clicked item's position and forwards the grid to the matching
    ''' callback. Separator positions never reach here because separators have no click handler.
    ''' </summary>
    Private Sub ctxGridsDelivery_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clickedItem As ToolStripMenuItem
        Dim selectAllRange As CellRange
        Try

            ' Converts SourceControl to DeliveryGrid; if there is no source control, nothing
            ' happens.
            mDelGrid = SourceControl

            If mDelGrid Is Nothing Then Return
            clickedItem = CType(sender, ToolStripMenuItem)

            With mDelGrid
                Select Case Me.Items.IndexOf(clickedItem)
                    Case ctxMi.Run
                        ' Only Run, Send Mail, Re-send Mail, Re-send Faxes and Properties check
                        ' that the recorded selection is valid.
                        If mGridSelection.IsValid Then
                            mRunJob.Invoke(mDelGrid)
                        End If
                    Case ctxMi.Open
                        ' OpenFile itself walks every selected row of the grid.
                        OpenFile(mDelGrid, mGridSelection)
                    Case ctxMi.Copy
                        ' Copy is hidden in every grid branch of the Opening handler, but its case
                        ' is still handled.
                        mCopyMoveDelteFile.Invoke(mDelGrid, FileFunction.Copy, Nothing)

                    Case ctxMi.Move
                        mCopyMoveDelteFile.Invoke(mDelGrid, FileFunction.Move, Nothing)

                    Case ctxMi.Delete
                        mCopyMoveDelteFile.Invoke(mDelGrid, FileFunction.Delete, Nothing)

                    Case ctxMi.Export
                        mCopyMoveDelteFile.Invoke(mDelGrid, FileFunction.Export, Nothing)

                    Case ctxMi.SendMail
                        If mGridSelection.IsValid Then
                            mSendMailDelegate.Invoke(mDelGrid)
                        End If

                    Case ctxMi.ReSendMail
                        If mGridSelection.IsValid Then
                            mResendMailDelegate.Invoke(mDelGrid)
                        End If

                    ' No action on the parent item; printing is started from the printer submenu
                    ' items through Printers_Click.
                    Case ctxMi.Print

                    Case ctxMi.ReSendFaxes
                        If mGridSelection.IsValid Then
                            mResendFaxDelegate.Invoke(mDelGrid)
                        End If

                    Case ctxMi.RequestFromServer
                        mRequestFileFromServer.Invoke(mDelGrid, False)

                    Case ctxMi.FindInMenuTree
                        ' Uses the menu option of the first row of the recorded selection.
                        mFindInMenuTree.Invoke(.GetFileInfo(mGridSelection.r1).MenuOpt)

                    Case ctxMi.Properties
                        If mGridSelection.IsValid Then
                            mShowProperties.Invoke(mDelGrid)
                        End If

                    Case ctxMi.SelectAll

                        ' Covers every non-fixed row and column, from the first data cell to the
                        ' last.
                        selectAllRange = New CellRange
                        selectAllRange.r1 = .Rows.Fixed
                        selectAllRange.r2 = .Rows.Count - 1
                        selectAllRange.c1 = .Cols.Fixed
                        selectAllRange.c2 = .Cols.Count - 1
                        mDelGrid.Select(selectAllRange)

                    Case ctxMi.DeleteAllLocal

                        mDeleteAllLocalFiles.Invoke()

                    Case ctxMi.Help

                        If mShowHelp IsNot Nothing Then
                            ' The only callback checked for Nothing before it is called.
                            mShowHelp("FilesGrid.htm", "Files")
                        End If

                    ' No action needed; the menu closes after the click.
                    Case ctxMi.CloseMenu

                    Case ctxMi.Refresh
                        mDelGrid.UpdateGrid()

                End Select
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred clicking a delivery grid menu item.", ex)

        End Try


    End Sub
    ''' <summary>
    ''' Rebuilds Print's dropdown with one item per installed printer and checks the default
    ''' printer. The old items and the old dropdown are disposed so repeated openings do not pile up
    ''' controls.
    ''' </summary>
    Private Sub CreatePrinterSubMenu()
        Dim printerMenu As New ContextMenuStrip
        Try

            With printerMenu


                .Font = FontInfoList(cUtils.MenuFontIndex).RegFontNL
            End With

            ' May be Nothing, which the loop below handles by leaving every printer unchecked.
            Dim defaultPrinterName As String = PrintingDocs.DefaultPrinterName()

            ' clear all printers from the menu items
            Dim oldPrinterItems As ToolStripItemCollection = CType(Me.Items(ctxMi.Print), ToolStripMenuItem).DropDownItems
            ' Disposes the existing printer items from last to first, then clears the collection.
            For i As Integer = oldPrinterItems.Count - 1 To 0 Step -1
                oldPrinterItems(i).Dispose()
            Next
            CType(Me.Items(ctxMi.Print), ToolStripMenuItem).DropDownItems.Clear()

            Dim oneprinter As String

            Dim printmnuitem As ToolStripMenuItem

            ' Each printer item's text is the installed printer name, which Printers_Click passes
            ' on as the target printer.
            For Each oneprinter In PrinterSettings.InstalledPrinters
                printmnuitem = New ToolStripMenuItem(oneprinter, Nothing, New EventHandler(AddressOf Printers_Click))

                If defaultPrinterName IsNot Nothing AndAlso oneprinter = defaultPrinterName Then
                    printmnuitem.Checked = True
                Else
                    printmnuitem.Checked = False
                End If

                printerMenu.Items.Add(printmnuitem)

            Next
            ' Swaps in the new dropdown first, then disposes the old one, skipping that step if it
            ' is the same object.
            Dim oldPrinterMenu As ToolStripDropDown = CType(Me.Items(ctxMi.Print), ToolStripMenuItem).DropDown
            CType(Me.Items(ctxMi.Print), ToolStripMenuItem).DropDown = printerMenu
            If oldPrinterMenu IsNot Nothing AndAlso oldPrinterMenu IsNot printerMenu Then
                oldPrinterMenu.Dispose()
            End If


        Catch ex As Exception


            ' some printers send an unwanted document when they fail to start process account
            ' because of RPC server unavailable. So just don't log.
            If ex.Message.Length > 28 Then
                ' "The RPC server is unavailable" is 29 characters long, so the Length > 28 test
                ' keeps Substring(0, 29) in range; a message with that prefix is dropped silently.
                If ex.Message.Substring(0, 29) = "The RPC server is unavailable" Then
                    Return
                End If
            End If

            GarreFenDlg.ShowError("An error occurred in CreatePrinterSubMenu.", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Runs when a printer item is chosen, using the grid recorded when the menu opened.
    ''' </summary>
    Private Sub Printers_Click(sender As Object, e As EventArgs)
        Dim menuItemList As New ArrayList
        Try

            Dim tsm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

            ' Perform Printer options here
            mDelGrid = mSourceControl

            ' The printer's display text becomes the PrinterName argument for the Print file
            ' function.
            mCopyMoveDelteFile.Invoke(mDelGrid, FileFunction.Print, tsm.Text)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Printers_Click.", ex)

        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Opens each selected row's file from the grid's inbox folder. Rows not allowed in restricted
    ''' mode are skipped with a message, and missing files lead to one server request after the
    ''' loop. PCL files are not opened; one notice is shown for them at the end.
    ''' </summary>
    Public Sub OpenFile(grd As DeliveryGrid, cr As CellRange)
        Dim notAuthorized As Boolean
        Dim bExportNoPCL As Boolean
        Try

            ' Only the validity of cr is used; the rows themselves come from each row's Selected
            ' flag below.
            If cr.IsValid Then
                Dim fileInfo As RowFileInfo
                Dim missingFiles As New ArrayList
                Dim theRow As Integer
                Dim MenuOptIsInMenuTree As Boolean

                For theRow = grd.Rows.Fixed To grd.Rows.Count - 1
                    If grd.Rows(theRow).Selected Then
                        fileInfo = grd.GetFileInfo(theRow)
                        notAuthorized = False

                        ' Check only if running in restricted mode
                        If MdiMainFrm.mRestrictToMenu Then
                            ' A row is refused when its menu option is not in the user's menu
                            ' tree; its message is shown and the loop moves on.
                            MenuOptIsInMenuTree = mIsInMenuTree(fileInfo.MenuOpt)

                            ' Cannot open the file if not allowed to run the Menu Option
                            If MenuOptIsInMenuTree = False Then
                                ' This flag is cleared for each selected row, so only the refused
                                ' row is skipped.
                                notAuthorized = True
                                XtraMessageBox.Show(Me,
                                                    "You are not currently authorized to run this file. This file requires that you have access to the Menu Option '" & fileInfo.MenuOpt & "'.",
                                                    "File Access Denied",
                                                    MessageBoxButtons.OK,
                                                    MessageBoxIcon.Information)
                            End If
                        End If

                        If Not notAuthorized Then
                            ' Path is the connection's inbox folder plus the row's file name.
                            If Not ValidateFile(grd.oConn.InboxPath & "\" & fileInfo.FileName) Then
                                missingFiles.Add(fileInfo)
                            Else
                                'Do Not Allow .PCL File to open
                                If fileInfo.FileName.EndsWith(".PCL") Then
                                    ' Recorded instead of reported here, so several PCL rows
                                    ' produce a single notice.
                                    bExportNoPCL = True
                                Else
                                    mReOpenFile.Invoke(fileInfo.FileName, Convert.ToString(grd(theRow, grd.GetColumnNumber("SeqNo"))), grd)
                                End If
                            End If
                        End If
                    End If

                Next

                If missingFiles.Count > 0 Then
                    ' One request covers all missing rows; the grid is passed, not the list, and
                    ' True asks for the files to be opened.
                    mRequestFileFromServer.Invoke(grd, True)

                End If

                If bExportNoPCL = True Then
                    Dim mBox As New draderexMessageBox
                    mBox.MsgBox(MdiMainFrm.Handle.ToInt32,
                                "One or more of the files you attempted to open could not be opened." & vbCrLf &
                                "PCL files are not viewable and cannot be opened for viewing, however they can be printed.",
                                "Invalid File Format",
                                draderexMessageBox.mbFlags.TASKMODAL)
                End If


            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred opening a delivery grid file", ex)
        End Try


    End Sub

    ''' <summary>
    ''' An IOException from the delete callback is reported as a file that is still open; other
    ''' errors go to the general error dialog.
    ''' </summary>
    Public Sub DeleteFile(grd As DeliveryGrid, arrRfi As ArrayList)
        Try
            mCopyMoveDelteFile.Invoke(grd, FileFunction.Delete, Nothing)

        Catch eIo As IO.IOException
            XtraMessageBox.Show(Me,
                                "You are attempting to delete a file that is open. You must close the file before you can delete it.",
                                "File is Open!",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred deleting a delivery grid file", ex)

        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when the file exists. A missing file reaches the end of the function and
    ''' returns False, and a path FileInfo rejects shows an error and also returns False.
    ''' </summary>
    Private Function ValidateFile(FileName As String) As Boolean
        Try

            Dim myFile As New IO.FileInfo(FileName)
            If myFile.Exists Then
                Return True

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred validating delivery grid file", ex)

        Finally

        End Try

    End Function


End Class

' Implements a lookup dialog that fills a list from a choices string, a tab-delimited table file
' or an SQL query, then copies the user's pick back into the draderexLookupTextBox held by
' AssistorTextBox. Each time the form becomes visible, OnVisibleChanged rebuilds every child
' control through LoadDataToForm, reads records through one of three nested reader classes, lays
' the controls out and preselects the codes already in the text box. In single-select mode a
' double click, space or OK copies the highlighted code and hides the form. In multi-select mode
' the arrow buttons and the '>' and '<' keys move items between the available and selected lists,
' and OK stores the codes as fixed-width slots. The load, layout and resize code share
' marrLookupSelector, marrButtons, mNeededWidth and MinHeight, and bSetupMode stops the Resize
' handler from clamping the size while LoadDataToForm is still measuring.
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Threading.Thread
Imports Draderex.Utils

''' <summary>
''' Lookup dialog for the draderexLookupTextBox held in AssistorTextBox. In single-select mode it
''' shows one list and returns the chosen item's code. In multi-select mode it adds a selected list,
''' four arrow buttons and two labels, and returns the codes as a space-separated list.
''' </summary>
Public Class draderexLookupForm

#Region "Declarations"
    ''' <summary>
    ''' Slot of the available-items selector in marrLookupSelector. Slot 1 holds the selected-items
    ''' selector, which exists only in multi-select mode.
    ''' </summary>
    Private Const PRIMARY_LOOKUP_SELECTOR_INDEX As Integer = 0

    ''' <summary>
    ''' Outer form width recorded by SetFormWidth. Once setup ends, the Resize handler forces Width
    ''' back to this value, so the user can change only the height.
    ''' </summary>
    Private mNeededWidth As Integer
    ''' <summary>
    ''' While True, draderexLookupForm_Resize skips its width lock and minimum-height check.
    ''' LoadDataToForm sets it around the sizing calls and clears it afterwards.
    ''' </summary>
    Private bSetupMode As Boolean = True
    ''' <summary>
    ''' Smallest client height allowed. LoadDataToForm sets it to 10 pixels below the lowest button,
    ''' which is RemoveAll in multi-select mode and Cancel otherwise. SetFormHeight and the Resize
    ''' handler use it.
    ''' </summary>
    Private MinHeight As Integer
    ''' <summary>
    ''' Rebuilt on every load. Index 0 is the available list and index 1 the selected list, which is
    ''' present in multi-select mode only.
    ''' </summary>
    Private marrLookupSelector() As DRADEREXLookupSelector
    ''' <summary>
    ''' The four move buttons, indexed by ButtonIndex. They are created only in multi-select mode
    ''' and stay Nothing in single-select mode.
    ''' </summary>
    Private marrButtons() As Button
    ''' <summary>
    ''' Two header labels: index 0 sits over the available list and index 1 over the selected list.
    ''' They are created in multi-select mode only.
    ''' </summary>
    Private marrLabels() As Label
    ''' <summary>
    ''' Shared tooltip for the move buttons. Its texts are cleared before the buttons are rebuilt,
    ''' and it is disposed with the form.
    ''' </summary>
    Private mToolTip As New ToolTip()

    ''' <summary>
    ''' Escape hides the form only when this is True. Otherwise OnKeyPress leaves the key unhandled
    ''' for whoever else listens.
    ''' </summary>
    Private mblnFormHandlesEscapeKey As Boolean = False
    ''' <summary>
    ''' Set by the Cancel and OK click handlers, and cleared again in OnVisibleChanged once the form
    ''' is hidden.
    ''' </summary>
    Private mblnCancelClicked As Boolean = False
    Private mblnOKClicked As Boolean = False
    ''' <summary>
    ''' True until the first LoadDataToForm finishes. That first run hooks the column-header event
    ''' and has no earlier controls to dispose.
    ''' </summary>
    Private mblnInitialLoad As Boolean = True

    ''' <summary>
    ''' Win32 SendMessage, bound to the ANSI SendMessageA entry point of user32.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Long
#End Region

#Region "Screen/Form Layout Functions"
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Assigned after InitializeComponent, so this is the font's final value. The move buttons
        ' and labels created in LoadDataToForm copy this Font explicitly.
        Font = Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL

    End Sub

    ''' <summary>
    ''' Values 0 to 3 double as positions in marrButtons. They fix each button's arrow text, Click
    ''' handler and tooltip, and give TabIndex values 21 to 24.
    ''' </summary>
    Private Enum ButtonIndex
        AddSelected
        AddAll
        RemoveSelected
        RemoveAll
    End Enum

    ''' <summary>
    ''' Runs base OnLoad, which raises Load, inside a Try, so a failure in a Load handler is shown
    ''' through GarreFenDlg instead of escaping.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            MyBase.OnLoad(e)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.OnLoad.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the dialog for the current text box in two phases. The first Try disposes any
    ''' earlier controls, then creates the selectors and, in multi-select mode, the four move
    ''' buttons. The second Try picks a data source, sets the title, turns every record into column
    ''' headers or ListViewItems, fills the selectors and sizes the form. A failure in the first
    ''' phase ends the call; a failure in the second leaves whatever was already built.
    ''' </summary>
    Private Sub LoadDataToForm()
        Dim tblookup As draderexLookupTextBox

        Try
            tblookup = CType(AssistorTextBox, draderexLookupTextBox)

            ' The header-visibility handler is attached only on the first load, so repeated
            ' showings do not stack handlers on the text box.
            If mblnInitialLoad Then
                AddHandler tblookup.draderexShowColumnHeadersChanged, AddressOf UpdateColumnHeaders
            Else
                'Remove all controls.
                If Not IsNothing(marrLookupSelector) Then
                    ' Old selectors are removed from Controls, unhooked and disposed in reverse
                    ' index order, so each reload starts from no lookup controls at all.
                    For intIndex As Integer = marrLookupSelector.GetUpperBound(0) To 0 Step -1
                        If Not IsNothing(marrLookupSelector(intIndex)) Then
                            Controls.Remove(marrLookupSelector(intIndex))
                            RemoveLookupSelectorEventHandlers(intIndex)
                            marrLookupSelector(intIndex).Dispose()
                        End If
                    Next
                End If

                ' Clears the tooltip texts still tied to the buttons that are about to be
                ' disposed.
                mToolTip.RemoveAll()
                If Not IsNothing(marrButtons) Then
                    For intIndex As Integer = marrButtons.GetUpperBound(0) To 0 Step -1
                        If Not IsNothing(marrButtons(intIndex)) Then
                            Controls.Remove(marrButtons(intIndex))
                            RemoveButtonEventHandler(intIndex)
                            marrButtons(intIndex).Dispose()
                        End If
                    Next
                End If

                If Not IsNothing(marrLabels) Then
                    For intIndex As Integer = marrLabels.GetUpperBound(0) To 0 Step -1
                        If Not IsNothing(marrLabels(intIndex)) Then
                            Controls.Remove(marrLabels(intIndex))
                            marrLabels(intIndex).Dispose()
                        End If
                    Next
                End If
            End If

            'Create initial Lookup Selector control.
            ReDim marrLookupSelector(0)

            ' The primary selector is always created in both modes and takes the form's BackColor.
            marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX) = New DRADEREXLookupSelector
            marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).BackColor = BackColor
            Controls.Add(marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX))

            With marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX)
                AddHandler .ListViewDoubleClick, AddressOf DRADEREXLookupSelector_ListViewDoubleClick
                AddHandler .ListViewSelectionChanged, AddressOf DRADEREXLookupSelector_ListViewSelectionChanged
                AddHandler .ListViewSpaceKeyPress, AddressOf DRADEREXLookupSelector_ListViewSpaceKeyPress
            End With

            If tblookup.draderexMultipleSelection Then
                ' In multi-select mode OK finishes the whole selection, so its caption becomes two
                ' lines: Done and (Enter).
                mbtnOK.Text = "Done" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Enter)"

                'Create buttons.
                ReDim marrButtons(3)
                For intIndex As Integer = 0 To marrButtons.Length - 1
                    marrButtons(intIndex) = New Button
                    marrButtons(intIndex).BackColor = Color.SkyBlue
                    ' TabStop False takes the move buttons out of the Tab order. Their tooltips
                    ' point to the Shift with '>' or '<' keys, which OnKeyPress handles.
                    marrButtons(intIndex).TabStop = False
                    marrButtons(intIndex).FlatStyle = FlatStyle.Flat
                    marrButtons(intIndex).FlatAppearance.BorderSize = 0

                    With marrButtons(intIndex)
                        .TabIndex = 21 + intIndex
                        .Cursor = Cursors.Default
                        .Font = Font

                        Select Case intIndex
                            Case ButtonIndex.AddSelected
                                .Text = ">"
                                AddHandler .Click, AddressOf AddSelectedButton_Click

                                mToolTip.SetToolTip(marrButtons(intIndex), "Moves the selected item from the available items list to the selected items list.  You may click this button or press the Shift and '>' keys.")

                            Case ButtonIndex.AddAll
                                .Text = ">>"

                                mToolTip.SetToolTip(marrButtons(intIndex), "Moves ALL of the items from the available items list to the selected items list.")

                                AddHandler .Click, AddressOf AddAllButton_Click

                            Case ButtonIndex.RemoveSelected
                                .Text = "<"
                                AddHandler .Click, AddressOf RemoveSelectedButton_Click

                                mToolTip.SetToolTip(marrButtons(intIndex), "Moves the selected item from the selected items list to the available items list.  You may click this button or press the Shift and '<' keys.")

                            Case ButtonIndex.RemoveAll
                                .Text = "<<"
                                AddHandler .Click, AddressOf RemoveAllButton_Click

                                mToolTip.SetToolTip(marrButtons(intIndex), "Moves ALL of the items from the selected items list to the available items list.  You may click this button or press the Shift and '<' keys.")
                        End Select
                    End With

                    Controls.Add(marrButtons(intIndex))
                Next

                ' Create Selected Items Lookup Selector
                ReDim Preserve marrLookupSelector(1)
                ' The selected-items selector is wired to the same three handlers. The
                ' double-click and space handlers tell the two lists apart by comparing the sender
                ' with marrLookupSelector(0).
                marrLookupSelector(1) = New DRADEREXLookupSelector
                Controls.Add(marrLookupSelector(1))

                With marrLookupSelector(1)
                    AddHandler .ListViewDoubleClick, AddressOf DRADEREXLookupSelector_ListViewDoubleClick
                    AddHandler .ListViewSelectionChanged, AddressOf DRADEREXLookupSelector_ListViewSelectionChanged
                    AddHandler .ListViewSpaceKeyPress, AddressOf DRADEREXLookupSelector_ListViewSpaceKeyPress
                End With

                ' Show Available box information.
                DRADEREXLookupSelector_ListViewSelectionChanged(marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX))
                ' KeyPreview lets OnKeyPress see '>' and '<' before the focused list does, so the
                ' shortcuts work from either list.
                KeyPreview = True
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm:LoadDataToForm.", ex)
            ' Exit Sub still runs Finally, so mblnInitialLoad is cleared even when the first phase
            ' fails.
            Exit Sub
        Finally
            mblnInitialLoad = False
        End Try

        ' Source precedence: a non-empty draderexChoices string wins, then TabDelimitedFileName,
        ' then draderexSQLStatement.
        Try
            'If no lookup source is specified, use an empty choice list.
            If tblookup.TabDelimitedFileName.Equals(String.Empty) AndAlso _
               tblookup.draderexChoices.Equals(String.Empty) AndAlso _
               tblookup.draderexSQLStatement.Equals(String.Empty) Then
                ' ChoicePropertyReader turns this placeholder into the rows "Code-Description" and
                ' " - ". After trimming, the second row gives a code and description that are both
                ' empty, so the list shows one blank item.
                tblookup.draderexChoices = " - ;"
            End If

            Dim lookupReader As LookupDataReader
            Dim sqlReader As SQLDataReader

            ' Only one of lookupReader and sqlReader is assigned. The read loop tests sqlReader Is
            ' Nothing to choose between them.
            If tblookup.draderexChoices.Length > 0 Then
                lookupReader = New ChoicePropertyReader

                With CType(lookupReader, ChoicePropertyReader)
                    ' Delimiters are copied before Open, because Open calls AllocateTextReader,
                    ' which fills in defaults only while a delimiter is still NullChar.
                    .draderexColumnDelimiter = tblookup.draderexColumnDelimiter
                    .draderexRowDelimiter = tblookup.draderexRowDelimiter
                End With

                lookupReader.Open(tblookup.draderexChoices)
            Else

                If tblookup.TabDelimitedFileName.Length > 0 Then
                    'We have a table lookup (TBLxxxxxx.TXT or BTBxxxxxx.TXT) file name.
                    Dim strTableLookupFile As String = ValidateTableLookupFile(tblookup.TabDelimitedFileName)

                    ' ValidateTableLookupFile has already shown the error. The form is left
                    ' without rows and without the layout and sizing steps below.
                    If String.IsNullOrEmpty(strTableLookupFile) Then
                        Exit Sub
                    Else
                        ' The resolved path is written back, so the title code below and later
                        ' loads use the file that was actually found.
                        tblookup.TabDelimitedFileName = strTableLookupFile

                        lookupReader = New TabDelimitedFileReader
                        lookupReader.Open(strTableLookupFile)
                    End If
                Else
                    'We have an SQL statement to execute to obtain the lookup data.
                    sqlReader = New SQLDataReader
                    ' SQLDataReader loads the whole result into a DataTable here. Its column names
                    ' become the list headers.
                    sqlReader.Open(tblookup.draderexSQLStatement)
                End If
            End If

            ' Titles a table-file lookup from its file name: the first three characters choose
            ' Central or Bulk, and the next three are appended. TBLABC_01.TXT gives "Central Table
            ' ABC". A caption read by Open is then appended after " -".
            If tblookup.TabDelimitedFileName.Length >= 6 Then
                Dim LookupFileName As String = System.IO.Path.GetFileName(tblookup.TabDelimitedFileName)
                Dim FilePrefixName As String = LookupFileName.Substring(0, 3).ToUpper
                Dim FileMiddleName As String = LookupFileName.Substring(3, 3).ToUpper

                If FilePrefixName.Equals("TBL") Then
                    Me.Text = "Central Table " & FileMiddleName
                ElseIf FilePrefixName.Equals("BTB") Then
                    Me.Text = "Bulk Table " & FileMiddleName
                End If

                If Not lookupReader.Caption.Equals(String.Empty) Then
                    Me.Text = Me.Text & " -" & lookupReader.Caption.TrimEnd
                End If
            ElseIf tblookup.draderexSQLStatement.Length > 0 Then
                If tblookup.draderexCaption.Length > 0 Then
                    Me.Text = tblookup.draderexCaption
                Else

                End If
            ElseIf tblookup.draderexCaption.Length > 0 Then
                Me.Text = tblookup.draderexCaption.TrimEnd
            End If

            Dim strRowData As String()
            Dim blnFirstLineRead As Boolean = True
            Dim marrHeaders() As ColumnHeader
            Dim lviNew As ListViewItem
            Dim marrItems() As ListViewItem

            ' Reads until the reader returns Nothing. For file and choice readers the first record
            ' is the header row and becomes column headers only. SQL rows are all data, because
            ' their headers come from HeaderCols.
            Do
                If sqlReader Is Nothing Then
                    strRowData = lookupReader.ReadNextRecord
                Else
                    strRowData = sqlReader.ReadNextRecord
                End If

                If strRowData Is Nothing Then
                    ' Obviously, there are no more records.
                    ' This includes only have a header record.

                    Exit Do
                Else
                    ' Trim any trailing spaces from
                    ' each column of data.
                    For intIndex As Integer = 0 To strRowData.Length - 1
                        ' Only trailing spaces are removed; leading spaces stay in the item text
                        ' and the column headers.
                        strRowData(intIndex) = strRowData(intIndex).TrimEnd
                    Next
                End If

                ' Evaluated before blnFirstLineRead is cleared, so it is True for exactly the
                ' first record of a file or choice reader and never for SQL.
                Dim blnHeaderRow As Boolean = blnFirstLineRead AndAlso sqlReader Is Nothing
                If blnFirstLineRead Then
                    blnFirstLineRead = False

                    ' First Line Read
                    If Not (sqlReader Is Nothing) Then
                        ' An SQL result with no columns yields no headers, leaving marrHeaders as
                        ' Nothing.
                        If sqlReader.HeaderCols.Length > 0 Then
                            ' Set caption with 1st column of header.
                            If tblookup.draderexCaption.Length = 0 Then
                                ' The title becomes the first column's header plus " Lookup", for
                                ' example "State Name Lookup", unless draderexCaption is set.
                                Me.Text = sqlReader.HeaderCols(0) & " Lookup"
                            End If

                            ' Write all columns to list box
                            For intIndex As Integer = 0 To sqlReader.HeaderCols.Length - 1
                                Dim lch As New ColumnHeader

                                lch.Text = sqlReader.HeaderCols(intIndex)
                                lch.TextAlign = HorizontalAlignment.Left

                                If IsNothing(marrHeaders) Then
                                    ReDim marrHeaders(0)
                                Else
                                    ' ReDim Preserve to the current Length adds exactly one slot,
                                    ' which the next statement fills. The header and item arrays
                                    ' grow this way, one element at a time.
                                    ReDim Preserve marrHeaders(marrHeaders.Length)
                                End If

                                marrHeaders(marrHeaders.Length - 1) = lch
                            Next
                        End If
                    Else
                        ' Write all columns to list box for 1st line. Don't use these columns for the caption.
                        If strRowData.Length > 0 Then
                            For intIndex As Integer = 0 To strRowData.Length - 1
                                Dim lch As New ColumnHeader

                                lch.Text = strRowData(intIndex)
                                lch.TextAlign = HorizontalAlignment.Left

                                If IsNothing(marrHeaders) Then
                                    ReDim marrHeaders(0)
                                Else
                                    ReDim Preserve marrHeaders(marrHeaders.Length)
                                End If

                                marrHeaders(marrHeaders.Length - 1) = lch
                            Next
                        End If
                    End If

                End If

                If Not blnHeaderRow Then
                    If strRowData.Length > 0 Then
                        'The strRowData array includes the item description data.
                        lviNew = New ListViewItem(strRowData(0))

                        If Not (lviNew Is Nothing) Then
                            If IsNothing(marrItems) Then
                                ReDim marrItems(0)
                            Else
                                ReDim Preserve marrItems(marrItems.Length)
                            End If

                            ' Assign the ListViewItem to the array.
                            marrItems(marrItems.Length - 1) = lviNew

                            ' Append any subitems/column elements to the listviewitem 
                            ' element.
                            For intIndex As Integer = 1 To strRowData.Length - 1
                                lviNew.SubItems.Add(strRowData(intIndex))
                            Next
                        End If
                    End If
                End If
            Loop

            'Load the column headers and the item data used by the first
            'draderexLookupSelector
            marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).InitializeListView(marrHeaders, marrItems, 1, Nothing)

            If tblookup.draderexMultipleSelection Then

                'Load colum headers into selected item DRADEREXLookupSelector
                If Not IsNothing(marrHeaders) Then
                    For intIndex As Integer = 0 To marrHeaders.Length - 1
                        ' The selected list gets cloned headers instead of the ColumnHeader
                        ' objects already handed to the primary selector.
                        marrHeaders(intIndex) = CType(marrHeaders(intIndex).Clone, ColumnHeader)
                    Next
                End If

                ' The selected list starts with no items. Items reach it only through the move
                ' methods and CopyFromAssistorTextBox.
                marrLookupSelector(1).InitializeListView(marrHeaders, Nothing, 31, marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX))
                marrLookupSelector(1).LayoutTextBoxes()

                ' Create labels.
                ReDim marrLabels(1)
                ' The labels are created here, before LayoutChildren runs, because LayoutChildren
                ' reads marrLabels(0).Height to place both lists below them.
                marrLabels(0) = New Label
                marrLabels(1) = New Label
                For intIndex As Integer = 0 To marrLabels.Length - 1
                    With marrLabels(intIndex)
                        .Font = Font
                        .TextAlign = ContentAlignment.MiddleCenter
                        If intIndex = 0 Then
                            .Text = "Available Items"
                        Else
                            .Text = "Selected Items"
                        End If
                    End With

                    Controls.Add(marrLabels(intIndex))

                Next
            End If

            ' Layout controls and size form.
            LayoutChildren()
            ' Set True again so the Resize events raised by the ClientSize changes below neither
            ' lock the width nor enforce MinHeight yet.
            bSetupMode = True

            ' MinHeight is read from button positions, so it must be computed after LayoutChildren
            ' has placed them and before SetFormHeight uses it.
            If tblookup.draderexMultipleSelection Then
                'Change the minHeight to the lowest point on the form = the lowest
                'command button.
                MinHeight = marrButtons(ButtonIndex.RemoveAll).Bottom + 10
            Else
                MinHeight = mbtnCancel.Bottom + 10
            End If

            ' Width is sized first. SetFormWidth also captures mNeededWidth, and SetFormHeight
            ' keeps the client width it leaves.
            SetFormWidth()
            SetFormHeight()
            ' Applies draderexShowColumnHeaders to the newly built lists. Later changes arrive
            ' through the draderexShowColumnHeadersChanged handler.
            UpdateColumnHeaders(Nothing)

            ' Stretches the lists to the final client height before resize locking resumes.
            SetHeightLookupSelectors()

            bSetupMode = False

            ' Init text.
            DRADEREXLookupSelector_ListViewSelectionChanged(Nothing)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm:LoadDataToForm (part 2).", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes the three AddHandler calls that LoadDataToForm made for the selector in this slot.
    ''' </summary>
    Private Sub RemoveLookupSelectorEventHandlers(ByVal intIndex As Integer)
        ' Remove DRADEREXLookupSelector Event Handlers.
        With marrLookupSelector(intIndex)
            RemoveHandler .ListViewDoubleClick, AddressOf DRADEREXLookupSelector_ListViewDoubleClick
            RemoveHandler .ListViewSelectionChanged, AddressOf DRADEREXLookupSelector_ListViewSelectionChanged
            RemoveHandler .ListViewSpaceKeyPress, AddressOf DRADEREXLookupSelector_ListViewSpaceKeyPress
        End With
    End Sub

    ''' <summary>
    ''' Removes the single Click handler that LoadDataToForm attached for this ButtonIndex slot.
    ''' </summary>
    Private Sub RemoveButtonEventHandler(ByVal intIndex As Integer)
        ' Remove the button Click Event Handler.
        With marrButtons(intIndex)
            Select Case intIndex
                Case ButtonIndex.AddSelected
                    RemoveHandler .Click, AddressOf AddSelectedButton_Click
                Case ButtonIndex.AddAll
                    RemoveHandler .Click, AddressOf AddAllButton_Click
                Case ButtonIndex.RemoveSelected
                    RemoveHandler .Click, AddressOf RemoveSelectedButton_Click
                Case ButtonIndex.RemoveAll
                    RemoveHandler .Click, AddressOf RemoveAllButton_Click
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Resolves a table lookup path to an existing, non-empty file and returns its full path, or
    ''' Nothing. Errors, including the empty and missing cases thrown below, are shown with
    ''' GarreFenDlg here and never reach the caller. Empty files met on the way are deleted.
    ''' </summary>
    Friend Function ValidateTableLookupFile(ByVal FileToValidate As String) As String
        ' These flags choose the message thrown when no usable file is found. When both apply, the
        ' empty-file message takes precedence.
        Dim blnEmptyFile As Boolean = False
        Dim blnNonExistentFile As Boolean = True
        Dim LookupFileName As String = Nothing
        Try
            Dim LookupFileWoutSeqNum As String

            'Start with the THIS version of the table lookup file.
            Dim ControlFileName As String = System.IO.Path.GetFileName(FileToValidate).ToUpper

            'Check for the "_" in the correct posiion.
            If Not (ControlFileName.StartsWith("TBL") OrElse ControlFileName.StartsWith("BTB")) OrElse
                   ControlFileName.IndexOf("_") <> 6 Then
                'Check the file as it was specified.
                Dim fiTarget As New FileInfo(FileToValidate)
                ' Path used as given: an existing empty file is deleted and reported as empty, and
                ' an absent one is reported as not found.
                If fiTarget.Exists Then
                    blnNonExistentFile = False
                    If fiTarget.Length = 0 Then
                        blnEmptyFile = True
                        LookupFileName = Nothing
                        Try
                            File.Delete(FileToValidate)
                        Catch
                        End Try
                    Else
                        LookupFileName = FileToValidate
                        blnEmptyFile = False
                    End If
                Else
                    blnNonExistentFile = True
                    LookupFileName = Nothing
                End If
            Else
                ' Names starting with TBL or BTB, with an underscore at index 6, have a
                ' six-character stem. The directory is searched for any file with that stem, so
                ' TBLABC_07.TXT can resolve to TBLABC_08.TXT if only that one exists.
                LookupFileWoutSeqNum = ControlFileName.Substring(0, 6)

                Dim dirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(Path.GetDirectoryName(FileToValidate))
                Dim marrFiles() As IO.FileInfo = dirInfo.GetFiles(LookupFileWoutSeqNum & "*", IO.SearchOption.TopDirectoryOnly)

                Dim fiLookup As FileInfo
                For intIndX As Integer = 0 To marrFiles.Length - 1
                    fiLookup = marrFiles(intIndX)
                    ' Compares against the upper-cased stem, so only names whose first six
                    ' characters are upper-case in the directory listing are accepted.
                    If fiLookup.Name.Substring(0, LookupFileWoutSeqNum.Length) = LookupFileWoutSeqNum Then
                        blnNonExistentFile = False
                        ' Each non-empty match overwrites LookupFileName, so with several matches
                        ' the last one in GetFiles order is returned. Empty matches are deleted
                        ' along the way.
                        If fiLookup.Length > 0 Then
                            LookupFileName = fiLookup.FullName
                            blnEmptyFile = False
                        Else
                            blnEmptyFile = True
                            Try
                                File.Delete(fiLookup.FullName)
                            Catch
                            End Try
                        End If
                    End If
                Next
            End If

            ' The exceptions thrown here go straight to the Catch below, which shows them and
            ' returns Nothing.
            If LookupFileName Is Nothing Then
                Dim strMessage As String = vbCrLf & vbCrLf &
                    "Before trying this lookup again, click the ""refresh lookkup tables"" toolbar button near " &
                    "the top of the screen or exit then restart this menu option so that the server " &
                    "will resend the file."
                If blnEmptyFile Then
                    Throw New System.Exception(
                        "The server supplied lookup file " & FileToValidate & " is empty and has been deleted." & strMessage)
                ElseIf blnNonExistentFile Then
                    Throw New System.Exception(
                        "The server specified lookup file " & FileToValidate & " was not found." & strMessage)
                End If
            Else
                'Use a valid file name.
                Return LookupFileName
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexLookupForm:ValidateTableLookupFile.", ex)
            Return Nothing
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Sizes the client area to end just past the right-most control and remembers the resulting
    ''' outer Width. The gap is 0.5 percent of the screen width. On a 1366-pixel screen 6.83 rounds
    ''' to 7. In multi-select mode half of that, 3.5, is converted to Integer with banker's
    ''' rounding, giving 4.
    ''' </summary>
    Private Sub SetFormWidth()
        Try
            Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)
            'Make the gap a half percent
            Dim intHalfGap As Integer = Convert.ToInt32(Screen.FromControl(Me).Bounds.Width * 0.005)
            If tblookup.draderexMultipleSelection Then
                'Side Note:  The half of the gap moves 1/4% more to the right.
                Dim intFourthGap As Integer = (intHalfGap * 0.5)
                ClientSize = New Size(marrLookupSelector(1).Right + intFourthGap, ClientSize.Height)
            Else
                ' Single select: the list's right edge, then a gap, the OK button column, and
                ' another gap. This matches LayoutChildren, which puts OK one gap right of the
                ' list.
                ClientSize = New Size(marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).Right + mbtnOK.Width + (2 * intHalfGap), ClientSize.Height)
            End If

            ' Width rather than ClientSize.Width, so the borders are included when the Resize
            ' handler restores it.
            mNeededWidth = Width

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexLookupForm:SetFormWidth", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Positions the lists and buttons from the screen-based gap and the OK button's height. It
    ''' sets positions only; list heights come later from SetHeightLookupSelectors. In multi-select
    ''' mode it places the labels and available list, then OK and Cancel, then the move buttons
    ''' stacked under Cancel, then the selected list to the right of that column.
    ''' </summary>
    Private Sub LayoutChildren()
        ' Vertical spacing between stacked buttons, 40 percent of OK's height. With a 40-pixel OK
        ' button the spacing is 16 and each move button is 24 tall, so successive button tops step
        ' by 40.
        Dim intZeroPos As Integer = CInt(mbtnOK.Height * 0.4)
        Dim btn As Button
        Try
            ' Layout buttons.
            Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)
            Dim intGap As Integer = Convert.ToInt32(Screen.FromControl(Me).Bounds.Width * 0.005)
            ' Half the gap becomes the left margin of the available list.
            Dim intHalfGap As Integer = (intGap * 0.5)
            Dim intTop As Integer

            If tblookup.draderexMultipleSelection Then
                If Not (marrLabels Is Nothing) Then
                    ' Position for labels.
                    intTop = marrLabels(0).Height

                    ' The lists start below the labels, and each label copies its list's left edge
                    ' and width.
                    With marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX)
                        .Top = intTop
                        .Left = intHalfGap

                        ' The label width has to follow the textbox width.
                        marrLabels(0).Left = .Left
                        marrLabels(0).Width = .Width
                    End With
                End If
            Else
                ' Set the button positions (just set available textbox positions) if not
                ' multi-selection.
                intTop = 0
                With marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX)
                    .Top = intTop
                    .Left = intHalfGap
                End With

                With mbtnOK
                    .Left = marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).Right + intGap
                End With

                With mbtnCancel
                    ' Cancel shares OK's left edge, one gap right of the list.
                    .Left = mbtnOK.Left
                End With
            End If

            If tblookup.draderexMultipleSelection Then
                ' Position to put ok/cancel buttons.
                Dim intOKCancelLeft, intOKCancelTop As Integer

                ' Position for OK/Cancel buttons.
                intOKCancelTop = mbtnCancel.Bottom + intZeroPos

                ' Get the OK/Cancel left position.
                intOKCancelLeft = marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).Right + intGap
                ' OK and Cancel sit one gap to the right of the available list. The move buttons
                ' stack under Cancel at that same left edge and take OK's width.
                With mbtnOK
                    .Left = intOKCancelLeft
                End With

                With mbtnCancel
                    .Left = intOKCancelLeft
                End With

                ' Write to controls dimensions.
                For Each btn In marrButtons
                    With btn
                        .Top = intOKCancelTop
                        .Left = intOKCancelLeft
                        .Width = mbtnOK.Width
                        ' Sixty percent of OK's height, converted to Integer. A 40-pixel OK button
                        ' gives 24.
                        .Height = mbtnOK.Height * 0.6
                    End With

                    ' Increment the buttons top position.
                    intOKCancelTop = intOKCancelTop + btn.Height + intZeroPos
                Next

                ' Layout the selected items textbox.
                With marrLookupSelector(1)
                    .Top = intTop
                    ' Adding the distance from the available list to the button column places the
                    ' selected list the same distance to the right of the buttons.
                    .Left = marrButtons(0).Right + marrButtons(0).Left - marrLookupSelector(0).Right
                    .Width = marrLookupSelector(0).Width
                    ' Same size as the available list. The height is corrected afterwards by
                    ' SetHeightLookupSelectors.
                    .Height = marrLookupSelector(0).Height

                    ' The label width has to follow the textbox width.
                    If Not (marrLabels Is Nothing) Then
                        marrLabels(1).Left = .Left
                        marrLabels(1).Width = .Width
                    End If
                End With
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexLookupForm:LayoutChildren", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the client area tall enough to show every row of the available list. It adds a bottom
    ''' margin of the list's Left plus 5 and never goes below MinHeight. With Top 20, a needed list
    ''' height of 300 and Left 5, the result is 320 + 10 = 330.
    ''' </summary>
    Private Sub SetFormHeight()
        Try
            ' Set height of screen.
            Dim intAvailHeight As Integer
            Dim intLookupSelHeight As Integer
            Dim intHeight As Integer

            intLookupSelHeight = marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).Top + marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).GetMinHeightToShowAllData
            intAvailHeight = marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).Left + 5

            ' Get minimum screen height.
            intHeight = intLookupSelHeight + intAvailHeight
            If intHeight < MinHeight Then
                intHeight = MinHeight
            End If

            With marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX)
                ClientSize = New Size(ClientSize.Width, intHeight)
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexLookupForm:SetFormHeight", ex)
        End Try
    End Sub

#End Region

#Region "Form-Level Event Handlers"
    ''' <summary>
    ''' In multi-select mode the selected codes go into a fixed-width buffer of
    ''' draderexMaxCodeSelections slots, each draderexCodeSelectionLength characters wide. Codes are
    ''' right-padded, unused slots are blank, and the slots are sorted and then joined. A maximum of
    ''' 3 and length 4 with codes B and AA give slots "B   ", "AA  " and "    ", 12 characters in
    ''' all. A code longer than its slot is kept whole. In single-select mode the highlighted code
    ''' is copied instead. The form hides afterwards in both modes, even if nothing was chosen.
    ''' </summary>
    Private Sub ProcessEnterKey()

        Dim intIndex, iCount As Integer

        Try
            Try
                Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)

                ' Handle the multi-selection case.
                If tblookup.draderexMultipleSelection Then

                    ' Get items.
                    Dim marrSelectedItems() As ListViewItem = marrLookupSelector(1).GetListViewItems
                    ' The add paths keep the selected count at or below draderexMaxCodeSelections,
                    ' so each selected item has a slot.
                    If Not IsNothing(marrSelectedItems) Then
                        ' Get receiving string from DRADEREXTextBox.
                        ' Assumes that tblookup.draderexMultipleSelection = True.
                        ' Get to string array.
                        Dim strarrIndex(tblookup.draderexMaxCodeSelections - 1) As String

                        ' Check if available objects less than maximum.
                        ' Place empty spaces.
                        For iCount = marrSelectedItems.Length To strarrIndex.Length - 1 Step 1
                            ' Slots after the last selected item are filled with blanks of the
                            ' slot width. When the selected count equals the maximum, this loop
                            ' does not run.
                            strarrIndex(iCount) = Space(tblookup.draderexCodeSelectionLength)
                        Next

                        ' Fill available space with names in
                        ' string array.
                        For intIndex = 0 To marrSelectedItems.Length - 1
                            ' The code is trimmed before padding, so " AB " with a slot length of
                            ' 4 becomes "AB  ".
                            strarrIndex(intIndex) = marrSelectedItems(intIndex).Text.Trim
                            Dim intPadLength As Integer = tblookup.draderexCodeSelectionLength - strarrIndex(intIndex).Length

                            If intPadLength > 0 Then
                                strarrIndex(intIndex) += Space(intPadLength)
                            End If
                        Next

                        ' Sort string before writing.
                        ' MUST WRITE TO THE TEXTBUFFER PROPERTY.
                        Array.Sort(strarrIndex)

                        ' MapTextBuffer is switched off before draderexTextBuffer is assigned.
                        ' CopyMultipleSelectionLookupTextToAssistorTextBox then derives the
                        ' display text from that buffer.
                        tblookup.MapTextBuffer = False
                        tblookup.draderexTextBuffer = String.Join("", strarrIndex)
                        CopyMultipleSelectionLookupTextToAssistorTextBox(tblookup)

                        ' The auto-enter event is raised after the text is set, both here and when
                        ' the selection was emptied.
                        If tblookup.draderexAutoEnterField Then
                            tblookup.AutoEnterRaiseEvent()
                        End If
                    Else    ' Indication of delete all selected items.
                        ' No selected items: the buffer becomes maximum-times-length spaces, which
                        ' the copy method turns into a cleared text box.
                        tblookup.draderexTextBuffer = Space(tblookup.draderexCodeSelectionLength * tblookup.draderexMaxCodeSelections)
                        Call CopyMultipleSelectionLookupTextToAssistorTextBox(tblookup)

                        If tblookup.draderexAutoEnterField Then
                            tblookup.AutoEnterRaiseEvent()
                        End If
                    End If
                Else
                    ' Single-select mode copies only the highlighted item. With nothing
                    ' highlighted, the text box is left as it was and the form still hides.
                    CopyLookupTextToAssistorTextBox()
                End If

                ' Hide self.
                Hide()

            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.ProcessEnterKey.", ex)
            End Try
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Turns the slot buffer back into display text. Each slot is trimmed and the codes are joined
    ''' with single spaces, stopping after draderexMaxCodeSelections slots. "AA  B   " with length 4
    ''' becomes "AA B". A buffer of only spaces clears the text box.
    ''' </summary>
    Public Sub CopyMultipleSelectionLookupTextToAssistorTextBox(tblookup As draderexLookupTextBox)
        Try
            Dim strSelectedCodes As String = tblookup.draderexTextBuffer

            ' A buffer of only whitespace clears the box instead of producing empty codes.
            If strSelectedCodes.Trim.Equals(String.Empty) Then
                tblookup.Clear()
            Else
                Dim iCount As Integer = tblookup.draderexMaxCodeSelections
                Dim intRemainingChars As Integer = strSelectedCodes.Length
                Dim sb As StringBuilder = New StringBuilder()

                ' Reads slot by slot from the front, starting each slot at Length minus the
                ' characters still unread. If a slot that is still read runs past the end of the
                ' buffer, Substring throws and the Catch shows the error.
                While intRemainingChars > 0 And iCount > 0

                    If sb.Length > 0 Then
                        sb.Append(" "c)
                    End If

                    sb.Append(strSelectedCodes.Substring(strSelectedCodes.Length - intRemainingChars, tblookup.draderexCodeSelectionLength).Trim)
                    intRemainingChars -= tblookup.draderexCodeSelectionLength
                    iCount -= 1
                End While

                CType(tblookup, TextBox).Text = sb.ToString
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexLookupForm:CopyMultipleSelectionLookupTextToAssistorTextBox", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the highlighted item's text, which is column 0 of its row, into the text box and
    ''' marks the field changed. With nothing highlighted, no change is made and no auto-enter event
    ''' is raised.
    ''' </summary>
    Private Sub CopyLookupTextToAssistorTextBox()
        Try
            Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)
            Dim lviSelected As ListViewItem = marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).GetListViewSelectedItem

            If Not IsNothing(lviSelected) Then
                CType(tblookup, TextBox).Text = lviSelected.Text
                tblookup.draderexFieldChanged = True

                If tblookup.draderexAutoEnterField Then
                    tblookup.AutoEnterRaiseEvent()
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexLookupForm:CopyLookupTextToAssitorTextBox", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each activation puts focus back in the available list.
    ''' </summary>
    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        MyBase.OnActivated(e)

        Try
            If Visible Then
                marrLookupSelector(0).SetInitialFocus()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.OnActivated.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Escape is checked first. The '&gt;' and '&lt;' keys are intercepted only in multi-select
    ''' mode, where KeyPreview is on, and are marked handled so the list does not also receive them.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)

        Try
            If e.KeyChar.Equals(Convert.ToChar(System.Windows.Forms.Keys.Escape)) Then
                ' Receiving form wants to handle the escape key.
                If Not mblnFormHandlesEscapeKey Then
                    Exit Sub
                Else
                    ' Hide self.
                    Hide()
                    e.Handled = True
                End If

            ElseIf CType(AssistorTextBox, draderexLookupTextBox).draderexMultipleSelection Then
                If e.KeyChar.Equals(">"c) Then
                    ' Handle AddSelected.
                    AddSelectedItem()
                    e.Handled = True
                ElseIf e.KeyChar.Equals("<"c) Then
                    ' Handle RemoveSelected.
                    RemoveSelectedItem()
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.OnKeyPress.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides column headers in each list to match draderexShowColumnHeaders.
    ''' LoadDataToForm calls it directly with Nothing, and the text box's event calls it afterwards;
    ''' the argument is never read.
    ''' </summary>
    Private Sub UpdateColumnHeaders(ByVal e As System.EventArgs)
        ' Read from textbox property.
        Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)
        ' Set textbox property.
        marrLookupSelector(PRIMARY_LOOKUP_SELECTOR_INDEX).ShowListViewColumnHeaders(tblookup.draderexShowColumnHeaders)
        If tblookup.draderexMultipleSelection Then
            marrLookupSelector(1).ShowListViewColumnHeaders(tblookup.draderexShowColumnHeaders)
        End If
    End Sub

    ''' <summary>
    ''' Copies the text box's fore and back colors to each TextBox placed directly inside a lookup
    ''' selector. Controls nested deeper than that are not visited.
    ''' </summary>
    Friend Sub UpdateEnvironmentColors()
        Try
            For Each ctlTemp As Control In Controls
                If TypeOf ctlTemp Is DRADEREXLookupSelector Then
                    ' From DRADEREXLookupSelector, enumerate the controls.
                    For Each ctlDRADEREXLookupSelector As Control In ctlTemp.Controls
                        If TypeOf ctlDRADEREXLookupSelector Is TextBox Then
                            ctlDRADEREXLookupSelector.ForeColor = CType(AssistorTextBox, draderexLookupTextBox).ForeColor
                            ctlDRADEREXLookupSelector.BackColor = CType(AssistorTextBox, draderexLookupTextBox).BackColor
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in UpdateEnvironmentColors.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' True only when the available list has a highlighted item and the selected list has room,
    ''' meaning it is empty or holds fewer than draderexMaxCodeSelections items. With a maximum of 3
    ''' and 3 selected, it returns False. Nothing from the Catch converts to False.
    ''' </summary>
    Private Function ItemSelectable(Optional tblookup As draderexLookupTextBox = Nothing) As Boolean
        Try
            Dim marrSelectedItems() As ListViewItem = marrLookupSelector(1).GetListViewItems

            If Not IsNothing(marrLookupSelector(0).GetListViewSelectedItem) Then
                ' Multi-selection Lookup Field Type.
                If IsNothing(marrSelectedItems) Then
                    Return True
                End If

                ' The text box parameter is optional so callers that already hold it can pass it
                ' in; otherwise AssistorTextBox is cast here.
                If IsNothing(tblookup) Then
                    tblookup = CType(Me.AssistorTextBox, draderexLookupTextBox)
                End If

                If tblookup.draderexMaxCodeSelections > marrSelectedItems.Length Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexLookupForm:ItemSelectable", ex)
            Return Nothing
        End Try

    End Function

#End Region

#Region "Button Event Procedures"
    ''' <summary>
    ''' After the move, the available list highlights its next item, so repeated clicks add
    ''' consecutive rows.
    ''' </summary>
    Private Sub AddSelectedButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Add selected item.
            AddSelectedItem()

            ' Select next listview item.
            marrLookupSelector(0).SelectNextListViewItem()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.AddSelectedButton_Click.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the '&gt;' button, the '&gt;' key, double click, space and
    ''' CopyFromAssistorTextBox. ItemSelectable applies the draderexMaxCodeSelections limit for all
    ''' of them.
    ''' </summary>
    Private Sub AddSelectedItem()
        Try
            ' Add selected item to selected window from
            ' available window. Decide if item is selected.
            Dim lviSelected As ListViewItem = marrLookupSelector(0).GetListViewSelectedItem

            If Not IsNothing(lviSelected) Then
                If ItemSelectable() Then
                    ' Remove from left, add to right.
                    marrLookupSelector(0).RemoveListViewItem(lviSelected)
                    marrLookupSelector(1).AddListViewItem(lviSelected)
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.AddSelectedItem.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every available item at once without checking the limit itself. The button is enabled
    ''' only while all of them fit, as DRADEREXLookupSelector_ListViewSelectionChanged decides.
    ''' </summary>
    Private Sub AddAllButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' Add all selected.
            Dim marrSelectedItems() As ListViewItem = marrLookupSelector(0).GetListViewItems
            If Not IsNothing(marrSelectedItems) Then
                marrLookupSelector(0).Clear()
                marrLookupSelector(1).AddListViewItems(marrSelectedItems)
            End If

            ' Update buttons.
            DRADEREXLookupSelector_ListViewSelectionChanged(Nothing)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.AddAllButton_Click.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' After the move, the selected list highlights its next item, so repeated clicks remove
    ''' consecutive rows.
    ''' </summary>
    Private Sub RemoveSelectedButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' Remove selected item.
            RemoveSelectedItem()

            ' Select next listview item.
            marrLookupSelector(1).SelectNextListViewItem()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.RemoveSelectedButton_Click.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removal has no limit; the item goes back to the end of the available list through
    ''' AddListViewItem.
    ''' </summary>
    Private Sub RemoveSelectedItem()
        Try
            ' Get the selected item on the right.
            Dim lviSelected As ListViewItem = marrLookupSelector(1).GetListViewSelectedItem

            ' Decide if item is selected.
            If Not IsNothing(lviSelected) Then
                ' Add to left and remove from right.
                marrLookupSelector(1).RemoveListViewItem(lviSelected)
                marrLookupSelector(0).AddListViewItem(lviSelected)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.RemoveSelectedItem.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' CopyFromAssistorTextBox also calls this with Nothing arguments, to empty the selected list
    ''' before preselecting codes.
    ''' </summary>
    Private Sub RemoveAllButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Remove all selected.

        Try
            ' Deal with items.
            Dim marrItems() As ListViewItem = marrLookupSelector(1).GetListViewItems

            If Not IsNothing(marrItems) Then
                marrLookupSelector(1).Clear()
                marrLookupSelector(0).AddListViewItems(marrItems)
            End If

            ' Update buttons.
            DRADEREXLookupSelector_ListViewSelectionChanged(Nothing)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.RemoveAllButton_Click.", ex)
        End Try
    End Sub
#End Region

#Region "DRADEREXLookupSelector Events"
    ''' <summary>
    ''' In multi-select mode the clicked list decides the direction: the available list adds and the
    ''' selected list removes. In single-select mode the item is copied and the form hides.
    ''' </summary>
    Private Sub DRADEREXLookupSelector_ListViewDoubleClick(ByVal sender As DRADEREXLookupSelector)
        Try
            ' If Lookup Field is single select and a LookupSelector listview is double clicked:
            ' Copy the text of the selected item from the listview to the active AssistorTextBox control.
            ' Hide self (the draderexLookupForm).
            ' If Lookup Field is multiple select, move the selected item to the other listview.

            If CType(AssistorTextBox, draderexLookupTextBox).draderexMultipleSelection Then
                If sender Is marrLookupSelector(0) Then
                    AddSelectedItem()
                Else
                    RemoveSelectedItem()
                End If
            Else
                CopyLookupTextToAssistorTextBox()

                ' Hide self.
                Hide()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.DRADEREXLookupSelector_ListViewDoubleClick.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when the list that raised the event has a highlighted item; otherwise space does
    ''' nothing.
    ''' </summary>
    Private Sub DRADEREXLookupSelector_ListViewSpaceKeyPress(ByVal sender As DRADEREXLookupSelector)
        ' Same effect as pressing enter key.
        Try
            Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)

            If Not IsNothing(sender.GetListViewSelectedItem) Then
                If tblookup.draderexMultipleSelection Then
                    If sender Is marrLookupSelector(0) Then
                        AddSelectedItem()
                    Else
                        RemoveSelectedItem()
                    End If
                Else
                    ' Copy selected text to the active Assistor TextBox control,
                    ' and hide self.
                    CopyLookupTextToAssistorTextBox()

                    ' Hide self.
                    Hide()
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.DRADEREXLookupSelector_ListViewSpaceKeyPress.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the Enabled state of the four move buttons from both lists. It does nothing in
    ''' single-select mode and ignores sender. AddAll is enabled only when every available item
    ''' fits. With a maximum of 5, 3 available and 2 selected give 5 &gt;= 5, so it is enabled; with
    ''' 3 selected, 5 &gt;= 6 fails.
    ''' </summary>
    Private Sub DRADEREXLookupSelector_ListViewSelectionChanged(ByVal sender As DRADEREXLookupSelector)
        ' Changes the enabled status of all of the command buttons.
        Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)

        Try
            If tblookup.draderexMultipleSelection Then
                ' Multiselection case.
                ' Get the selected items collection.
                Dim marrSelectedItems() As ListViewItem = marrLookupSelector(1).GetListViewItems

                ' If available selection exists then enable the AddSelected button.
                ' Read from textbox property.
                marrButtons(ButtonIndex.AddSelected).Enabled = ItemSelectable(tblookup)

                ' If available items exist then enable the AddAll button.
                Dim marrAvailableItems() As ListViewItem = marrLookupSelector(0).GetListViewItems
                If IsNothing(marrAvailableItems) Then
                    ' No items so disable.
                    marrButtons(ButtonIndex.AddAll).Enabled = False
                Else
                    If marrSelectedItems Is Nothing Then
                        If tblookup.draderexMaxCodeSelections >= marrAvailableItems.Length Then
                            marrButtons(ButtonIndex.AddAll).Enabled = True
                        Else
                            marrButtons(ButtonIndex.AddAll).Enabled = False
                        End If
                    Else
                        If tblookup.draderexMaxCodeSelections >= (marrAvailableItems.Length + marrSelectedItems.Length) Then
                            marrButtons(ButtonIndex.AddAll).Enabled = True
                        Else
                            marrButtons(ButtonIndex.AddAll).Enabled = False
                        End If
                    End If
                End If

                If Not IsNothing(marrLookupSelector(1).GetListViewSelectedItem) Then
                    ' If selected selection exists then enable the RemoveSelected button.
                    marrButtons(ButtonIndex.RemoveSelected).Enabled = True
                Else
                    marrButtons(ButtonIndex.RemoveSelected).Enabled = False
                End If

                ' If selected items exist then enable the RemoveAll button.
                marrAvailableItems = marrLookupSelector(1).GetListViewItems
                ' marrAvailableItems has just been reused to hold the selected list's items.
                If IsNothing(marrAvailableItems) Then
                    ' No items so disable.
                    marrButtons(ButtonIndex.RemoveAll).Enabled = False
                Else
                    marrButtons(ButtonIndex.RemoveAll).Enabled = True
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.DRADEREXLookupSelector_ListViewSelectionChanged.", ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The flag is set before ProcessEnterKey, which copies the selection and hides the form.
    ''' </summary>
    Private Sub mbtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnOK.Click
        mblnOKClicked = True

        ProcessEnterKey()
    End Sub

    ''' <summary>
    ''' Cancel hides without copying anything, so the text box keeps its earlier value.
    ''' </summary>
    Private Sub mbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnCancel.Click
        mblnCancelClicked = True

        Hide()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        ' MyBase.OnVisibleChanged raises VisibleChanged, so draderexLookupForm_VisibleChanged runs
        ' before the reload below.
        MyBase.OnVisibleChanged(e)

        Try
            ' When the form hides, the click flags are cleared so the next showing starts fresh.
            If Not Visible Then
                If mblnCancelClicked Then
                    mblnCancelClicked = False
                Else
                    If mblnOKClicked Then
                        mblnOKClicked = False
                    End If
                End If

                Exit Sub
            End If

            ' Every showing rebuilds the controls and reloads the data, then restores the current
            ' selection, applies colors and sets focus. CopyFromAssistorTextBox must come after
            ' the load, because it searches the freshly filled available list.
            LoadDataToForm()
            CopyFromAssistorTextBox()
            UpdateEnvironmentColors()
            If Not marrLookupSelector Is Nothing Then
                marrLookupSelector(0).SetInitialFocus()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.OnVisibleChanged.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Multi-select only. Empties the selected list, splits the text box on single spaces, and
    ''' moves each code found in the available list across through AddSelectedItem. "AA  B" splits
    ''' into AA, an empty entry that is skipped, and B. Codes not in the list are ignored, and
    ''' ItemSelectable's limit still applies.
    ''' </summary>
    Private Sub CopyFromAssistorTextBox()
        Try
            Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)

            If tblookup.draderexMultipleSelection Then
                Dim lviResult As ListViewItem
                Dim strCode As String

                ' See if tblookup's text is empty.  If it is, then don't copy
                ' code and let the LookupSelector start at the top of the list...
                RemoveAllButton_Click(Nothing, Nothing)
                strCode = CType(tblookup, TextBox).Text.Trim
                If Not strCode.Equals(String.Empty) Then
                    Dim arrCodes() As String = strCode.Split(" "c)
                    For Each code As String In arrCodes
                        If Not code.Equals(String.Empty) Then
                            lviResult = marrLookupSelector(0).FindListViewItem(code)

                            If Not IsNothing(lviResult) Then
                                ' Highlighting the found item makes it the one AddSelectedItem
                                ' moves.
                                lviResult.Selected = True
                                AddSelectedItem()
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.CopyFromAssistorTextBox.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Outside setup, the width is pinned to mNeededWidth, and the height grows by the shortfall
    ''' when the client area is below MinHeight. With MinHeight 200 and a client height of 180,
    ''' Height grows by 20. The lists are resized on every call, including during setup.
    ''' </summary>
    Private Sub draderexLookupForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        If Not bSetupMode Then
            If Width <> mNeededWidth Then
                Width = mNeededWidth
            End If

            If ClientSize.Height < MinHeight Then
                Height = Height + (MinHeight - ClientSize.Height)
            End If
        End If

        SetHeightLookupSelectors()
    End Sub

    ''' <summary>
    ''' Stretches each list down to the bottom of the client area, leaving a bottom margin equal to
    ''' the available list's Left. With a client height of 400, Top 20 and Left 5, a list gets
    ''' height 375.
    ''' </summary>
    Private Sub SetHeightLookupSelectors()
        If Not (marrLookupSelector Is Nothing) AndAlso marrLookupSelector.Length > 0 Then
            Dim intBuffer As Integer = marrLookupSelector(0).Left

            For Idx As Integer = marrLookupSelector.Length - 1 To 0 Step -1
                marrLookupSelector(Idx).Height = _
                    ClientRectangle.Height - marrLookupSelector(Idx).Top - intBuffer
            Next
        End If
    End Sub

    ''' <summary>
    ''' When the form is shown, this runs before the reload in OnVisibleChanged, so it colors and
    ''' focuses the controls of the previous load. On the first showing marrLookupSelector is still
    ''' Nothing, so the focus call is skipped.
    ''' </summary>
    Private Sub draderexLookupForm_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
        UpdateEnvironmentColors()

        ' Set focus to the first available ListViewItem within the first Available LookupSelector
        If Visible AndAlso Not marrLookupSelector Is Nothing Then
            marrLookupSelector(0).SetInitialFocus()
        End If
    End Sub

    Private Sub draderexLookupForm_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        ' Disposes the tooltip that was created with New in its field declaration.
        mToolTip.Dispose()
    End Sub

    ''' <summary>
    ''' Base reader for the file and choice sources. Open closes any previous reader, asks the
    ''' subclass for a TextReader over the data, and consumes an optional leading caption line.
    ''' ReadNextRecord then returns one string array per record, and Nothing at the end.
    ''' </summary>
    Private MustInherit Class LookupDataReader

#Region "Declarations"
        ''' <summary>
        ''' Protected so that subclasses can read the records that follow the caption line.
        ''' </summary>
        Protected mTextReader As TextReader
        Private mstrCaption As String
#End Region

#Region "Abstract Class Functions & Properties"

        ' Read the next record from the table.
        Public MustOverride Function ReadNextRecord() As String()
        Protected MustOverride Function AllocateTextReader(ByVal strData As String) As TextReader
        Protected Sub New()
            MyBase.New()
            mstrCaption = String.Empty
        End Sub

#End Region

#Region "Class Functions & Properties"
        ''' <summary>
        ''' Data that starts with ':' has a caption line, and the text after its first '-' becomes
        ''' Caption, so ":Title-States" gives "States". A '-' as the last character, or no '-' at
        ''' all, leaves Caption empty. Only FileLoadException is caught; anything else from
        ''' AllocateTextReader reaches the caller.
        ''' </summary>
        Public Sub Open(ByVal strData As String)
            ' Close if open.
            Close()

            Dim IntEndingCHr As Integer
            Dim strCaptionWline As String

            Try
                'getting file data (allocated text reader)
                mTextReader = AllocateTextReader(strData)
                With mTextReader   ' The text reader is internally generated
                    If .Peek = Convert.ToInt32(":"c) Then
                        .Read() ' remove the : from the data

                        ' Read the caption line; the caption follows the first "-".
                        strCaptionWline = .ReadLine

                        IntEndingCHr = strCaptionWline.IndexOf("-")
                        If IntEndingCHr >= 0 And IntEndingCHr < (strCaptionWline.Length - 1) Then
                            strCaptionWline = strCaptionWline.Substring(IntEndingCHr + 1)
                            mstrCaption = strCaptionWline
                        End If
                    End If
                End With
            Catch ioFileLoadException As System.IO.FileLoadException
                GarreFenDlg.ShowError("An error has occurred in draderexLookupForm.Open.", ioFileLoadException)
            End Try
        End Sub

        Public Sub Close()
            If Not IsNothing(mTextReader) Then
                mTextReader.Close()
                mTextReader = Nothing
            End If
        End Sub
        Public ReadOnly Property Caption() As String
            Get
                Return mstrCaption
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Reads a table file. Open consumes any caption line first, then each remaining line is split
    ''' on tabs into one record.
    ''' </summary>
    Private Class TabDelimitedFileReader : Inherits LookupDataReader

#Region "Class Functions & Properties"

        ''' <summary>
        ''' A line without tabs gives a one-element record, and an empty line gives one empty
        ''' string.
        ''' </summary>
        Public Overrides Function ReadNextRecord() As String()
            Dim strTemp As String
            Dim strRowData() As String
            Dim charRowDelimiter(0) As Char

            strTemp = mTextReader.ReadLine
            If strTemp Is Nothing Then
                ReadNextRecord = Nothing
            Else
                charRowDelimiter(0) = ControlChars.Tab
                strRowData = strTemp.Split(charRowDelimiter)
                ReadNextRecord = strRowData
            End If
        End Function

        ''' <summary>
        ''' Reads the whole file into memory with FileShare.Read and validates it, retrying on any
        ''' failure. Content shorter than 16 characters, or without DESCRIPTION in any letter case,
        ''' counts as incomplete. Failures 1 to 4 each sleep 100 ms and retry. The fifth deletes the
        ''' file and throws with the last error, so at most five attempts are made.
        ''' </summary>
        Protected Overrides Function AllocateTextReader(ByVal FileName As String) As IO.TextReader
            Dim intRetryCounter As Integer

            While True
                Try
                    Dim strFileStream As New System.IO.FileStream(FileName, IO.FileMode.Open,
                        IO.FileAccess.Read, IO.FileShare.Read)
                    Dim sr As New IO.StreamReader(strFileStream)
                    Dim strAllocatedBuffer As String = sr.ReadToEnd

                    ' The stream is closed before the content check, so an incomplete file is not
                    ' held open while the next attempt reopens it or the last one deletes it.
                    sr.Close()

                    'If incomplete (either too short or missing the header line) then throw an error
                    Dim Status As Integer = If(
                        strAllocatedBuffer.Length >= 16 AndAlso strAllocatedBuffer.ToUpper.Contains("DESCRIPTION"),
                        0, 1)
                    If Status Then
                        Throw New System.Exception("The lookup file is incomplete. Content=" & strAllocatedBuffer & "<--")
                    End If

                    ' Eliminate any exception handling if everything goes well.
                    Dim stringLookupReader As IO.TextReader
                    ' The returned reader works on the in-memory copy, so the file stays closed
                    ' while records are read.
                    stringLookupReader = New IO.StringReader(strAllocatedBuffer)

                    Return stringLookupReader
                Catch Ex As Exception
                    intRetryCounter += 1
                    If intRetryCounter < 5 Then
                        Sleep(100) 'wait for .1 second and retry
                    Else
                        'If not successfully read after multiple attempts,
                        'delete the file.
                        Try
                            System.IO.File.Delete(FileName)
                        Catch
                        End Try
                        Throw New System.Exception(
                            "The Lookup File " & Path.GetFileName(FileName) &
                            " could not be processed and has been deleted. Try closing/restarting the menu option so that the server will resend the lookup file. " &
                            "The specific error is " & Ex.ToString
                        )
                    End If
                End Try
            End While
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Reads rows from the draderexChoices string, using the configured or default delimiters.
    ''' </summary>
    Private Class ChoicePropertyReader : Inherits LookupDataReader

#Region "Declarations"
        Private mColumnDelimiter As Char
        Private mRowDelimiter As Char
        ''' <summary>
        ''' The rows are split once in AllocateTextReader, and ReadNextRecord walks them with
        ''' mRowIdx. The text reader only serves Open's caption check.
        ''' </summary>
        Private mRows() As String
        Private mRowIdx As Integer
        ''' <summary>
        ''' -1 until the first row, which is the inserted Code/Description header, fixes the column
        ''' count for all later rows.
        ''' </summary>
        Private mColCount As Integer = -1

#End Region

#Region "Constructor"
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Class Functions & Properties"

        <Description("The column delimiter to use."),
         Browsable(False)>
        Public Property draderexColumnDelimiter As Char
            Get
                Return mColumnDelimiter
            End Get
            Set(value As Char)
                mColumnDelimiter = value
            End Set
        End Property

        <Description("The Row delimiter to use."),
         Browsable(False)>
        Public Property draderexRowDelimiter As Char
            Get
                Return mRowDelimiter
            End Get
            Set(value As Char)
                mRowDelimiter = value
            End Set
        End Property

        ''' <summary>
        ''' Splits the next row on the column delimiter. Fields beyond the column count are joined
        ''' back into the last column, so with two columns "A-Alpha-Beta" gives "A" and
        ''' "Alpha-Beta". A row with fewer fields is returned short. While the column delimiter is
        ''' NullChar, the row is skipped and Nothing is returned.
        ''' </summary>
        Public Overrides Function ReadNextRecord() As String()
            Try
                If IsNothing(mRows) Or mRowIdx = mRows.Length Then
                    Return Nothing
                End If
                If Not mColumnDelimiter.Equals(ControlChars.NullChar) Then
                    Dim strarrRecord() As String = mRows(mRowIdx).Split(mColumnDelimiter)
                    If mColCount = -1 Then
                        mColCount = strarrRecord.Length
                    End If
                    If strarrRecord.Length > mColCount Then
                        Dim strarrColumns(mColCount - 1) As String
                        Array.Copy(strarrRecord, 0, strarrColumns, 0, mColCount)
                        For idx As Integer = mColCount To strarrRecord.Length - 1
                            strarrColumns(mColCount - 1) += mColumnDelimiter & strarrRecord(idx)
                        Next
                        strarrRecord = strarrColumns
                    End If
                    ReadNextRecord = strarrRecord
                End If
                mRowIdx += 1
                Return ReadNextRecord
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in draderexLookupForm:ReadNextRecord.", ex)
            Finally

            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Chooses delimiters, prepends a header row and splits the rows. If either delimiter is
        ''' NullChar, both are replaced: data containing a tab uses tab and carriage return, and
        ''' other data uses '-' and ';'. "A-Alpha;B-Beta;" becomes the rows "Code-Description",
        ''' "A-Alpha" and "B-Beta", because the trailing ';' is dropped.
        ''' </summary>
        Protected Overrides Function AllocateTextReader(ByVal strData As String) As TextReader
            Try
                If (strData.Length > 0) Then
                    If mRowDelimiter.Equals(ControlChars.NullChar) Or mColumnDelimiter.Equals(ControlChars.NullChar) Then
                        'assign default choice delimiters
                        If strData.IndexOf(ControlChars.Tab) > -1 Then
                            mColumnDelimiter = ControlChars.Tab
                            mRowDelimiter = ControlChars.Cr
                        Else
                            mColumnDelimiter = "-"c
                            mRowDelimiter = ";"c
                        End If
                    End If
                    ' For non-empty data this header comes first, so the reader that Open inspects
                    ' starts with 'C'. A ':' caption line in the choices is therefore never read,
                    ' and Caption stays empty.
                    strData = strData.Insert(0, "Code" & mColumnDelimiter & "Description" & mRowDelimiter)

                    'ignore trailing row delimiter (if any)
                    If strData.EndsWith(mRowDelimiter) Then
                        strData = strData.Substring(0, strData.Length - 1)
                    End If
                End If
                ' Empty data with no row delimiter set falls back to splitting on carriage return,
                ' or on ';' when there is none.
                If Not mRowDelimiter.Equals(ControlChars.NullChar) Then
                    mRows = strData.Split(mRowDelimiter)
                Else
                    If strData.IndexOf(ControlChars.Cr) > -1 Then
                        mRows = strData.Split(ControlChars.Cr)
                    Else
                        mRows = strData.Split(";"c)
                    End If
                End If
                Return New System.IO.StringReader(strData)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in AllocateTextReader.", ex)
            Finally

            End Try

            Return Nothing
        End Function


#End Region

    End Class

    ''' <summary>
    ''' Runs an SQL statement into a DataTable and hands back one row at a time as strings. Column
    ''' names are exposed separately through HeaderCols, so no header record is ever returned.
    ''' </summary>
    Private Class SQLDataReader
        Dim mDt As DataTable
        Dim mDtRowNum As Integer
        Dim mHeaderCols() As String

        Public ReadOnly Property HeaderCols() As String()
            Get
                Return mHeaderCols
            End Get
        End Property

        ' Open the table data.
        Public Sub Open(ByVal sqlStr As String)

            ' Write data to underlaying memory.
            mDt = AllocateDataReader(sqlStr)
            mDtRowNum = -1
        End Sub

        ''' <summary>
        ''' mDtRowNum starts at -1 after Open and advances before each read, so past the last row
        ''' the result is Nothing. DBNull values become empty strings through ToString.
        ''' </summary>
        Public Function ReadNextRecord() As String()
            ' Initialze.
            If mDt Is Nothing Then
                Return Nothing
            End If

            Dim strRow(mDt.Columns.Count - 1) As String
            Dim intCount As Integer

            ' Check for end.
            mDtRowNum += 1
            If mDtRowNum > mDt.Rows.Count - 1 Then
                strRow = Nothing
            Else
                ' Fill array.
                With mDt.Rows(mDtRowNum)
                    For intCount = 0 To mDt.Columns.Count - 1
                        strRow(intCount) = .Item(intCount).ToString
                    Next
                End With
            End If

            Return strRow
        End Function

        ''' <summary>
        ''' Alias generation is skipped only when the trimmed statement contains a lowercase " as".
        ''' The resulting table's column names, aliases included, become mHeaderCols. Only
        ''' FileLoadException is wrapped; other errors from the query reach the caller.
        ''' </summary>
        Protected Function AllocateDataReader(ByVal strData As String) As DataTable
            ' Sets up a DataTable to return data.
            Dim dt As DataTable

            Try
                Dim strTmpStr As String = strData.Trim

                ' Look for " as" in the sql statement to see
                ' if column aliases exist.
                If strTmpStr.IndexOf(" as") = -1 Then
                    ' Build alias names.
                    strTmpStr = BuildFieldNameAliases(strTmpStr)
                End If

                ' Create DataTable.
                dt = cUtils.AcntDB.GetDataTable(strTmpStr, False)

                ReDim mHeaderCols(dt.Columns.Count - 1)
                ' Create header.
                For i As Integer = 0 To dt.Columns.Count - 1
                    mHeaderCols(i) = dt.Columns(i).ColumnName
                Next

            Catch ioFileLoadException As IO.FileLoadException
                Throw New System.Exception("An exception occurred in SQLDataReader.AllocateDataReader.", ioFileLoadException)
            End Try

            Return dt
        End Function

        ''' <summary>
        ''' Rewrites the select list so each field gets a readable alias. Proper-case names are
        ''' split at capitals, and a name ending in Cd gets " Code" in place of those two letters.
        ''' "SELECT StateName, Id FROM States" becomes SELECT StateName as "State Name", Id FROM
        ''' States. Fields are assumed to start right after "SELECT " or "SELECT DISTINCT ".
        ''' </summary>
        Private Function BuildFieldNameAliases(ByVal SqlStatement As String) As String
            Try
                Dim intCommaPos, intPos As Integer
                Dim strEntireBeg, strEntireEnd, strFieldName, strAlias As String
                Dim strAliasFieldList, strTmpStr As String

                strEntireEnd = ""
                strAlias = ""
                strAliasFieldList = ""
                strTmpStr = ""
                strFieldName = ""
                strEntireBeg = ""

                ' Errors here, these thrown ones included, are shown by the Catch below, and the
                ' function then returns Nothing.
                If Not SqlStatement.ToUpper.StartsWith("SELECT") Then
                    Throw New System.Exception("Missing SELECT clause in SQL Statement!")
                End If

                intPos = SqlStatement.ToUpper.IndexOf("FROM")
                If intPos = -1 Then
                    Throw New System.Exception("Missing FROM clause in SQL Statement!")
                End If
                strEntireEnd = SqlStatement.Substring(intPos)

                ' DISTINCT is searched case-insensitively anywhere in the statement, not only
                ' right after SELECT.
                If SqlStatement.IndexOf("DISTINCT", System.StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strEntireBeg = "SELECT DISTINCT "
                Else
                    strEntireBeg = "SELECT "
                End If

                Dim intLen As Integer = strEntireBeg.Length
                Dim intCurPos As Integer
                Dim intStartingPos As Integer = intPos   ' start of FROM clause (marks end of SELECT Clause)
                intPos = intLen
                While intPos <= intStartingPos
                    intCommaPos = SqlStatement.IndexOf(",", intPos)
                    If intCommaPos > -1 AndAlso intCommaPos < intStartingPos Then    ' Not the end of the Select Clause
                        strFieldName = SqlStatement.Substring(intPos, intCommaPos - intPos).Trim
                        strAlias = ConvertProperCaseToSpaces(strFieldName)
                        ' Compared upper-cased, so an ending of Cd, CD or cd all get the Code
                        ' alias.
                        If strAlias.ToUpper.EndsWith("CD") Then
                            intCurPos = strAlias.Length - 2
                            strTmpStr = " as """ & strAlias.Substring(0, strAlias.Length - 2) & " Code"", "
                            strAliasFieldList = strAliasFieldList & strFieldName & strTmpStr
                        Else
                            ' Equal lengths mean no space was inserted, so the field keeps its own
                            ' name as its column header.
                            If Not (strFieldName.Length = strAlias.Length) Then
                                strTmpStr = " as """ & strAlias & """"
                                strAliasFieldList = strAliasFieldList & strFieldName & strTmpStr & ", "
                            Else    ' Don't create alias from original field name
                                strAliasFieldList = strAliasFieldList & strFieldName & ", "
                            End If
                        End If
                        ' Parsing resumes just past the comma once the increment below runs.
                        intPos = intCommaPos
                    Else    ' End of the Select Clause (last Select field)
                        strFieldName = SqlStatement.Substring(intPos, intStartingPos - intPos).Trim
                        strAlias = ConvertProperCaseToSpaces(strFieldName)
                        If strAlias.ToUpper.EndsWith("CD") Then
                            intCurPos = strAlias.Length - 2
                            strTmpStr = " as """ & strAlias.Substring(0, strAlias.Length - 2) & " Code"""
                            strAliasFieldList = strAliasFieldList & strFieldName & strTmpStr
                        Else
                            If Not (strFieldName.Length = strAlias.Length) Then
                                strTmpStr = " as """ & strAlias & """"
                                strAliasFieldList = strAliasFieldList & strFieldName & strTmpStr
                            Else    ' Don't create alias from original field name
                                strAliasFieldList &= strFieldName
                            End If
                        End If
                        intPos = intStartingPos
                    End If
                    intPos += 1
                End While

                If Not strAliasFieldList Is Nothing Then
                    Return strEntireBeg & strAliasFieldList & " " & strEntireEnd
                Else
                    Return SqlStatement
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in BuildFieldNameAliases.", ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Inserts a space before each upper-case letter from index 2 onward, unless the original
        ''' character before it is a space. intPadding shifts the insert point by the spaces already
        ''' added. "StateName" becomes "State Name"; a capital at index 1 is never split, so "AB"
        ''' stays "AB" while "ABC" becomes "AB C".
        ''' </summary>
        Private Function ConvertProperCaseToSpaces(ByVal inStr As String) As String
            Try
                Dim charArray() As Char = inStr.ToCharArray
                Dim intPadding As Integer = 0
                Dim intIndex As Integer

                For intIndex = 1 To charArray.Length - 1
                    If Char.IsUpper(charArray(intIndex)) Then
                        If intIndex > 1 And Not charArray(intIndex - 1) = " "c Then
                            inStr = inStr.Insert(intIndex + intPadding, " ")
                            intPadding += 1
                        End If
                    End If
                Next

                Return inStr
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in ConvertProperCaseToSpaces.", ex)
            End Try
            Return Nothing
        End Function

    End Class

End Class

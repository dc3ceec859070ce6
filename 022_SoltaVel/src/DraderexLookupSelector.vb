' Provides a lookup control that pairs a list view with one filter text box per column, each box
' laid out above its column. Every added row is kept in a master list. Each text change rebuilds
' the visible rows from that list by matching the typed words against the row's columns, with the
' first column matched as a prefix. InitializeListView must run first, because it creates the
' columns and text boxes that the layout, tab order, focus and filtering code all index by column.
' A shared flag marks text changes made by the code itself so they do not refilter, and key, click
' and selection actions reach the host as events.
Imports Draderex.Utils

Friend Class DRADEREXLookupSelector

    ''' <summary>
    ''' Holds the filter terms for one column; StartsWith is set only for column 0, and there it
    ''' applies only to the first term, while every other term must simply appear somewhere in the
    ''' cell.
    ''' </summary>
    Private Class SearchParms
        Public StartsWith As Boolean
        Public SearchArgs() As String
    End Class

    ''' <summary>
    ''' Each event passes this control as sender so a host can handle several selectors with one
    ''' handler.
    ''' </summary>
    Public Event TextBoxEnterKeyDown(ByVal sender As DRADEREXLookupSelector)
    Public Event TextBoxEscapeKeyDown(ByVal sender As DRADEREXLookupSelector)
    Public Event ListViewDoubleClick(ByVal sender As DRADEREXLookupSelector)
    Public Event ListViewSelectionChanged(ByVal sender As DRADEREXLookupSelector)
    Public Event ListViewSpaceKeyPress(ByVal sender As DRADEREXLookupSelector)

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Long
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_LBUTTONUP As Integer = &H202

    Private mblnInListView As Boolean = False

    ''' <summary>
    ''' One text box per list column, with the same index as the column, created by
    ''' InitializeListView; it stays Nothing until columns are given.
    ''' </summary>
    Private mTextBox() As TextBox
    Private mblnFormHandlesEscapeKey As Boolean = False
    ''' <summary>
    ''' Set while the code itself writes to a text box or raises the selection event, so
    ''' TextBox_TextChanged and FindMatchingLvItems return without refiltering.
    ''' </summary>
    Private mblnProgrammaticChange As Boolean = False
    ''' <summary>
    ''' Master list of every row ever added; the list view shows only the subset that passes the
    ''' current filter, and filtering always starts again from this list.
    ''' </summary>
    Private mlvItems As New List(Of ListViewItem)

    ''' <summary>
    ''' Alternating backgrounds that mListView_SelectedIndexChanged gives to unselected rows.
    ''' </summary>
    Private mListviewEvenBackColor As Color = Color.AliceBlue
    Private mListviewOddBackcolor As Color = Color.AntiqueWhite

    ''' <summary>
    ''' Placeholder shown in empty filter boxes other than the first; a box holding exactly this
    ''' text is treated as having no filter.
    ''' </summary>
    Private Const strSearch As String = "Search..."

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' With HideSelection on, the control does not draw the selection while unfocused, so
        ' mListView_SelectedIndexChanged paints selected rows itself to keep them visible while
        ' typing in a box.
        mListView.HideSelection = True
        ' The menu font from the shared font list is applied only at run time; in the designer the
        ' default font is kept.
        If Not Me.DesignMode Then
            mListView.Font = Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL
        End If
    End Sub

    ''' <summary>
    ''' Adds the row to both the visible list and the master list so later filtering can bring it
    ''' back; unlike AddListViewItems it does not select anything.
    ''' </summary>
    Public Sub AddListViewItem(lvi As ListViewItem)
        Try
            mListView.Items.Add(lvi)
            mlvItems.Add(lvi)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.AddListViewItem.", ex)
        End Try
    End Sub

    Public Sub AddListViewItems(lvItems() As ListViewItem)
        Try
            ' BeginUpdate/EndUpdate batch the additions into one repaint; the first row is then
            ' selected so arrow keys and Enter have a starting row.
            mListView.BeginUpdate()
            For Each lvi As ListViewItem In lvItems
                mListView.Items.Add(lvi)
                mlvItems.Add(lvi)
            Next
            mListView.EndUpdate()
            If mListView.Items.Count > 0 Then
                mListView.Items(0).Selected = True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.AddListViewItems.", ex)
        End Try
    End Sub

    Public Sub RemoveListViewItem(lvi As ListViewItem)
        Try
            ' Index is read before removal because a removed item no longer reports its old
            ' position.
            Dim index As Integer = lvi.Index
            mListView.Items.Remove(lvi)
            mlvItems.Remove(lvi)
            ' Selects the row that moved into the removed slot, or the new last row. Example: 3
            ' rows, removing index 2 leaves 2 rows, so index is clamped to 1. A row that was
            ' filtered out has index -1, so nothing is selected.
            If index >= 0 AndAlso mListView.Items.Count > 0 Then
                If mListView.Items.Count - 1 < index Then index = mListView.Items.Count - 1
                mListView.Items(index).Selected = True
                mListView.Items(index).Focused = True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.RemoveListViewItem.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Case-insensitive exact match on the first column's text, searching only rows currently
    ''' shown; returns Nothing when no row matches.
    ''' </summary>
    Public Function FindListViewItem(strSearch As String) As ListViewItem
        Try
            With mListView
                For i As Integer = 0 To .Items.Count - 1
                    If String.Compare(.Items(i).Text, strSearch, True) = 0 Then
                        Return .Items(i)
                    End If
                Next
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.FindListViewItem.", ex)
        End Try
        Return Nothing
    End Function

    Public Sub Clear()
        Try
            ' Only the rows shown leave the full list; rows the filter hides stay available.
            mlvItems.RemoveAll(Function(lvi) lvi.ListView Is mListView)
            mListView.Items.Clear()
            ' The boxes are emptied with the programmatic flag set, so the list is not refilled
            ' from the master list afterward.
            ClearTextBoxes()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.Clear.", ex)
        End Try

    End Sub

    Public Function GetListViewSelectedItem() As ListViewItem

        Try
            'Only allow one row to be selected
            If mListView.SelectedItems.Count > 0 Then
                'Assume that only rows selected are viewable (no filtering exists right now)
                Return mListView.SelectedItems(0)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.GetListViewSelectedItem.", ex)
        End Try
        Return Nothing

    End Function

    Public Function GetListViewItems() As ListViewItem()

        ' Returns Nothing rather than an empty array when no rows are shown; otherwise it returns
        ' a new array holding the visible rows in display order.
        Dim lvItems() As ListViewItem = Nothing
        Try
            'Assume that only rows selected are viewable (no filtering exists right now)
            With mListView.Items
                If .Count > 0 Then
                    ReDim lvItems(.Count - 1)
                    .CopyTo(lvItems, 0)
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.GetListViewItems.", ex)
        End Try
        Return lvItems

    End Function

    Public ReadOnly Property ListViewItemCount() As Integer
        Get
            Return mListView.Items.Count
        End Get
    End Property

    'intStartingTabIndex specifies where the lookup tab index should start
    Public Sub InitializeListView(ByVal columnHeaders() As ColumnHeader, ByVal lvItems() As ListViewItem, ByVal intStartingTabIndex As Integer, Optional ByVal lsSizeReference As DRADEREXLookupSelector = Nothing)

        Try
            With mListView

                'Add each column and create a textbox for it
                If Not IsNothing(columnHeaders) Then
                    For i As Integer = 0 To columnHeaders.Length - 1
                        .Columns.Add(columnHeaders(i))
                    Next
                    ' Text boxes are created only when at least one column exists; with no columns
                    ' mTextBox stays Nothing.
                    If .Columns.Count > 0 Then

                        ReDim mTextBox(.Columns.Count - 1)

                        'Assign the event handlers for the textboxes
                        Dim tb As TextBox
                        For i As Integer = 0 To .Columns.Count - 1
                            tb = New TextBox
                            tb.BackColor = cEnvironment.currentEnvironmentSettings.ColorBgKeyable
                            tb.ForeColor = cEnvironment.currentEnvironmentSettings.ColorFgKeyable
                            tb.Font = mListView.Font
                            mTextBox(i) = tb
                            Me.Controls.Add(tb)
                            AddHandler tb.GotFocus, AddressOf TextBox_GotFocus
                            AddHandler tb.LostFocus, AddressOf TextBox_LostFocus
                            AddHandler tb.TextChanged, AddressOf TextBox_TextChanged
                            AddHandler tb.KeyDown, AddressOf TextBox_KeyDown
                            ' The first box starts empty and never gets the placeholder, because
                            ' it is the primary prefix search.
                            If i > 0 Then tb.Text = strSearch
                        Next
                    End If
                End If

                ' Three cases: rows given, so size everything to fit the content; an empty array,
                ' so the list is disabled and the Escape key is left to the form; Nothing, so the
                ' size is copied from another selector, if one is given, or else kept.
                If Not IsNothing(lvItems) Then
                    If lvItems.Length > 0 Then
                        'Add the listview items
                        AddListViewItems(lvItems)
                        SetListViewWidth()
                        SetMyWidth()
                        SetListViewHeight()
                        SetMyHeight()
                    Else
                        .Enabled = False
                        mblnFormHandlesEscapeKey = True
                    End If
                Else
                    If Not lsSizeReference Is Nothing Then
                        With mListView
                            .Width = lsSizeReference.mListView.Width
                            .Height = lsSizeReference.mListView.Height
                        End With
                    End If
                    SetMyWidth()
                    SetMyHeight()
                End If

            End With

            'Set the tab indexes
            If Not IsNothing(columnHeaders) Then
                SetTabIndexes(intStartingTabIndex)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupSelector.InitializeListView.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Showing the control puts the caret in the first filter box; this relies on
    ''' InitializeListView having created the boxes.
    ''' </summary>
    Private Sub DRADEREXLookupSelector_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            mTextBox(0).Focus()
        End If
    End Sub

    ''' <summary>
    ''' Adds one extra row height below the last row's bottom. Example: list top 21, last row bottom
    ''' 100, row height 17 gives 138.
    ''' </summary>
    Public Function GetMinHeightToShowAllData() As Integer
        Dim intHeight As Integer = mListView.Top
        If mListView.Items.Count > 0 Then
            intHeight += mListView.Items(mListView.Items.Count - 1).Bounds.Bottom + mListView.Items(0).Bounds.Height
        End If
        Return intHeight
    End Function

    ''' <summary>
    ''' Text boxes take consecutive indexes from the start value and the list takes the next one.
    ''' Example: start 10 with 3 columns gives boxes 10, 11, 12 and list 13.
    ''' </summary>
    Private Sub SetTabIndexes(ByVal intStartingTabIndex As Integer)

        Try
            'Assign the text boxes
            For i As Integer = 0 To mTextBox.Length - 1
                mTextBox(i).TabIndex = intStartingTabIndex
                intStartingTabIndex += 1
            Next

            'Now assign the tab index for the listview
            mListView.TabIndex = intStartingTabIndex

        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.SetTabIndexes.", ex)
        End Try

    End Sub

    Private Sub SetMyWidth()

        Me.Width = mListView.Width

    End Sub

    ''' <summary>
    ''' Sets the client height so the control ends exactly at the list's bottom edge, keeping the
    ''' current width.
    ''' </summary>
    Private Sub SetMyHeight()

        Try
            With mListView.Bounds
                Me.ClientSize = New Size(Me.ClientSize.Width, .Top + .Height)
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.SetHeight.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Columns are auto-sized to content and then to header size, the text boxes are realigned to
    ''' the new widths, and the list only ever grows to fit the first row plus a margin and
    ''' scrollbar. Example: row right edge 300 and scrollbar width 17 give 322.
    ''' </summary>
    Private Sub SetListViewWidth()

        Dim intVSBarWidth As Integer
        Dim intNewWidth As Integer

        Try
            intVSBarWidth = SystemInformation.VerticalScrollBarWidth

            With mListView

                .AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                .AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

                LayoutTextBoxes()

                If .Items.Count > 0 Then
                    With .Items(0).Bounds
                        intNewWidth = .Right + 5 + intVSBarWidth
                    End With
                    If .Width < intNewWidth Then
                        .Width = intNewWidth
                    End If
                End If
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.SetListViewWidth.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Places each box at the top edge over its column, with a 1-pixel gap between boxes. Example:
    ''' column widths 100 and 80 give lefts 0 and 101. Public so a host can realign after resizing
    ''' columns.
    ''' </summary>
    Public Sub LayoutTextBoxes()

        Dim intLeft As Integer = 0
        Try
            For i As Integer = 0 To mListView.Columns.Count - 1
                mTextBox(i).Left = intLeft
                mTextBox(i).Top = 0
                mTextBox(i).Width = mListView.Columns.Item(i).Width
                intLeft += mTextBox(i).Width + 1
            Next
            Me.Invalidate()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.LayoutTextBoxes.", ex)
        End Try

    End Sub

    Private Sub SetListViewHeight()

        Try
            With mListView

                ' The list sits 1 pixel below the first box, or at the box's top when the boxes
                ' are hidden.
                If Not mTextBox Is Nothing Then
                    If mTextBox(0).Visible Then
                        .Top = mTextBox(0).Top + mTextBox(0).Height + 1
                    Else
                        .Top = mTextBox(0).Top
                    End If
                End If

                ' With rows present, the height is set to the last row's bottom so all rows fit;
                ' with none, the list fills the remaining control height.
                If .Items.Count > 0 Then
                    .Height = mListView.Items(mListView.Items.Count - 1).Bounds.Bottom
                Else
                    .Height = Me.Height - .Top
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.SetListViewHeight.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Selects whichever row has keyboard focus and then moves input focus to the list; it does
    ''' nothing when no row is focused.
    ''' </summary>
    Public Sub SelectNextListViewItem()

        Try
            Dim causingItem As ListViewItem = mListView.FocusedItem
            If Not IsNothing(causingItem) Then
                causingItem.Selected = True
                mListView.Focus()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.SelectNextListViewItem.", ex)
        End Try

    End Sub

    Public Sub SetInitialFocus()

        Try
            If Not IsNothing(mTextBox) Then
                mTextBox(0).Focus()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.SetInitialFocus.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Puts the caret at the end of the new text so further typing appends.
    ''' </summary>
    Private Sub SetText(ByVal strText As String, ByVal intIndex As Integer)

        Try
            With mTextBox(intIndex)
                .Text = strText
                .SelectionStart = .Text.Length
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.SetText.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' intIndexToExclude lets one box keep its text; the default -1 matches no column, so all are
    ''' cleared. The Finally block resets the flag even if a write fails, so filtering is not left
    ''' switched off.
    ''' </summary>
    Private Sub ClearTextBoxes(Optional ByVal intIndexToExclude As Integer = -1)

        Try
            mblnProgrammaticChange = True
            For i As Integer = 0 To mListView.Columns.Count - 1
                If i <> intIndexToExclude Then
                    SetText(String.Empty, i)
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.ClearTextBoxes.", ex)
        Finally
            mblnProgrammaticChange = False
        End Try

    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            ' Writes made by the code return here; otherwise the visible rows are rebuilt from the
            ' master list on every keystroke, and the first match is selected and focused so Enter
            ' acts on it.
            If mblnProgrammaticChange Then Exit Sub

            Dim matchedLvItems As List(Of ListViewItem) = FindMatchingLvItems()
            mListView.BeginUpdate()
            mListView.Items.Clear()
            For Each lvi As ListViewItem In matchedLvItems
                mListView.Items.Add(lvi)
            Next
            If mListView.Items.Count > 0 Then
                mListView.Items(0).Selected = True
                mListView.Items(0).Focused = True
            End If
            mListView.EndUpdate()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.TextBox_TextChanged.", ex)
        End Try

    End Sub

    Private Function FindMatchingLvItems() As List(Of ListViewItem)

        Dim lvListToReturn As List(Of ListViewItem) = Nothing

        If mblnProgrammaticChange Then Return lvListToReturn

        lvListToReturn = New List(Of ListViewItem)

        Dim itemList As String
        Dim lvItemMatch As Boolean
        Dim searchParms() As SearchParms
        Dim searchWord As String

        ' Each box's text is trimmed, upper-cased and split on single spaces. Example: "ab c"
        ' gives {"AB","C"}. Empty text or the placeholder gives {""}, which every cell contains,
        ' so that column does not filter.
        ReDim searchParms(mListView.Columns.Count - 1)
        For i As Integer = 0 To mListView.Columns.Count - 1 'Chace up the text boxes
            Dim newSearchParm As New SearchParms
            If i = 0 Then newSearchParm.StartsWith = True
            If mTextBox(i).Text = strSearch Then
                newSearchParm.SearchArgs = {""}
            Else
                newSearchParm.SearchArgs = mTextBox(i).Text.Trim.ToUpper.Split(" "c)
            End If
            searchParms(i) = newSearchParm
        Next

        ' lvItemMatch is set when a term fails, so a row is kept only if no term fails in any
        ' column. Example: terms {"AB","C"} in column 0 keep "ABX CY" (prefix AB, contains C) and
        ' drop "XAB C". A row with fewer subitems than a column skips that column's test.
        For Each lvi As ListViewItem In mlvItems
            lvItemMatch = False
            For i As Integer = 0 To mListView.Columns.Count - 1
                If lvi.SubItems.Count > i Then
                    Dim searchParm As SearchParms = searchParms(i)
                    itemList = lvi.SubItems(i).Text.ToUpper
                    For j As Integer = 0 To searchParm.SearchArgs.Length - 1
                        searchWord = searchParm.SearchArgs(j)
                        If searchParm.StartsWith AndAlso j = 0 Then
                            If Not itemList.StartsWith(searchWord) Then
                                lvItemMatch = True
                                Exit For
                            End If
                        Else
                            If Not itemList.Contains(searchWord) Then
                                lvItemMatch = True
                                Exit For
                            End If
                        End If
                    Next
                    If lvItemMatch Then Exit For
                End If
            Next
            If Not lvItemMatch Then
                lvListToReturn.Add(lvi)
            End If
        Next

        Return lvListToReturn

    End Function

    Private Sub TextBox_GotFocus(sender As Object, e As EventArgs)

        Try
            ' The list is re-sorted and the selected row scrolled into view whenever any filter
            ' box gains focus.
            Dim index As Integer = Array.IndexOf(mTextBox, DirectCast(sender, TextBox))
            With mListView
                mListView.Sort()
                If .SelectedIndices.Count > 0 Then .EnsureVisible(.SelectedIndices(0))
            End With
            With DirectCast(sender, TextBox)
                ' The focused box is marked with a background derived from the keyable color with
                ' factor 1.15; TextBox_LostFocus restores the plain color.
                .BackColor = Colors.GetColorPercentage(cEnvironment.currentEnvironmentSettings.ColorBgKeyable, 1.15)
                Dim intLength As Integer = .Text.Length
                ' All existing text is selected so typing replaces it; the placeholder is then
                ' cleared under the flag so the list is not refiltered.
                If intLength > 0 Then
                    .SelectionStart = 0
                    .SelectionLength = intLength
                End If
                If .Text = strSearch Then
                    mblnProgrammaticChange = True
                    .Text = ""
                    mblnProgrammaticChange = False
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.TextBox_GotFocus.", ex)
        End Try

    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As EventArgs)

        With DirectCast(sender, TextBox)
            .BackColor = cEnvironment.currentEnvironmentSettings.ColorBgKeyable
            ' An empty box other than the first gets the placeholder back, set under the flag so
            ' the filter does not run again.
            If .Text.Length = 0 AndAlso Not (.Equals(mTextBox(0))) Then
                mblnProgrammaticChange = True
                .Text = strSearch
                mblnProgrammaticChange = False
            End If
        End With

    End Sub

    Public Sub TextBox_KeyDown(sender As Object, e As KeyEventArgs)

        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    RaiseEvent TextBoxEnterKeyDown(Me)
                Case Keys.Escape
                    RaiseEvent TextBoxEscapeKeyDown(Me)
                ' Up and Down move the list selection while the caret stays in the box; Handled
                ' keeps the text box from also acting on the key.
                Case Keys.Up, Keys.Down
                    ChangeListViewRowSelected(e.KeyCode)
                    e.Handled = True
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.TextBox_KeyDown.", ex)
        End Try

    End Sub

    Private Sub ChangeListViewRowSelected(ByVal KeyPressed As Keys)

        Try
            With mListView
                If .Items.Count > 0 Then
                    ' Down with nothing selected picks the first row; Up with nothing selected
                    ' picks the last row. At either end the selection stays where it is. The
                    ' selected row is then focused so SelectNextListViewItem acts on it.
                    If KeyPressed = Keys.Down Then
                        If .SelectedIndices.Count = 0 Then
                            .Items(0).Selected = True
                        ElseIf .SelectedItems(0).Index < .Items.Count - 1 Then
                            .Items(.SelectedItems(0).Index + 1).Selected = True
                        End If
                    Else
                        If .SelectedIndices.Count = 0 Then
                            .Items(.Items.Count - 1).Selected = True
                        ElseIf .SelectedItems(0).Index > 0 Then
                            .Items(.SelectedItems(0).Index - 1).Selected = True
                        End If
                    End If
                    .SelectedItems(0).Focused = True
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.ChangeListViewRowSelected", ex)
        End Try

    End Sub

    Private Sub mListView_DoubleClick(sender As Object, e As EventArgs) Handles mListView.DoubleClick

        Try
            RaiseEvent ListViewDoubleClick(Me)
            ' After the host handles the double click, focus moves to the list with the focused
            ' row selected.
            SelectNextListViewItem()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.mListView_DoubleClick.", ex)
        End Try

    End Sub

    Private Sub mListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles mListView.SelectedIndexChanged

        Try
            Dim blnOdd As Boolean
            mListView.BeginUpdate()
            ' Only unselected rows advance the alternation. Example: rows 0 (selected), 1 and 2
            ' give row 1 the even color and row 2 the odd color.
            For Each lvi As ListViewItem In mListView.Items
                If lvi.Selected Then
                    lvi.BackColor = SystemColors.Highlight
                    lvi.ForeColor = SystemColors.HighlightText
                Else
                    If blnOdd Then
                        lvi.BackColor = mListviewOddBackcolor
                    Else
                        lvi.BackColor = mListviewEvenBackColor
                    End If
                    blnOdd = Not (blnOdd)
                    lvi.ForeColor = SystemColors.WindowText
                End If
            Next
            mListView.EndUpdate()

            ' The flag is held while the host handles the selection event, so any text the host
            ' writes into the boxes does not refilter the list; Finally clears it.
            mblnProgrammaticChange = True
            With mListView
                If .SelectedIndices.Count > 0 Then
                    .EnsureVisible(.SelectedIndices(0))
                    RaiseEvent ListViewSelectionChanged(Me)
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.mListView_SelectedIndexChanged.", ex)
        Finally
            mblnProgrammaticChange = False
        End Try

    End Sub

    Private Sub mListView_Enter(sender As Object, e As EventArgs) Handles mListView.Enter
        mblnInListView = True
    End Sub

    Private Sub mListView_Leave(sender As Object, e As EventArgs) Handles mListView.Leave
        mblnInListView = False
    End Sub

    ''' <summary>
    ''' Entering the list, clicking in it and leaving it keep mblnInListView in step with whether
    ''' the list is in use.
    ''' </summary>
    Private Sub mListView_MouseDown(sender As Object, e As MouseEventArgs) Handles mListView.MouseDown
        Try
            mblnInListView = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.mListView_MouseDown.", ex)
        End Try

    End Sub

    Public Sub ShowListViewColumnHeaders(blnShowColumnHeaders As Boolean)

        Try
            With mListView
                If blnShowColumnHeaders Then
                    .HeaderStyle = ColumnHeaderStyle.Clickable
                Else
                    .HeaderStyle = ColumnHeaderStyle.None
                End If
            End With
            ' Turning headers on or off shifts where rows are drawn, so the list and control
            ' heights are recomputed.
            SetListViewHeight()
            SetMyHeight()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.ShowListViewColumnHeaders.", ex)
        End Try

    End Sub

    Private Sub mListView_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mListView.KeyPress
        Try
            With e.KeyChar
                ' Only the space character is passed on to the host; other keys take the list
                ' view's default handling.
                If .Equals(" "c) Then
                    RaiseEvent ListViewSpaceKeyPress(Me)
                End If
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in DRADEREXLookupSelector.mListView_KeyPress.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the list stretched from its top down to the control's bottom edge whenever the control
    ''' is resized.
    ''' </summary>
    Private Sub DRADEREXLookupSelector_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        mListView.Height = Me.Height - mListView.Top
    End Sub

End Class

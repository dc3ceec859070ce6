Option Strict On
Option Explicit On 

Imports System.ComponentModel

'-----------------------------------------------
' This dialog class is used to search the text
' for a report using the viewer.  It contains
' a list view of the found text.  Selecting a
' row in the control causes the page to be
' displayed which contains the text and the page
' to be displayed at the the correct scroll
' location.
'-----------------------------------------------
Friend Class FindForm

    ''' <summary>
    ''' The list view's Form is set after InitializeComponent, which sets it to Nothing. Its focus
    ''' handlers change this form's AcceptButton through that reference.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        mlvFind.Form = Me
    End Sub

    Private Declare Ansi Sub CopyMessage Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As System.Windows.Forms.Message, ByVal Source As Integer, ByVal Length As Integer)
    Private Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Long

    Private Const WM_KEYDOWN As Integer = &H100S
    Private Const WM_KEYUP As Integer = &H101S
    Private Const WM_CHAR As Integer = &H102S
    Private Const VK_DOWN As Integer = &H28S
    Private Const VK_UP As Integer = &H26S
    Private Const VK_HOME As Integer = &H24S
    Private Const VK_END As Integer = &H23S
    Public Const NO_SELECTED_INDEX As Integer = 1

    ''' <summary>
    ''' Must be set through the Viewer property before searching, selecting, clearing or
    ''' highlighting, since those paths dereference it.
    ''' </summary>
    Private mViewer As Viewer
    Private mblnSetFocusToFindText As Boolean = False

    '--------------------------------------------------------
    ' This method searches for the user specified text
    ' within the text of the pages of the current report.
    ' It loads a list view with the page number and text
    ' for each occurrence of the found text.
    '--------------------------------------------------------
    Public Sub FindAllText()

        Dim intRow As Integer
        Dim intTextRowPosition As Integer
        Dim intPageNumber As Integer
        Dim strFoundText As String = Nothing
        Dim itm As System.Windows.Forms.ListViewItem

        ' Clear the list view before performing the FindAll() command.

        mlvFind.Items.Clear()

        ' Find all occurences of the specified text.

        With mViewer.Report.TextFinderObject
            .FindAllText(mtxtFind.Text)

            ' Populate the list view with text found by the FindAll() command.

            Dim intRecordCount As Integer = .RecordCount
            ' When nothing matches, the list stays empty and no row is selected.
            If intRecordCount > 0 Then

                ' Get which row to set the focus to.

                intTextRowPosition = .FindTextPointer

                ' Records run from 1 to RecordCount. GetRecord fills the page number and found
                ' text by reference.
                For intRow = 1 To intRecordCount

                    ' Get the current page number and text found (TextRecord()) for
                    ' the current row.

                    .GetRecord(intRow, intPageNumber, strFoundText)

                    ' Add a new row into the list view.

                    itm = mlvFind.Items.Add(CStr(intPageNumber))
                    ' The page number is also kept as an Integer so selection handling need not
                    ' parse the displayed text.
                    itm.Tag = intPageNumber
                    itm.SubItems.Add(strFoundText)
                    If intRow = intTextRowPosition Then
                        itm.Selected = True
                    End If

                Next

                ' Select the first item in the list if no current row was selected.

                If mlvFind.SelectedItems.Count = 0 Then
                    mlvFind.Items(0).Selected = True
                End If

            End If

            ' Highlight all of the text found if Highlight All is checked.

            If mchkHighlightAll.Checked Then
                ' Highlighting is set only when the box is checked. Otherwise the existing
                ' highlight text is left as it is.
                .HighlightText = mtxtFind.Text
                With mViewer.mReportViewPanel
                    ' Invalidate followed by Update repaints the view at once rather than on the
                    ' next idle paint.
                    .Invalidate()
                    .Update()
                End With
            End If

        End With

        ' With the list focused, arrows, F3 and Enter step through the hits, and its OnGotFocus
        ' clears the AcceptButton.
        mlvFind.Focus()

    End Sub

    Public Property Viewer() As Viewer
        Get
            Return mViewer
        End Get
        Set(ByVal Value As Viewer)
            mViewer = Value
        End Set
    End Property

    Public Sub FindNext()
        If mlvFind.SelectedItems.Count > 0 Then
            ' Does nothing while no row is selected, so F3 before a Find All is ignored. The
            ' handler does not use its arguments.
            mbtnFindNext_Click(Nothing, Nothing)
        End If
    End Sub

    Public Sub FindPrevious()
        If mlvFind.SelectedItems.Count > 0 Then
            mbtnFindPrevious_Click(Nothing, Nothing)
        End If
    End Sub

    Protected Overloads Overrides Sub OnLoad(ByVal e As EventArgs)
        Const mconsDefaultFont As String = "Courier New"

        Try
            MyBase.OnLoad(e)

            ' Set the font for the list view.

            Try
                ' Set the found text view to show the text in Courier New.
                mlvFind.Font = New Font(mconsDefaultFont, 7.8!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            Catch excSetFont As Exception
                Try
                    mlvFind.Font = New Font(mconsDefaultFont, 7.8!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                Catch excSetFontRetry As Exception
                End Try
            End Try

            EnableButtons()

            mlvFind.Focus()

            ' Runs the text-changed logic once so the buttons match whatever text the box holds on
            ' load.
            mtxtFind_TextChanged(Nothing, Nothing)

            ' Added here and removed in Dispose.
            AddHandler mtxtFind.GotFocus, AddressOf FindTextBoxGotFocus

            ' Position the dialog at the center of the owner form.
            Dim frmOwner As Form = Me.Owner
            If Not frmOwner Is Nothing Then
                Dim pointStart As Point = frmOwner.PointToScreen(frmOwner.ClientRectangle.Location)
                ' Integer division centres the dialog on the owner's client area. For example, a
                ' client width of 800 and a dialog width of 528 give an offset of 136. A dialog
                ' wider than the owner gets a negative offset and extends past the left edge.
                ' StartPosition is Manual, so this location is used as set.
                pointStart.X = pointStart.X + (frmOwner.ClientRectangle.Width - Me.Width) \ 2
                pointStart.Y = pointStart.Y + (frmOwner.ClientRectangle.Height - Me.Height) \ 2
                Me.Location = pointStart
            End If
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnLoad.", exc)
        End Try
    End Sub

    Private Sub mbtnFindAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtnFindAll.Click
        Try
            FindAllText()
        Catch exc As Exception
            ' A failed search is reported as a message. Focus then returns to the find box with
            ' its text selected for correction.
            DevExpress.XtraEditors.XtraMessageBox.Show(exc.Message, "Find Report Text Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Try
                mtxtFind.Focus()
                mtxtFind.SelectAll()
            Catch excFocus As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mbtnFindAll_Click.", excFocus)
            End Try
        End Try
    End Sub

    '----------------------------------------------
    ' This method causes the control to be resized
    ' when the form is resized.
    '----------------------------------------------
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        Try
            MyBase.OnResize(e)

            With mlvFind
                ' The page column gets a fifth of the width and the text column the rest. For
                ' example, a width of 514 gives 102 and 412.
                .Columns(0).Width = .Width \ 5
                .Columns(1).Width = .Width - .Columns(0).Width
            End With
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnResize.", exc)
        End Try
    End Sub

    '----------------------------------------------
    ' This method sets the viewer to the page and
    ' view index at which the selected text was
    ' found.  
    '----------------------------------------------
    Private Sub mlvFind_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mlvFind.SelectedIndexChanged
        Try
            EnableButtons()

            If mlvFind.SelectedItems.Count = 0 Then
                Exit Sub
            End If

            With mViewer.Report.TextFinderObject
                Dim itm As System.Windows.Forms.ListViewItem = mlvFind.SelectedItems(0)
                ' Text finder records are numbered from 1 and list rows from 0. For example, the
                ' third row (index 2) sets the pointer to 3.
                .FindTextPointer = mlvFind.SelectedIndices(0) + 1

                ' Set the page number to which the report corresponds.
                With mViewer.mReportViewPanel
                    ' Tag holds a boxed Integer set in FindAllText. DirectCast fails if anything
                    ' else is stored there, so the page number is not parsed back from the column
                    ' text.
                    .UpdateView(ReportViewPanel.UpdateHint.FindTextHint, DirectCast(itm.Tag, Integer))
                End With
            End With
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mlvFind_SelectedIndexChanged.", exc)
        End Try
    End Sub

    '----------------------------------------------
    ' This method handles when the user clicks the
    ' hide button to hide the window.
    '----------------------------------------------
    Private Sub mbtnDone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtnDone.Click
        Try
            ' Makes the next activation put focus in the find box.
            mblnSetFocusToFindText = True
            Hide()
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mbtnDone_Click.", exc)
        End Try

    End Sub

    '----------------------------------------------
    ' This method handles finding the first text.
    '----------------------------------------------
    Private Sub mbtnFindFirst_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtnFindFirst.Click
        Try
            ' send a HOME scan code (instead of two characters) into the list view control
            SendMessage(mlvFind.Handle, WM_KEYDOWN, VK_HOME, 1)
            SendMessage(mlvFind.Handle, WM_KEYUP, VK_HOME, 1)

            ' Focus goes back to the list so the new selection shows and further keys act on it.
            mlvFind.Focus()
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mbtnFindFirst_Click.", exc)
        End Try
    End Sub

    '----------------------------------------------
    ' This method handles finding the preivous text.
    '----------------------------------------------
    Private Sub mbtnFindPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtnFindPrevious.Click
        Try
            ' Send a UP key scan code into the list view control.

            SendMessage(mlvFind.Handle, WM_KEYDOWN, VK_UP, 1)
            SendMessage(mlvFind.Handle, WM_KEYUP, VK_UP, 1)

            mlvFind.Focus()
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mbtnFindPrevious_Click.", exc)
        End Try
    End Sub

    '----------------------------------------------
    ' This method handles finding the next text.
    '----------------------------------------------
    Private Sub mbtnFindNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtnFindNext.Click
        Try
            ' Send a DOWN key scan code into the list view control.

            SendMessage(mlvFind.Handle, WM_KEYDOWN, VK_DOWN, 1)
            SendMessage(mlvFind.Handle, WM_KEYUP, VK_DOWN, 1)

            mlvFind.Focus()
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mbtnFindNext_Click.", exc)
        End Try
    End Sub

    '----------------------------------------------
    ' This method handles finding the last text.
    '----------------------------------------------
    Private Sub mbtnFindLast_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtnFindLast.Click
        Try
            ' Send an END key scan code into the list.

            SendMessage(mlvFind.Handle, WM_KEYDOWN, VK_END, 1)
            SendMessage(mlvFind.Handle, WM_KEYUP, VK_END, 1)

            mlvFind.Focus()
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mbtnFindLast_Click.", exc)
        End Try
    End Sub

    '----------------------------------------------
    ' This method disables buttons based on the
    ' current state.
    '----------------------------------------------
    Private Sub EnableButtons()
        If mlvFind.SelectedItems.Count = 0 Then
            mbtnFindPrevious.Enabled = False
            mbtnFindFirst.Enabled = False
            mbtnFindNext.Enabled = False
            mbtnFindLast.Enabled = False
        Else
            Dim itm As System.Windows.Forms.ListViewItem = mlvFind.SelectedItems(0)
            Dim intSelectedIndex As Integer = mlvFind.Items.IndexOf(itm)
            ' A single hit leaves nowhere to move, so every navigation button is off.
            If mlvFind.Items.Count = 1 Then
                mbtnFindPrevious.Enabled = False
                mbtnFindFirst.Enabled = False
                mbtnFindNext.Enabled = False
                mbtnFindLast.Enabled = False
            Else

                ' Enable the previous buttons if the selected item is
                ' not the first item in the list view.

                If intSelectedIndex > 0 Then
                    mbtnFindPrevious.Enabled = True
                    mbtnFindFirst.Enabled = True
                Else
                    mbtnFindPrevious.Enabled = False
                    mbtnFindFirst.Enabled = False
                End If

                ' Enable the next buttons if the selected item is
                ' not the last item in the list view.

                If intSelectedIndex < mlvFind.Items.Count - 1 Then
                    mbtnFindNext.Enabled = True
                    mbtnFindLast.Enabled = True
                Else
                    mbtnFindNext.Enabled = False
                    mbtnFindLast.Enabled = False
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by the find box key handler. F3 steps forward, Shift+F3 back, and either acts only
    ''' when a row is selected.
    ''' </summary>
    Private Sub OnKeyDownCommon(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode.Equals(Keys.F3) Then
            ' Reads the live modifier state rather than the event's flags.
            If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                FindPrevious()
            Else
                FindNext()
            End If
        End If
    End Sub

    Private Sub HighlightText(ByVal strHighlightText As String)
        With mViewer.Report.TextFinderObject
            .HighlightText = strHighlightText
            With mViewer.mReportViewPanel
                .Invalidate()
                .Update()
            End With
        End With
    End Sub

    '--------------------------------------------
    ' This method handles when the user clicks
    ' the X button or presses the close (Alt-F4)
    ' key accelerator to close the window.
    '--------------------------------------------
    Protected Overloads Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        Try
            MyBase.OnClosing(e)

            ' The form is never closed by the user, only hidden, so the same instance keeps its
            ' results and settings for the next show.
            e.Cancel = True
            Hide()
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnClosing.", exc)
        End Try
    End Sub

    Private Sub mbtnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtnClear.Click
        Try
            mtxtFind.Clear()
            mlvFind.Items.Clear()
            mbtnClear.Enabled = False
            ' Zero marks no current record, since records are numbered from 1.
            mViewer.Report.TextFinderObject.FindTextPointer = 0

            If mchkHighlightAll.Checked Then
                ' Emptying the highlight text also repaints the view.
                HighlightText(String.Empty)
            Else
                ' The view is still repainted so it reflects the cleared pointer.
                With mViewer.mReportViewPanel
                    .Invalidate()
                    .Update()
                End With
            End If

            EnableButtons()
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mbtnClear_Click.", exc)
        End Try
    End Sub

    '------------------------------------------------------
    ' This event is triggered when the find text changes
    ' so that the enabled state of some of the controls.
    ' can be disabled.
    '------------------------------------------------------
    Private Sub mtxtFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtxtFind.TextChanged
        Try
            If mtxtFind.Text.Length > 0 Then
                mbtnFindAll.Enabled = True
                mchkHighlightAll.Enabled = True
                mbtnClear.Enabled = True
            Else
                mbtnFindAll.Enabled = False
                mchkHighlightAll.Enabled = False
                ' Clear stays enabled while results remain, even with an empty find box.
                If mlvFind.Items.Count > 0 Then
                    mbtnClear.Enabled = True
                Else
                    mbtnClear.Enabled = False
                End If
            End If
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mtxtFind_TextChanged.", exc)
        End Try
    End Sub

    Private Sub mchkHighlightAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mchkHighlightAll.CheckedChanged
        Try
            If mchkHighlightAll.Checked Then
                HighlightText(mtxtFind.Text)
            Else
                HighlightText(String.Empty)
            End If

            mlvFind.Focus()
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mchkHighlightAll_CheckedChanged.", exc)
        End Try
    End Sub

    '----------------------------------------------------
    ' This method selects all of the text of the find
    ' box so the user can easily replace existing text
    '----------------------------------------------------
    Protected Overloads Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        Try
            MyBase.OnVisibleChanged(e)

            ' Selecting the previous text on show means typing replaces it.
            If Me.Visible Then
                With mtxtFind
                    If .Text.Length > 0 Then
                        .SelectAll()
                    End If
                End With
            End If

        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnVisibleChanged.", exc)
        End Try
    End Sub

    Private Sub mtxtFind_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mtxtFind.KeyDown
        Try
            OnKeyDownCommon(e)
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.mtxtFind_KeyDown.", exc)
        End Try
    End Sub

    '-------------------------------------------------
    ' This method selects all of the text in the
    ' find text box when it gets the focus.
    '-------------------------------------------------
    Private Sub FindTextBoxGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        mtxtFind.SelectAll()
    End Sub

    '-----------------------------------------------------
    ' This method causes the find window to receive the
    ' focus when it is activated.
    '-----------------------------------------------------
    Protected Overloads Overrides Sub OnActivated(ByVal e As EventArgs)
        Try
            MyBase.OnActivated(e)

            ' This is a one-shot flag set by Hide, so ordinary activations leave focus where it
            ' was.
            If mblnSetFocusToFindText Then
                With mtxtFind
                    .Focus()
                    If .Text.Length > 0 Then
                        .SelectAll()
                    End If
                End With
                mblnSetFocusToFindText = False
            End If
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnActivated.", exc)
        End Try

    End Sub

    '-----------------------
    ' Custom list view
    ' that provides proper
    ' event handling ability
    ' on the find window.
    '-----------------------
    Class FindTextListView
        Inherits System.Windows.Forms.ListView

        Private mfrmFind As FindForm
        Private mintLastNonUpDownArrowIndex As Integer = -1

        Public Sub New()
            MyBase.New()

            ' This style makes the control call OnNotifyMessage for each message it receives.
            SetStyle(ControlStyles.EnableNotifyMessage, True)
        End Sub

        Public Property Form() As FindForm
            Get
                Return mfrmFind
            End Get
            Set(ByVal Value As FindForm)
                mfrmFind = Value
            End Set
        End Property

#Region "Arrow keys and Enter in the list"

        <System.Diagnostics.DebuggerStepThrough()> Protected Overrides Sub OnNotifyMessage(ByVal m As Message)
            Try
                MyBase.OnNotifyMessage(m)

                If m.Msg = 135 Then
                    ' ORing onto the base result keeps the dialog codes the list view already
                    ' returns. The added bits make the dialog manager pass arrow keys and Enter to
                    ' the list view instead of using them for focus moves or the AcceptButton, so
                    ' Enter reaches OnKeyDown.
                    m.Result = New IntPtr(5 Or m.Result.ToInt32) ' 5 is added so WM_GETDLGCODE returns DLGC_WANTARROWS|DLGC_WANTALLKEYS
                End If

            Catch exc As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnNotifyMessage.", exc)
            End Try
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            Try
                MyBase.OnGotFocus(e)

                ' While the list has focus there is no AcceptButton, so Enter steps to the next
                ' hit instead of rerunning Find All.
                mfrmFind.AcceptButton = Nothing
            Catch exc As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnGotFocus.", exc)
            End Try
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            Try
                MyBase.OnLostFocus(e)

                ' Restores Find All as the Enter target once focus leaves the list.
                mfrmFind.AcceptButton = mfrmFind.mbtnFindAll
            Catch exc As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnLostFocus.", exc)
            End Try
        End Sub

#End Region

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                MyBase.OnKeyDown(e)

                ' F3 and Shift+F3 become Down and Up so the list's own navigation moves the
                ' selection.
                If e.KeyCode.Equals(Keys.F3) Then
                    'navigation via keyboarding with F3 and Shift F3
                    If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                        'Navigation backwards using Shift F3
                        SendMessage(Me.Handle, WM_KEYDOWN, VK_UP, 1)
                        SendMessage(Me.Handle, WM_KEYUP, VK_UP, 1)
                    Else
                        'Navigation forwards using F3
                        SendMessage(Me.Handle, WM_KEYDOWN, VK_DOWN, 1)
                        SendMessage(Me.Handle, WM_KEYUP, VK_DOWN, 1)
                    End If
                    ' Marking the key handled stops further processing of F3.
                    e.Handled = True
                ElseIf e.KeyCode.Equals(Keys.Enter) Then
                    'Attempting to eliminate some flickering using buttons for navigation
                    SendMessage(Me.Handle, WM_KEYDOWN, VK_DOWN, 1)
                    SendMessage(Me.Handle, WM_KEYUP, VK_DOWN, 1)
                    ' Enter is turned into Down, so it steps to the next hit and is not processed
                    ' further.
                    e.Handled = True
                End If

            Catch exc As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.OnKeyDown.", exc)
            End Try
        End Sub

    End Class

End Class

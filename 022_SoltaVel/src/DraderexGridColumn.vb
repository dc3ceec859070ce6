' Ties one C1FlexGrid column to an in-cell editor control and to a set of buffer-control
' properties the rest of the program reads. When the grid allows data changes, the constructor
' builds one editor that matches the column type and adds it, hidden, to the grid's controls; it
' is exposed as CellEditor and BufferControl. Editing runs as a cycle: StartEditing registers the
' editor as the grid's mActiveCellEditor, sizes it over the cell, copies the cell's colours and
' value, then shows and focuses it. UpdatePosition keeps it aligned while it is visible, and
' EndEditing, reached directly or through Leave, writes the text back unless Escape cancelled and
' then hides it. Each key goes to the grid's CheckForDeleteRow and NavigateToNewCell before the
' editor sees it, and entered data asks the grid for a new add row. The numeric and date editors
' reshape the text on load and on commit, and the numeric commit goes through FormatNumber with
' its BlankZeros rule.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils
Imports C1.Win.C1Command

''' <summary>
''' An instance holds one C1 column in mC1GridCol and at most one editor control. The nested editor
''' classes read this class's private mC1GridCol and call its private IsDataKey, which VB allows for
''' nested types.
''' </summary>
Public Class DraderexGridColumn : Implements iDraderexBufferControl, IDisposable

#Region "Enum : Control Type"
    ''' <summary>
    ''' Chooses what the constructor builds. Text, DateControl, LookupControl and NumericControl get
    ''' an in-cell editor. EmailControl, PrintersControl and CheckBoxControl get only a buffer
    ''' control. HyperLink matches no case, so it gets neither.
    ''' </summary>
    Public Enum ColumnType As Integer
        Text
        DateControl
        NumericControl
        LookupControl
        EmailControl
        PrintersControl
        CheckBoxControl
        HyperLink
    End Enum
#End Region

#Region "Public Interface : Grid Cell Editor"
    ''' <summary>
    ''' The grid uses this contract to drive an editor: StartEditing opens it on a row,
    ''' UpdatePosition realigns it while it is shown, and EndEditing commits and hides it.
    ''' CopyGridDataToGridControl loads a cell value into the editor, and CopyGridDataToGridCell
    ''' writes the editor text back.
    ''' </summary>
    Public Interface iGridCellEditor
        ReadOnly Property Row() As Integer
        ReadOnly Property Col() As Integer
        ReadOnly Property Grid() As draderexGrid
        '
        Sub StartEditing(ByVal Row As Integer)
        Sub CopyGridDataToGridControl(ByVal Row As Integer, ByVal Col As Integer)
        Sub EndEditing()
        Sub CopyGridDataToGridCell()
        Sub UpdatePosition()
    End Interface
#End Region

#Region "Special Grid Controls : draderexGrid Sub Classes"
#Region "Grid Custom Control: Text"
    ''' <summary>
    ''' Plain text editor that stores the text as typed. Unlike the other three editors, it asks for
    ''' a new add row from OnKeyDown on data keys, not from OnTextChanged.
    ''' </summary>
    Public Class draderexGridTextBox : Inherits draderexTextBox : Implements iGridCellEditor
        ''' <summary>
        ''' This is the grid that hosts the editor as a child control and whose cells are read and
        ''' written through its default indexer.
        ''' </summary>
        Private WithEvents _owner As draderexGrid
        Private _draderexGridCol As DraderexGridColumn
        ''' <summary>
        ''' The row under edit, fixed by StartEditing. The column is not stored here; it is read
        ''' each time from the owning column's current Index.
        ''' </summary>
        Private _row As Integer
        ''' <summary>
        ''' Escape sets this and StartEditing clears it. While it is True, CopyGridDataToGridCell
        ''' writes nothing, so the cell keeps its old value.
        ''' </summary>
        Private _cancel As Boolean
        ''' <summary>
        ''' A re-entrancy guard that is True only for the duration of EndEditing. It lets OnLeave
        ''' tell a focus loss caused by hiding the editor from one caused by the user.
        ''' </summary>
        Private _EndingEditMode As Boolean

        ''' <summary>
        ''' The editor starts hidden and borderless, and it lives in the grid's Controls, so its
        ''' Bounds are in grid client coordinates. Turning AutoSize off lets SetCellBounds give it
        ''' any cell height.
        ''' </summary>
        Public Sub New(ByVal owner As draderexGrid, ByVal draderexGridCol As DraderexGridColumn)
            Visible = False
            AutoSize = False
            BorderStyle = Windows.Forms.BorderStyle.None
            _cancel = False
            _owner = owner
            _owner.Controls.Add(Me)
            _draderexGridCol = draderexGridCol
        End Sub

#Region "Grid Cell Editor Properties"
        Public ReadOnly Property Row() As Integer _
        Implements iGridCellEditor.Row
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer _
        Implements iGridCellEditor.Col
            Get
                ' Because the Index is read on every call, the value follows the column if the
                ' grid reorders its columns.
                Return Me._draderexGridCol.mC1GridCol.Index
            End Get
        End Property

        Public ReadOnly Property Grid() As draderexGrid _
        Implements iGridCellEditor.Grid
            Get
                Return Me._owner
            End Get
        End Property
#End Region

        ''' <summary>
        ''' The order of steps is: register as active editor, reset the cancel flag, size over the
        ''' cell, take the cell colours, show and focus, then load the value.
        ''' </summary>
        Public Sub StartEditing(ByVal row As Integer) _
        Implements iGridCellEditor.StartEditing
            ' EndEditing clears this registration only while it still points at this editor, so a
            ' different editor registered later is left in place.
            _owner.mActiveCellEditor = Me
            _row = row
            _cancel = False
            'set up the initial state of the editor box
            Dim rcCell As Rectangle = _owner.GetCellRect(row, _draderexGridCol.mC1GridCol.Index, True)
            SetCellBounds(rcCell)
            'inherit cell style
            Dim cr As CellRange = _owner.GetCellRange(row, _draderexGridCol.mC1GridCol.Index)
            ' A cell with no Style of its own takes its colours from StyleDisplay, the style the
            ' grid renders it with. Otherwise the cell's own Style supplies BackColor and
            ' ForeColor.
            If cr.Style Is Nothing Then
                Me.BackColor = cr.StyleDisplay.BackColor
                Me.ForeColor = cr.StyleDisplay.ForeColor
            Else
                Me.BackColor = cr.Style.BackColor
                Me.ForeColor = cr.Style.ForeColor
            End If
            Visible = True
            Focus()
            'initialize value
            CopyGridDataToGridControl(_row, _draderexGridCol.mC1GridCol.Index)
        End Sub

        'Sub Methods (Interface: iGridCellEditor)
        Public Sub CopyGridDataToGridControl(ByVal Row As Integer, ByVal Col As Integer) _
        Implements iGridCellEditor.CopyGridDataToGridControl
            ' A Nothing cell loads as an empty string; any other value loads through ToString.
            If _owner(Row, Col) Is Nothing Then Me.Text = "" Else Me.Text = _owner(Row, Col).ToString
        End Sub

        Public Sub UpdatePosition() _
        Implements iGridCellEditor.UpdatePosition
            ' This does nothing while the editor is hidden, so the grid can call it on every
            ' scroll or resize whether or not an edit is open.
            If (Not Me.Visible) Then Return
            ' Get the cell rectangle
            Dim rc As Rectangle = _owner.GetCellRect(_row, _draderexGridCol.mC1GridCol.Index, False)
            ' Make sure that the control does not cross over into row headers and fixed rows
            Dim rcClip As Rectangle = _owner.ClientRectangle
            ' The clip area starts at the left edge of the first scrollable column and the top of
            ' the first scrollable row. The next two lines trim width and height by the same
            ' offsets, so the right and bottom edges stay at the client edges.
            rcClip.X = _owner.Cols(_owner.Cols.Fixed).Left
            rcClip.Y = _owner.Rows(_owner.Rows.Fixed).Top
            rcClip.Width -= rcClip.X
            rcClip.Height -= rcClip.Y
            ' Example: a 400x300 client with its first scrollable column at x=40 and first
            ' scrollable row at y=20 gives a clip of (40,20,360,280). A cell at x=10 with width 80
            ' is cut to x=40 with width 50. A cell scrolled fully out gives Rectangle.Empty, which
            ' SetCellBounds leaves at 0x0.
            rc = Rectangle.Intersect(rc, rcClip)
            SetCellBounds(rc)
        End Sub
        '/Sub Methods
        '
        'Private Sub Methods
        Private Sub SetCellBounds(ByVal rcCell As Rectangle)
            ' The editor is shrunk by one pixel on each axis and clamped at zero, so a 100x20 cell
            ' gives 99x19 and an empty rectangle stays 0x0.
            rcCell.Width -= 1
            If rcCell.Width < 0 Then rcCell.Width = 0
            rcCell.Height -= 1
            If rcCell.Height < 0 Then rcCell.Height = 0
            Bounds = rcCell
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            ' When the editor is being hidden by EndEditing, the Leave it raises is ignored here,
            ' which stops EndEditing from calling itself.
            If _EndingEditMode Then Exit Sub
            EndEditing()
        End Sub

        ''' <summary>
        ''' Nothing happens if the editor is already hidden or EndEditing is already running, so
        ''' repeated calls from Leave, Escape and the grid commit at most once per StartEditing.
        ''' </summary>
        Public Sub EndEditing() _
        Implements iGridCellEditor.EndEditing
            If (Not Me.Visible) OrElse (_EndingEditMode) Then Exit Sub
            ' The flag is set before the editor is hidden, because hiding a focused control can
            ' move focus and raise Leave.
            _EndingEditMode = True
            If _owner.mActiveCellEditor Is Me Then _owner.mActiveCellEditor = Nothing
            ' The value is written back while _row still names the edited row; this honours
            ' _cancel and a row that has since been removed.
            CopyGridDataToGridCell()
            Visible = False
            _EndingEditMode = False
        End Sub

        Public Sub CopyGridDataToGridCell() _
        Implements iGridCellEditor.CopyGridDataToGridCell
            'Update changed value from edit control to the grid
            If _cancel OrElse _row > _owner.Rows.Count - 1 Then Exit Sub
            ' Empty text is stored as Nothing, not as an empty string, which mirrors how
            ' CopyGridDataToGridControl turns Nothing into empty text. Rows past the grid's last
            ' row were skipped above, so a row deleted during the edit is never written.
            If Me.Text.Length = 0 Then _owner(_row, _draderexGridCol.mC1GridCol.Index) = Nothing Else _owner(_row, _draderexGridCol.mC1GridCol.Index) = CType(Me.Text, Object)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keydata As Keys) As Boolean
            ' Tab is claimed as an input key, so it reaches OnKeyDown, where the grid's handlers
            ' see it first, instead of the form using it to move focus to the next control.
            If keydata = Keys.Tab Then Return True
            Return MyBase.IsInputKey(keydata)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            Dim bHandledKey As Boolean
            ' Delete-row handling comes first, then grid navigation. A key that either one handles
            ' is marked handled and never reaches the text box.
            bHandledKey = _owner.CheckForDeleteRow(e.KeyCode)
            If bHandledKey Then e.Handled = True : Exit Sub
            bHandledKey = _owner.NavigateToNewCell(e.KeyCode)
            If bHandledKey Then e.Handled = True : Exit Sub
            Select Case e.KeyCode
                ' Escape sets _cancel and then focuses the grid. That focus change raises Leave,
                ' which calls EndEditing, and CopyGridDataToGridCell then skips the write, so the
                ' cell keeps its previous value.
                Case Keys.Escape
                    _cancel = True
                    _owner.Focus()
                    e.Handled = True
                Case Else
                    ' If user types data, make sure a new add row exists...
                    If _draderexGridCol.IsDataKey(e.KeyCode) Then
                        ' IsDataKey rejects lone Shift, Ctrl and Alt presses and any key pressed
                        ' while Alt or Ctrl is held, so shortcuts do not create an add row.
                        _owner.MakeNewAddRowIfNeeded()
                    End If
                    ' Keys not handled above go to the base text box for normal editing.
                    MyBase.OnKeyDown(e)
            End Select
        End Sub
        '/Private Sub Methods
    End Class
#End Region

#Region "Grid Custom Control: Look Up"
    ''' <summary>
    ''' The lookup editor runs the same cycle as the text editor. It adds an Assistor button beside
    ''' the text that opens a lookup form through ShowAssistorForm, and it asks for a new add row
    ''' from OnTextChanged.
    ''' </summary>
    Public Class draderexGridLookupTextBox : Inherits draderexLookupTextBox : Implements iGridCellEditor
        Private WithEvents _owner As draderexGrid
        Private _draderexGridCol As DraderexGridColumn
        Private _row As Integer
        Private _cancel As Boolean
        Private _EndingEditMode As Boolean

        Public Sub New(ByVal owner As draderexGrid, ByVal draderexGridCol As DraderexGridColumn)
            Visible = False
            AutoSize = False
            BorderStyle = Windows.Forms.BorderStyle.None
            _cancel = False
            _owner = owner
            _owner.Controls.Add(Me)
            _draderexGridCol = draderexGridCol
        End Sub

#Region "Grid Cell Editor Properties"
        Public ReadOnly Property Row() As Integer _
        Implements iGridCellEditor.Row
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer _
        Implements iGridCellEditor.Col
            Get
                Return Me._draderexGridCol.mC1GridCol.Index
            End Get
        End Property

        Public ReadOnly Property Grid() As draderexGrid _
        Implements iGridCellEditor.Grid
            Get
                Return Me._owner
            End Get
        End Property
#End Region

        Public Sub StartEditing(ByVal row As Integer) _
        Implements iGridCellEditor.StartEditing
            _owner.mActiveCellEditor = Me
            _row = row
            _cancel = False
            'set up the initial state of the editor box
            Dim rcCell As Rectangle = _owner.GetCellRect(row, _draderexGridCol.mC1GridCol.Index, True)
            SetCellBounds(rcCell)
            'inherit cell style
            Dim cr As CellRange = _owner.GetCellRange(row, _draderexGridCol.mC1GridCol.Index)
            If cr.Style Is Nothing Then
                Me.BackColor = cr.StyleDisplay.BackColor
                Me.ForeColor = cr.StyleDisplay.ForeColor
            Else
                Me.BackColor = cr.Style.BackColor
                Me.ForeColor = cr.Style.ForeColor
            End If
            ' The Assistor button is enabled only after the editor is shown; the text area is
            ' sized by SetCellBounds to leave room for it.
            Visible = True
            'enable the assistor button
            Assistor.Enabled = True

            Focus()
            'initialize value
            CopyGridDataToGridControl(_row, _draderexGridCol.mC1GridCol.Index)
        End Sub

        'Sub Methods
        Public Sub CopyGridDataToGridControl(ByVal Row As Integer, ByVal Col As Integer) _
        Implements iGridCellEditor.CopyGridDataToGridControl
            ' Same load rule as the text editor: Nothing becomes empty text and anything else goes
            ' through ToString.
            If _owner(Row, Col) Is Nothing Then Me.Text = "" Else Me.Text = _owner(Row, Col).ToString
        End Sub

        Public Sub UpdatePosition() _
        Implements iGridCellEditor.UpdatePosition
            If (Not Me.Visible) Then Return
            ' Get the cell rectangle
            Dim rc As Rectangle = _owner.GetCellRect(_row, _draderexGridCol.mC1GridCol.Index, False)
            ' Make sure that the control does not cross over into row headers and fixed rows
            Dim rcClip As Rectangle = _owner.ClientRectangle
            rcClip.X = _owner.Cols(_owner.Cols.Fixed).Left
            rcClip.Y = _owner.Rows(_owner.Rows.Fixed).Top
            rcClip.Width -= rcClip.X
            rcClip.Height -= rcClip.Y
            rc = Rectangle.Intersect(rc, rcClip)
            SetCellBounds(rc)
        End Sub

        'Private Sub Methods
        Private Sub SetCellBounds(ByVal rc As Rectangle)
            ' This runs twice. Each pass starts again from rc and reads Assistor.Width anew, so
            ' the second pass uses the button width as it stands after the first Bounds
            ' assignment. Example: a 120x22 cell with an 18-pixel button gives 101x21.
            For i As Integer = 1 To 2
                Dim rcCell As Rectangle = rc
                ' Allocate the button column if this is a cell
                rcCell.Width -= Assistor.Width + 1
                If rcCell.Width < 0 Then rcCell.Width = 0
                rcCell.Height -= 1
                If rcCell.Height < 0 Then rcCell.Height = 0
                Bounds = rcCell
            Next i
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            If _EndingEditMode Then Exit Sub
            ' If focus moved to the editor's own Assistor button, the edit stays open and the
            ' lookup form is shown. Any other focus loss commits through EndEditing.
            If Assistor.Focused Then
                ShowAssistorForm()
            Else
                EndEditing()
            End If
        End Sub

        Public Sub EndEditing() _
        Implements iGridCellEditor.EndEditing
            If (Not Me.Visible) OrElse (_EndingEditMode) Then Exit Sub
            _EndingEditMode = True

            If _owner.mActiveCellEditor Is Me Then _owner.mActiveCellEditor = Nothing
            CopyGridDataToGridCell()
            Me.Visible = False
            _EndingEditMode = False
        End Sub

        Public Sub CopyGridDataToGridCell() _
        Implements iGridCellEditor.CopyGridDataToGridCell
            'Update changed value from edit control to the grid
            If _cancel OrElse _row > _owner.Rows.Count - 1 Then Exit Sub
            If Me.Text.Length = 0 Then _owner(_row, _draderexGridCol.mC1GridCol.Index) = Nothing Else _owner(_row, _draderexGridCol.mC1GridCol.Index) = CType(Me.Text, Object)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keydata As Keys) As Boolean
            If keydata = Keys.Tab Then Return True
            Return MyBase.IsInputKey(keydata)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            Dim bHandledKey As Boolean
            bHandledKey = _owner.CheckForDeleteRow(e.KeyCode)
            If bHandledKey Then e.Handled = True : Exit Sub
            bHandledKey = _owner.NavigateToNewCell(e.KeyCode)
            If bHandledKey Then e.Handled = True : Exit Sub
            ' Alt+Down opens the lookup form. It is checked after the grid's delete and navigation
            ' handlers, so those keep priority.
            If My.Computer.Keyboard.AltKeyDown AndAlso e.KeyCode = Keys.Down Then
                ShowAssistorForm()
                e.Handled = True
                Exit Sub
            End If
            'If user hits "escape" then cancel edit mode...
            Select Case e.KeyCode
                Case Keys.Escape
                    _cancel = True
                    _owner.Focus()
                    e.Handled = True
                Case Else
                    MyBase.OnKeyDown(e)
            End Select
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            MyBase.OnTextChanged(e)
            ' Any non-empty text asks the grid for a new add row. This includes text loaded by
            ' CopyGridDataToGridControl, because setting Text raises TextChanged when the value
            ' changes.
            If Me.Text.Length > 0 Then _owner.MakeNewAddRowIfNeeded()
        End Sub
        '/Private Sub Methods
    End Class
#End Region

#Region "Grid Custom Control: Numeric"
    ''' <summary>
    ''' Numeric editor with an Assistor button. It strips "$" and "," on load, and on commit it
    ''' reformats through FormatNumber when the base validation passes.
    ''' </summary>
    Public Class DRADEREXGridNumeric : Inherits DRADEREXNumeric : Implements iGridCellEditor
        Private WithEvents _owner As draderexGrid
        Private _draderexGridCol As DraderexGridColumn
        Private _row As Integer
        Private _cancel As Boolean
        Private _EndingEditMode As Boolean
        ''' <summary>
        ''' True from OnLeave until the next StartEditing. While it is set, text changes do not ask
        ''' the grid for a new add row.
        ''' </summary>
        Private bLeaving As Boolean

        Public Sub New(ByVal owner As draderexGrid, ByVal draderexGridCol As DraderexGridColumn)
            Visible = False
            AutoSize = False
            BorderStyle = Windows.Forms.BorderStyle.None
            _cancel = False
            _owner = owner
            _owner.Controls.Add(Me)
            _draderexGridCol = draderexGridCol
        End Sub

#Region "Grid Cell Editor Properties"
        Public ReadOnly Property Row() As Integer _
        Implements iGridCellEditor.Row
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer _
        Implements iGridCellEditor.Col
            Get
                Return Me._draderexGridCol.mC1GridCol.Index
            End Get
        End Property

        Public ReadOnly Property Grid() As draderexGrid _
        Implements iGridCellEditor.Grid
            Get
                Return Me._owner
            End Get
        End Property
        '/Grid Cell Editor Property
#End Region

        Public Sub StartEditing(ByVal row As Integer) _
        Implements iGridCellEditor.StartEditing
            ' This is cleared at the start of each edit, so a previous Leave does not suppress
            ' add-row requests in the new edit.
            bLeaving = False
            _owner.mActiveCellEditor = Me
            _row = row
            _cancel = False
            'set up the initial state of the editor box
            Dim rcCell As Rectangle = _owner.GetCellRect(row, _draderexGridCol.mC1GridCol.Index, True)
            SetCellBounds(rcCell)
            'inherit cell style
            Dim cr As CellRange = _owner.GetCellRange(row, _draderexGridCol.mC1GridCol.Index)
            If cr.Style Is Nothing Then
                Me.BackColor = cr.StyleDisplay.BackColor
                Me.ForeColor = cr.StyleDisplay.ForeColor
            Else
                Me.BackColor = cr.Style.BackColor
                Me.ForeColor = cr.Style.ForeColor
            End If
            Visible = True
            'enable the assistor button
            Assistor.Enabled = True
            Focus()
            'initialize value
            CopyGridDataToGridControl(_row, _draderexGridCol.mC1GridCol.Index)
        End Sub

        'Sub Methods
        Public Sub CopyGridDataToGridControl(ByVal Row As Integer, ByVal Col As Integer) _
        Implements iGridCellEditor.CopyGridDataToGridControl
            'Strip currency symbols and thousands separators before editing
            If _owner(Row, Col) Is Nothing Then Me.Text = "" Else Me.Text = _owner(Row, Col).ToString.Replace("$", "").Replace(",", "")
        End Sub

        Public Sub UpdatePosition() _
        Implements iGridCellEditor.UpdatePosition
            If (Not Me.Visible) Then Return
            ' Get the cell rectangle
            Dim rc As Rectangle = _owner.GetCellRect(_row, _draderexGridCol.mC1GridCol.Index, False)
            ' Make sure that the control does not cross over into row headers and fixed rows
            Dim rcClip As Rectangle = _owner.ClientRectangle
            rcClip.X = _owner.Cols(_owner.Cols.Fixed).Left
            rcClip.Y = _owner.Rows(_owner.Rows.Fixed).Top
            rcClip.Width -= rcClip.X
            rcClip.Height -= rcClip.Y
            rc = Rectangle.Intersect(rc, rcClip)
            SetCellBounds(rc)
        End Sub
        '/Sub Methods

        'Private Sub Methods
        Private Sub SetCellBounds(ByVal rc As Rectangle)
            ' Same two-pass sizing as the lookup editor: the width loses the Assistor width plus
            ' one pixel, the height loses one pixel, and both are clamped at zero.
            For i As Integer = 1 To 2
                Dim rcCell As Rectangle = rc
                ' Allocate the button column if this is a cell
                rcCell.Width -= Assistor.Width + 1
                If rcCell.Width < 0 Then rcCell.Width = 0
                rcCell.Height -= 1
                If rcCell.Height < 0 Then rcCell.Height = 0
                Bounds = rcCell
            Next i
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            ' The flag is set before the base Leave handling runs, so any TextChanged raised
            ' during or after leaving skips MakeNewAddRowIfNeeded.
            bLeaving = True
            MyBase.OnLeave(e)
            If _EndingEditMode Then Exit Sub
            ' As in the lookup editor, focus moving to the Assistor button shows its form instead
            ' of committing.
            If Assistor.Focused Then
                ShowAssistorForm()
            Else
                EndEditing()
            End If
        End Sub

        Public Sub EndEditing() _
        Implements iGridCellEditor.EndEditing
            ' The guard, the active-editor release and the hide order match the text editor; the
            ' difference is in CopyGridDataToGridCell.
            If (Not Me.Visible) OrElse (_EndingEditMode) Then Exit Sub
            _EndingEditMode = True
            If _owner.mActiveCellEditor Is Me Then _owner.mActiveCellEditor = Nothing
            CopyGridDataToGridCell()
            Me.Visible = False
            _EndingEditMode = False
        End Sub

        ''' <summary>
        ''' The commit is the reverse of the load. Example: the cell "$1,234.50" loads as "1234.50".
        ''' If the base Validate returns True, FormatNumber rewrites it with the column's Format;
        ''' with "$#,##0.00" under a culture that uses "," for thousands, that gives "$1,234.50"
        ''' again.
        ''' </summary>
        Public Sub CopyGridDataToGridCell() _
        Implements iGridCellEditor.CopyGridDataToGridCell
            'Update changed value from edit control to the grid
            If _cancel OrElse _row > _owner.Rows.Count - 1 Then Exit Sub
            ' Empty text stores Nothing. When the base Validate returns False, the raw text is
            ' stored unformatted.
            If Me.Text.Length = 0 Then
                _owner(_row, _draderexGridCol.mC1GridCol.Index) = Nothing
            Else
                'Valid data is formatted; otherwise the text is stored as entered.
                If MyBase.Validate() Then _owner(_row, _draderexGridCol.mC1GridCol.Index) = _draderexGridCol.FormatNumber(Me.Text) Else _owner(_row, _draderexGridCol.mC1GridCol.Index) = CType(Me.Text, Object)
            End If
        End Sub

        Protected Overrides Function IsInputKey(ByVal keydata As Keys) As Boolean
            ' Tab is claimed for the same reason as in the text editor, so the grid's navigation
            ' handler sees it.
            If keydata = Keys.Tab Then Return True
            Return MyBase.IsInputKey(keydata)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            Dim bHandledKey As Boolean
            bHandledKey = _owner.CheckForDeleteRow(e.KeyCode)
            If bHandledKey Then e.Handled = True : Exit Sub
            bHandledKey = _owner.NavigateToNewCell(e.KeyCode)
            If bHandledKey Then e.Handled = True : Exit Sub
            ' Alt+Down opens the Assistor form, after the grid's delete and navigation checks, as
            ' in the lookup editor.
            If My.Computer.Keyboard.AltKeyDown AndAlso e.KeyCode = Keys.Down Then
                ShowAssistorForm()
                e.Handled = True
                Exit Sub
            End If
            Select Case e.KeyCode
                ' Escape follows the same cancel chain: set _cancel, focus the grid, Leave, then
                ' EndEditing with no write.
                Case Keys.Escape
                    _cancel = True
                    _owner.Focus()
                    e.Handled = True
                Case Else
                    MyBase.OnKeyDown(e)
            End Select
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            MyBase.OnTextChanged(e)
            ' Non-empty text asks for an add row only while the editor is not leaving.
            If Me.Text.Length > 0 AndAlso Not bLeaving Then
                _owner.MakeNewAddRowIfNeeded()
            End If
        End Sub
        '/Private Sub Methods
    End Class
#End Region

#Region "Grid Custom Control: Date Control"
    ''' <summary>
    ''' Date editor with an Assistor button. It stores dates with dashes and edits them without, so
    ''' CopyGridDataToGridControl removes "-" and CopyGridDataToGridCell puts dashes back into
    ''' six-character entries.
    ''' </summary>
    Public Class DRADEREXGridDateBox : Inherits draderexDateBox : Implements iGridCellEditor
        Private WithEvents _owner As draderexGrid
        Private _draderexGridCol As DraderexGridColumn
        Private _row As Integer
        Private _cancel As Boolean
        Private _EndingEditMode As Boolean

        Public Sub New(ByVal owner As draderexGrid, ByVal draderexGridCol As DraderexGridColumn)
            Visible = False
            AutoSize = False
            BorderStyle = Windows.Forms.BorderStyle.None
            _cancel = False
            _owner = owner
            _owner.Controls.Add(Me)
            _draderexGridCol = draderexGridCol
        End Sub

#Region "Grid Cell Editor Properties"
        Public ReadOnly Property Row() As Integer _
        Implements iGridCellEditor.Row
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer _
        Implements iGridCellEditor.Col
            Get
                Return Me._draderexGridCol.mC1GridCol.Index
            End Get
        End Property

        Public ReadOnly Property Grid() As draderexGrid _
        Implements iGridCellEditor.Grid
            Get
                Return Me._owner
            End Get
        End Property
#End Region

        Public Sub StartEditing(ByVal row As Integer) _
        Implements iGridCellEditor.StartEditing
            _owner.mActiveCellEditor = Me
            _row = row
            _cancel = False
            'set up the initial state of the editor box
            Dim rcCell As Rectangle = _owner.GetCellRect(row, _draderexGridCol.mC1GridCol.Index, True)
            SetCellBounds(rcCell)
            'inherit cell style
            Dim cr As CellRange = _owner.GetCellRange(row, _draderexGridCol.mC1GridCol.Index)
            If cr.Style Is Nothing Then
                Me.BackColor = cr.StyleDisplay.BackColor
                Me.ForeColor = cr.StyleDisplay.ForeColor
            Else
                Me.BackColor = cr.Style.BackColor
                Me.ForeColor = cr.Style.ForeColor
            End If
            ' The editor is shown before the Assistor button is enabled and before it takes focus;
            ' the value is loaded last, with dashes removed.
            Visible = True
            'enable the assistor button
            Assistor.Enabled = True

            Focus()
            'initialize value
            CopyGridDataToGridControl(_row, _draderexGridCol.mC1GridCol.Index)
        End Sub

        'Sub Methods
        Public Sub CopyGridDataToGridControl(ByVal Row As Integer, ByVal Col As Integer) _
        Implements iGridCellEditor.CopyGridDataToGridControl
            'Strip the date dashes before editing
            If _owner(Row, Col) Is Nothing Then Me.Text = "" Else Me.Text = _owner(Row, Col).ToString.Replace("-", "")
        End Sub

        Public Sub UpdatePosition() _
        Implements iGridCellEditor.UpdatePosition
            ' Same clipping as the other editors, so the editor never overlaps fixed rows or
            ' columns after a scroll.
            If (Not Me.Visible) Then Return
            ' Get the cell rectangle
            Dim rc As Rectangle = _owner.GetCellRect(_row, _draderexGridCol.mC1GridCol.Index, False)
            ' Make sure that the control does not cross over into row headers and fixed rows
            Dim rcClip As Rectangle = _owner.ClientRectangle
            rcClip.X = _owner.Cols(_owner.Cols.Fixed).Left
            rcClip.Y = _owner.Rows(_owner.Rows.Fixed).Top
            rcClip.Width -= rcClip.X
            rcClip.Height -= rcClip.Y
            rc = Rectangle.Intersect(rc, rcClip)
            SetCellBounds(rc)
        End Sub

        ''' <summary>
        ''' Same two-pass sizing as the lookup editor, which leaves room on the right for the
        ''' Assistor button.
        ''' </summary>
        Private Sub SetCellBounds(ByVal rc As Rectangle)
            For i As Integer = 1 To 2
                Dim rcCell As Rectangle = rc
                ' Allocate the button column if this is a cell
                rcCell.Width -= Assistor.Width + 1
                If rcCell.Width < 0 Then rcCell.Width = 0
                rcCell.Height -= 1
                If rcCell.Height < 0 Then rcCell.Height = 0
                Bounds = rcCell
            Next i
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            If _EndingEditMode Then Exit Sub
            ' Focus moving to the Assistor button keeps the edit open and shows the date form; any
            ' other focus loss commits.
            If Assistor.Focused Then
                ShowAssistorForm()
            Else
                EndEditing()
            End If
        End Sub

        Public Sub EndEditing() _
        Implements iGridCellEditor.EndEditing
            If (Not Me.Visible) OrElse (_EndingEditMode) Then Exit Sub

            _EndingEditMode = True

            If _owner.mActiveCellEditor Is Me Then _owner.mActiveCellEditor = Nothing
            CopyGridDataToGridCell()
            Me.Visible = False
            _EndingEditMode = False
        End Sub

        ''' <summary>
        ''' The length test comes before the empty test. Example: "123456" is stored as "12-34-56",
        ''' which is the form CopyGridDataToGridControl turns back into "123456" on the next load.
        ''' </summary>
        Public Sub CopyGridDataToGridCell() _
        Implements iGridCellEditor.CopyGridDataToGridCell
            'Update changed value from edit control to the grid
            If _cancel OrElse _row > _owner.Rows.Count - 1 Then Exit Sub
            'If date is in non dashed MMDDYY format, convert to the dashed date format
            If Me.Text.Length = 6 Then
                ' Any six-character text is split this way without checking its characters. Other
                ' lengths, including already-dashed input such as "12-34-56", are stored exactly
                ' as typed.
                _owner(_row, _draderexGridCol.mC1GridCol.Index) = Me.Text.Substring(0, 2) & "-" & Me.Text.Substring(2, 2) & "-" & Me.Text.Substring(4, 2)
            Else
                ' An empty entry stores Nothing.
                If Me.Text.Length = 0 Then _owner(_row, _draderexGridCol.mC1GridCol.Index) = Nothing Else _owner(_row, _draderexGridCol.mC1GridCol.Index) = CType(Me.Text, Object)
            End If

        End Sub

        Protected Overrides Function IsInputKey(ByVal keydata As Keys) As Boolean
            If keydata = Keys.Tab Then Return True
            Return MyBase.IsInputKey(keydata)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            ' The key order matches the other editors: delete row, then navigation, then Alt+Down,
            ' then Escape, then the base control.
            Dim bHandledKey As Boolean
            bHandledKey = _owner.CheckForDeleteRow(e.KeyCode)
            If bHandledKey Then e.Handled = True : Exit Sub
            bHandledKey = _owner.NavigateToNewCell(e.KeyCode)
            If bHandledKey Then e.Handled = True : Exit Sub
            If My.Computer.Keyboard.AltKeyDown AndAlso e.KeyCode = Keys.Down Then
                ShowAssistorForm()
                e.Handled = True
                Exit Sub
            End If
            Select Case e.KeyCode
                Case Keys.Escape
                    _cancel = True
                    _owner.Focus()
                    e.Handled = True
                Case Else
                    MyBase.OnKeyDown(e)
            End Select
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            MyBase.OnTextChanged(e)
            ' As in the lookup editor, any non-empty text, loaded or typed, asks the grid for a
            ' new add row.
            If Me.Text.Length > 0 Then _owner.MakeNewAddRowIfNeeded()
        End Sub
    End Class
#End Region
#End Region

#Region "C1 Flex Grid Column Control"
    ' C1 Flex Grid Column Definitions
    Private WithEvents draderexDateCtl As DRADEREXGridDateBox
    ''' <summary>
    ''' These WithEvents fields hold the editor or buffer controls. The constructor sets at most one
    ''' of them, chosen by the column type, and Dispose releases whichever is set.
    ''' </summary>
    Private WithEvents draderexLookupCtl As draderexGridLookupTextBox
    Private WithEvents draderexNumericCtl As DRADEREXGridNumeric
    Private WithEvents draderexTextBoxCtl As draderexGridTextBox
    Private WithEvents draderexEmailTextBoxCtl As draderexEmailTextBox
    Private WithEvents draderexPrintersTextBoxCtl As draderexPrintersTextBox
    Private WithEvents draderexCheckBoxCtl As amsCheckbox
    ''' <summary>
    ''' These are the digits 1 to 9 with 0 left out on purpose. FormatNumber uses them to decide
    ''' whether a value has any non-zero digit.
    ''' </summary>
    Private nums() As Char = {"1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}
#End Region

    ''' <summary>
    ''' Set to an empty string by the constructor; nothing else in this class changes it.
    ''' </summary>
    Private mCtlErrorMessage As String

    ''' <summary>
    ''' The in-cell editor for Text, DateControl, LookupControl and NumericControl columns; Nothing
    ''' for every other column type or when the grid does not allow changes.
    ''' </summary>
    Private mGridCellEditor As iGridCellEditor
    'Implement Interface iDraderexBufferControl
    Private mBufferControl As iDraderexBufferControl
    ''' <summary>
    ''' When True, FormatNumber returns an empty string for any value with no digit from 1 to 9.
    ''' </summary>
    Private mBlankZeros As Boolean
    Private mColType As ColumnType
    Private mGrid As draderexGrid
    ''' <summary>
    ''' The C1 column this object describes. The nested editors read its Index to find their cell,
    ''' and FormatNumber reads its Format.
    ''' </summary>
    Private mC1GridCol As C1.Win.C1FlexGrid.Column

#Region "Private Variables : Buffer Control Properties"
    ''' <summary>
    ''' Backing stores for the buffer-control properties below. mLength is also overwritten by the
    ''' draderexMaxLength setter.
    ''' </summary>
    Private mRowControlColumn As Boolean
    Private mAutoEnterField As Boolean
    Private mControlState As iDraderexBufferControl.buffCtlState
    Private mDataSource As String
    Private mEnhancement As String
    Private mFieldChanged As Boolean
    Private mFieldPosition As Integer
    Private mHasError As Boolean
    Private mInBuffer As Boolean
    Private mKeyableScreens As String
    Private mLength As Integer
    Private mReadonly As Boolean
    Private mTextBuffer As String
#End Region


    Public ReadOnly Property ControlErrorMessage() As String
        Get
            Return mCtlErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the grid disallows changes, and also for Email, Printers, CheckBox and
    ''' HyperLink columns, so callers must check before calling StartEditing.
    ''' </summary>
    Public ReadOnly Property CellEditor() As iGridCellEditor
        Get
            Return mGridCellEditor
        End Get
    End Property

    ''' <summary>
    ''' For the four in-cell editor types this is the same object as CellEditor. It is Nothing for
    ''' HyperLink columns and whenever the grid disallows changes.
    ''' </summary>
    Public ReadOnly Property BufferControl() As iDraderexBufferControl
        Get
            Return mBufferControl
        End Get
    End Property

    ''' <summary>
    ''' Each typed accessor from here on returns Nothing unless the column was built with the
    ''' matching ColumnType on a grid that allows changes.
    ''' </summary>
    Public ReadOnly Property draderexDateControl() As DRADEREXGridDateBox
        Get
            Return draderexDateCtl
        End Get
    End Property

    Public ReadOnly Property draderexLookUpControl() As draderexGridLookupTextBox
        Get
            Return draderexLookupCtl
        End Get
    End Property

    Public ReadOnly Property draderexNumericControl() As DRADEREXGridNumeric
        Get
            Return draderexNumericCtl
        End Get
    End Property

    Public ReadOnly Property draderexTextBoxControl() As draderexGridTextBox
        Get
            Return draderexTextBoxCtl
        End Get
    End Property

    Public ReadOnly Property draderexEmailControl() As draderexEmailTextBox
        Get
            Return draderexEmailTextBoxCtl
        End Get
    End Property

    Public ReadOnly Property draderexPrinterControl() As draderexPrintersTextBox
        Get
            Return draderexPrintersTextBoxCtl
        End Get
    End Property

    Public ReadOnly Property draderexCheckBoxControl() As amsCheckbox
        Get
            Return draderexCheckBoxCtl
        End Get
    End Property

    ''' <summary>
    ''' Builds the column's editor. The grid is stored before any editor is created, because each
    ''' editor's constructor adds itself to that grid's Controls.
    ''' </summary>
    Public Sub New(ByVal draderexColumnType As ColumnType, ByVal grid As C1FlexGrid, ByVal C1GrdColumn As C1.Win.C1FlexGrid.Column)
        Try

            mColType = draderexColumnType

            mGrid = grid
            mC1GridCol = C1GrdColumn

            'Create grid cell editor and link to the grid
            If mGrid.mAllowsDataChanges Then
                ' The Select runs only when the grid's mAllowsDataChanges is True. On a grid that
                ' disallows changes, every editor field, CellEditor and BufferControl stay
                ' Nothing.
                Select Case mColType
                    Case ColumnType.Text
                        draderexTextBoxCtl = New draderexGridTextBox(mGrid, Me)
                        mGridCellEditor = draderexTextBoxCtl
                        ' One object serves both roles, so grid editing and buffer handling act on
                        ' the same control.
                        mBufferControl = draderexTextBoxCtl

                    Case ColumnType.DateControl
                        draderexDateCtl = New DRADEREXGridDateBox(mGrid, Me)
                        mGridCellEditor = draderexDateCtl
                        mBufferControl = draderexDateCtl

                    Case ColumnType.LookupControl
                        draderexLookupCtl = New draderexGridLookupTextBox(mGrid, Me)
                        mGridCellEditor = draderexLookupCtl
                        mBufferControl = draderexLookupCtl

                    Case ColumnType.NumericControl
                        draderexNumericCtl = New DRADEREXGridNumeric(mGrid, Me)
                        mGridCellEditor = draderexNumericCtl
                        mBufferControl = draderexNumericCtl

                    Case ColumnType.EmailControl
                        ' Email, Printers and CheckBox controls are created without a grid owner
                        ' and are not set as CellEditor, so the grid cannot drive them through
                        ' iGridCellEditor.
                        draderexEmailTextBoxCtl = New draderexEmailTextBox()
                        mBufferControl = draderexEmailTextBoxCtl


                    Case ColumnType.PrintersControl
                        draderexPrintersTextBoxCtl = New draderexPrintersTextBox()
                        mBufferControl = draderexPrintersTextBoxCtl


                    Case ColumnType.CheckBoxControl
                        draderexCheckBoxCtl = New amsCheckbox()
                        mBufferControl = draderexCheckBoxCtl
                End Select
            End If
            ' These two lines run for every column type, including HyperLink and columns on grids
            ' that disallow changes.
            mCtlErrorMessage = ""
            mInBuffer = True                'Input fields automatically placed in Data Buffer.
        Catch ex As Exception
            ' Errors are shown in a dialog and not rethrown, so the caller still gets an object,
            ' possibly with some fields left unset.
            GarreFenDlg.ShowError("An error occurred in DraderexGridColumn.DraderexColumnType.", ex)
        End Try
    End Sub

    Public Property BlankZeros() As Boolean
        ' 
        ' Summary:
        '     Gets or sets the blank zeros flag for the control. If blank zeros is true and
        '     the contents of the control are numeric field with a value of zero; the control
        '     displays nothing (i.e. blank field).
        ' 
        ' Value:
        '     true if the control’s content is to be blanked when the numeric value of the control's
        '     content is zero. false if the control's numeric values of zero are displayed.
        Get
            ' Only FormatNumber reads this flag, so it affects what the numeric editor stores on
            ' commit.
            Return mBlankZeros
        End Get
        Set(value As Boolean)
            mBlankZeros = value
        End Set
    End Property

    Public ReadOnly Property ColType() As ColumnType
        Get
            Return mColType
        End Get
    End Property

    Public ReadOnly Property Grid() As draderexGrid
        Get
            Return mGrid
        End Get
    End Property

    Public ReadOnly Property C1GridCol() As Column
        Get
            Return mC1GridCol
        End Get
    End Property

#Region "Public Properties : Implements iDraderexBufferControl"

    ''' <summary>
    ''' Not part of iDraderexBufferControl; a plain per-column flag stored for other code to read.
    ''' </summary>
    Public Property draderexRowControlColumn() As Boolean
        Get
            Return mRowControlColumn
        End Get
        Set(ByVal Value As Boolean)
            mRowControlColumn = Value
        End Set
    End Property

    Public Property draderexAutoEnterField() As Boolean _
    Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnterField = Value
        End Set
    End Property

    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState _
     Implements iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mControlState = Value
        End Set
    End Property


    ''' <summary>
    ''' Not part of iDraderexBufferControl; stored only, with nothing in this class reading it.
    ''' </summary>
    Public Property draderexDataSource() As String
        Get
            Return mDataSource
        End Get
        Set(ByVal Value As String)
            mDataSource = Value
        End Set
    End Property


    Public Property draderexEnhancement() As String _
    Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            mEnhancement = Value
        End Set
    End Property


    Public Property draderexFieldChanged() As Boolean _
    Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property

    Public Property draderexFieldPosition() As Integer _
    Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property


    Public Property draderexHasError() As Boolean _
    Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property


    Public Property draderexInBuffer() As Boolean _
    Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property

    Public Property draderexKeyableScreens() As String _
    Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property


    Public Property draderexLength() As Integer _
    Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property


    ''' <summary>
    ''' Not part of iDraderexBufferControl, and separate from draderexOriginalReadOnlyState; nothing
    ''' here applies it to the editor.
    ''' </summary>
    Public Property draderexReadonly() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)
            mReadonly = Value
        End Set
    End Property


    Public Property draderexTextBuffer() As String _
    Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal Value As String)
            mTextBuffer = Value
        End Set
    End Property
#End Region

#Region "Public Function : Implements iDraderexBufferControl"
    Public Function draderexValidate() As Boolean _
     Implements iDraderexBufferControl.draderexValidate
    End Function
#End Region

#Region "Public Event : Implements iDraderexBufferControl"
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler _
    Implements iDraderexBufferControl.ProcessControl
#End Region

#Region "Private Variables : Implements iDraderexBufferControl"
    ''' <summary>
    ''' Backing stores for the interface properties that follow; each one is a direct get/set with
    ''' no checks.
    ''' </summary>
    Private mColumn As Integer
    Private mName As String
    Private mNumber As Integer
    Private mOriginalDimensions As Rectangle
    Private mRow As Integer
    Private mFieldType As Main.draderexFieldTypes
    Private mOriginalEnhancement As String
    Private mOriginalReadOnlyState As Boolean
    Private mColServerSequence As Integer
    Private mColWidthInM As Single
    Private mColWidthInMServer As Single
    Private mErrorString As String
    Private mMaxLength As Integer
#End Region

#Region "Public Property : Implements iDraderexBufferControl"
    Public Property draderexColumn() As Integer _
    Implements iDraderexBufferControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Public Property draderexName() As String _
    Implements iDraderexBufferControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property


    Public Property draderexNumber() As Integer _
    Implements iDraderexBufferControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property


    Public Property draderexOriginalDimensions() As System.Drawing.Rectangle _
    Implements iDraderexBufferControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property


    Public Property draderexRow() As Integer _
    Implements iDraderexBufferControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property


    Public Property draderexFieldType() As Main.draderexFieldTypes _
    Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property


    Public Property draderexOriginalEnhancement() As String _
    Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property


    Public Property draderexOriginalReadOnlyState() As Boolean _
    Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Stored only; nothing in this class reads it or the two column-width values that follow.
    ''' </summary>
    Public Property ColServerSequence() As Integer
        Get
            Return mColServerSequence
        End Get
        Set(ByVal Value As Integer)
            mColServerSequence = Value
        End Set
    End Property

    Public Property ColWidthInM() As Single
        Get
            Return mColWidthInM
        End Get
        Set(value As Single)
            mColWidthInM = value
        End Set
    End Property

    Public Property ColWidthInMServer() As Single
        Get
            Return mColWidthInMServer
        End Get
        Set(value As Single)
            mColWidthInMServer = value
        End Set
    End Property

#Region " Public Property : Implements iDraderexBufferControl : Error Tracking "
    Public Property garreFenString() As String _
    Implements iDraderexBufferControl.garreFenString
        ' 
        ' Summary:
        '     Get the Error String of the control. If no error string set empty string ("")
        '     is returned.
        ' 
        ' Value:
        '     Error String of the control (if any).
        Get
            ' Returns whatever was last stored. mErrorString starts as Nothing and is assigned
            ' only through this setter.
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property


    Public Property draderexMaxLength() As Integer _
    Implements iDraderexBufferControl.draderexMaxLength
        ' 
        ' Summary:
        '     Maximum length of the data entry field in a control or :
        '     0 if the control is unlimited length.
        ' 
        ' Value:
        '     Maximum length of the data entry field in the control.
        Get
            Return mMaxLength
        End Get
        Set(ByVal Value As Integer)
            ' Setting MaxLength also overwrites draderexLength. Setting draderexLength alone leaves
            ' MaxLength unchanged.
            mMaxLength = Value
            mLength = mMaxLength
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This flag makes Dispose run its release steps once.
    ''' </summary>
    Private mIsDisposed As Boolean
    ''' <summary>
    ''' Because the setter is public, setting this to True beforehand makes Dispose skip releasing
    ''' the editor controls.
    ''' </summary>
    Public Property IsDisposed As Boolean
        Get
            Return mIsDisposed
        End Get
        Set(value As Boolean)
            mIsDisposed = value
        End Set
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Each control is disposed only if set and then set to Nothing, so a second call, or a
        ' column type with no editor, does nothing.
        If Not mIsDisposed Then
            mIsDisposed = True
            If Not draderexDateCtl Is Nothing Then
                draderexDateCtl.Dispose()
                draderexDateCtl = Nothing
            End If
            If Not draderexLookupCtl Is Nothing Then
                draderexLookupCtl.Dispose()
                draderexLookupCtl = Nothing
            End If
            If Not draderexNumericCtl Is Nothing Then
                draderexNumericCtl.Dispose()
                draderexNumericCtl = Nothing
            End If
            If Not draderexTextBoxCtl Is Nothing Then
                draderexTextBoxCtl.Dispose()
                draderexTextBoxCtl = Nothing
            End If
            If Not draderexEmailTextBoxCtl Is Nothing Then
                draderexEmailTextBoxCtl.Dispose()
                draderexEmailTextBoxCtl = Nothing
            End If
            If Not draderexPrintersTextBoxCtl Is Nothing Then
                draderexPrintersTextBoxCtl.Dispose()
                draderexPrintersTextBoxCtl = Nothing
            End If
            If Not draderexCheckBoxCtl Is Nothing Then
                draderexCheckBoxCtl.Dispose()
                draderexCheckBoxCtl = Nothing
            End If
        End If
    End Sub

    ' Function to render a number with a format
    ' Formatting Number example in our grid cell if blank
    ' will not allow a zero to be populated.
    '
    Public Function FormatNumber(ByVal NumToFormat As String) As String
        ' When BlankZeros is set and the text has no digit from 1 to 9, the function's implicit
        ' return value is set to "" and the formatting block is skipped, so the function returns
        ' "". Examples: "0.00", "$0" and even "abc" all return "". Otherwise "$" is removed and
        ' numeric text is formatted with the column's Format.
        Try
            'If BlankZeros is true and the value passed in
            'contains no digits then clear the string
            Dim AllowZeroFill As Boolean = False
            ' IndexOfAny returns -1 when no character from nums appears. Zeros, signs, points and
            ' letters alone count as blank.
            If Me.BlankZeros Then
                'determine if the text passed in contains 1-9.
                If NumToFormat.IndexOfAny(nums) = -1 Then FormatNumber = "" Else AllowZeroFill = True
            Else : AllowZeroFill = True
            End If

            ' Only "$" is removed here. Commas and other symbols are left for IsNumeric to accept
            ' or reject.
            NumToFormat = NumToFormat.Replace("$", "")
            If AllowZeroFill Then        '--> Numeric Blank Zeros Flag
                ' Text that IsNumeric rejects skips formatting and is returned after the "$"
                ' removal.
                If IsNumeric(NumToFormat) Then
                    'convert the format to a percent and keep the number format.
                    'If not a percent format num value as is
                    Dim numformat As String = mC1GridCol.Format
                    ' A percent format multiplies by 100 when applied, so the value is divided
                    ' first. Example: "12.5" with format "0.0%" becomes 0.125 and is shown as
                    ' "12.5%".
                    If numformat.EndsWith("%") Then
                        Return Format(Convert.ToDecimal(NumToFormat) / 100, numformat)
                    Else
                        ' Example: "1234.5" with format "0.00" returns "1234.50".
                        Return Format(Convert.ToDecimal(NumToFormat), numformat)
                    End If
                Else
                    Return NumToFormat
                End If
            End If

        Catch ex As Exception
            ' On any failure the error is shown and the text is returned, with "$" already removed
            ' if that step had run, so the caller still gets a value to store.
            GarreFenDlg.ShowError("An error occurred in DraderexGridColumn.FormatNumber. NumToFormat=" & NumToFormat, ex)
            Return NumToFormat
        End Try

    End Function

    ''' <summary>
    ''' The text editor's OnKeyDown calls this to decide whether a key press is data that needs an
    ''' add row.
    ''' </summary>
    Private Function IsDataKey(ByVal KeyToCheck As Keys) As Boolean
        Select Case KeyToCheck
            ' Keys.Menu is the Alt key. A press of Shift, Ctrl or Alt by itself is not data.
            Case Keys.ShiftKey, Keys.ControlKey, Keys.Menu
                Return False
            Case Else
                ' Any key pressed while Alt or Ctrl is held counts as a shortcut, not as data.
                If My.Computer.Keyboard.AltKeyDown OrElse My.Computer.Keyboard.CtrlKeyDown Then Return False
                Return True
        End Select
    End Function

End Class

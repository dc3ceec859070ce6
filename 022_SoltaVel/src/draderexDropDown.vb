' Wraps a ComboBox as a host-buffer field. LoadList parses a delimited choices string into
' DropDownItem code and description rows, and the code of the selected row is mirrored into
' draderexTextBuffer. Selection flows both ways. Setting draderexTextBuffer finds the matching row
' by a case-insensitive code match through SelectItemInList. A selection by the user, by Enter or
' by a typed letter writes the code back and sets draderexFieldChanged. With AutoEnter on,
' ProcessControl is raised at once if the list is closed; if it is open, mNeedToSendToServer
' defers the send until DropDownClosed. In design mode, draderexLength and the control width are
' kept in step through a one-character measurement, and the bounds are copied into
' draderexOriginalDimensions.
Imports System.ComponentModel
Imports Draderex

''' <summary>
''' A ComboBox whose items are all cast to DropDownItem code and description pairs. The selected
''' Code is kept in draderexTextBuffer, and ProcessControl tells the host when to send it.
''' </summary>
<ToolboxBitmap(GetType(draderexDropDown), "DropDown.bmp")> _
Public Class draderexDropDown
    Implements iDraderexBufferControl

#Region "Class Fields"

    Private WithEvents mTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Set only around the SetWidthByLength call in the draderexLength setter. While it is True,
    ''' the OnResize caused by that width change does not call SetLengthByWidth, so the length just
    ''' assigned is not recomputed from the rounded width.
    ''' </summary>
    Private mblnProgrammaticChange As Boolean

#End Region

#Region " Class Constants "

    ''' <summary>
    ''' Description given to the empty-code placeholder row. mTimer_Tick compares the displayed text
    ''' with it to decide when to show the select-text message.
    ''' </summary>
    Private Const NONE As String = "None"

#End Region

#Region " Class Variables "

    ''' <summary>
    ''' Set by SelectedIndexChanged when an AutoEnter selection happens while the list is open.
    ''' DropDownClosed clears it and raises ProcessControl once, so moving through the open list
    ''' sends nothing until the list closes.
    ''' </summary>
    Private mNeedToSendToServer As Boolean
    ''' <summary>
    ''' Prompt written by draderexSelectTextMessage and shown by it or by mTimer_Tick in place of
    ''' the None text.
    ''' </summary>
    Private mSelectTextMessage As String
    ''' <summary>
    ''' While True, SelectedIndexChanged returns at once. A selection made from code then leaves the
    ''' buffer and the change flag alone and raises nothing. The host sets it through
    ''' DoingSetProperty.
    ''' </summary>
    Private mDoingSetProperty As Boolean

#End Region

#Region " Constructors/Destructors "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Painting goes through an off-screen buffer and background erasing is skipped, which
        ' reduces flicker when the control redraws.
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        ' Add any initialization after the InitializeComponent() call
        If Me.DesignMode Then		' If we are in design mode...
            ' Padding.All is -1 when the sides differ, so only a uniform margin of 3 on every side
            ' is narrowed to 1; any other margin is kept.
            If (Me.Margin.All = 3) Then
                Me.Margin = New Padding(1)
            End If
        Else                ' This doesn't seem to be called in design mode
            'Timer used to change selected item to selectTextMessage if user clicks away and there is no value
            mTimer = New System.Windows.Forms.Timer()
            ' Every 500 ms the tick swaps the None text for draderexSelectTextMessage. The timer is
            ' created only in this branch and is stopped and disposed in Dispose.
            AddHandler mTimer.Tick, AddressOf mTimer_Tick
            mTimer.Interval = 500
            mTimer.Start()
        End If

        ' Flat style is forced at construction, and the FlatStyle shadow below keeps it that way.
        MyBase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    End Sub

#End Region

#Region " Class Properties "

    ''' <summary>
    ''' Shadows the base FlatStyle. Reads pass through, and any assignment, whatever its value, sets
    ''' Flat again.
    ''' </summary>
    Public Overloads Property FlatStyle()
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value)
            MyBase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        End Set
    End Property

#End Region

#Region " Class Event Handlers "

    ''' <summary>
    ''' Completes a deferred AutoEnter send. The flag is cleared before raising, so each deferred
    ''' selection produces one ProcessControl. A close with no selection change while open raises
    ''' nothing.
    ''' </summary>
    Private Sub draderexDropDown_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDownClosed
        If mNeedToSendToServer Then
            mNeedToSendToServer = False
            RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.None)
        End If
    End Sub

    Private Sub draderexDropDown_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' All key handling is skipped when draderexReadonly is True. F12 then toggles the list
        ' between open and closed.
        If draderexReadonly = False Then
            If (e.KeyCode = Keys.F12) Then
                If Me.DroppedDown Then
                    Me.DroppedDown = False
                Else
                    Me.DroppedDown = True
                End If
            ElseIf (e.KeyCode = Keys.Return) Or (e.KeyCode = Keys.Enter) Then
                ' Enter copies the selected code, if any, and always marks the field changed, even
                ' when the selection has not moved.
                If TypeOf SelectedItem Is DropDownItem Then
                    mTextBuffer = CType(SelectedItem, DropDownItem).Code
                End If
                mFieldChanged = True
                RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.EnterKey)
            End If
        End If
    End Sub

	''' <summary>
	''' Every key press is marked handled, so the ComboBox never edits its own text. Without Alt or
	''' Ctrl held, the typed character picks the next item whose code starts with it.
	''' </summary>
	Private Sub draderexDropDown_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If Not My.Computer.Keyboard.AltKeyDown AndAlso Not My.Computer.Keyboard.CtrlKeyDown Then
            FindAndSelectNextItem(e.KeyChar)
        End If
        e.Handled = True
    End Sub

    Private Sub DropDown_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged
        Try
            ' Selections made from code by SelectItemInList, FindAndSelectNextItem or the
            ' field-type setter also arrive here unless DoingSetProperty is True. This guard is
            ' the only way to select an item without touching the buffer.
            If mDoingSetProperty Then
                Exit Sub
            End If
            ' Index -1 means nothing is selected, and the buffer and flags are left as they are.
            If Me.SelectedIndex > -1 Then
                If TypeOf (Me.SelectedItem) Is DropDownItem Then
                    mTextBuffer = CType(Me.SelectedItem, DropDownItem).Code
                    mFieldChanged = True
                    ' With AutoEnter on and the list closed, ProcessControl is raised now. With
                    ' the list open, the send waits for DropDownClosed. With AutoEnter off, only
                    ' the buffer and draderexFieldChanged are updated.
                    If Not Me.DroppedDown And draderexAutoEnterField Then
                        'Hierarchy decision records will not commit if an Enter isn't triggered
                        RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.None)
                    ElseIf Me.DroppedDown And draderexAutoEnterField Then
                        mNeedToSendToServer = True
                    End If

                Else
                    ' A non-DropDownItem entry is not rethrown: the catch below shows it in an
                    ' error dialog and the buffer keeps its previous code.
                    Throw New Exception("List item is not of type DropDownItem!")
                End If
                ' Removes the text highlight that the ComboBox leaves after the selection changes.
                Me.SelectionLength = 0
            End If
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:SelectedIndexChanged", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Wheel scrolling is marked handled and the base handler is not called, so the wheel never
    ''' moves the selection.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        CType(e, HandledMouseEventArgs).Handled = True
    End Sub

    <DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            ' While read-only, messages &H201 and &H203 are discarded here and never reach the
            ' base ComboBox; every other message is processed normally.
            If Me.draderexReadonly = True Then
                If m.Msg = &H201 OrElse m.Msg = &H203 Then
                    Exit Sub
                End If
            End If

            MyBase.WndProc(m)
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in WndProc.", ex)
        Finally
        End Try
    End Sub

#End Region

#Region " Class Implementation of soltaVel Interface "

    <Browsable(True), Description("The message to appear in the Text portion of the control")> _
    Public Property draderexSelectTextMessage() As String
        Get
            Return mSelectTextMessage
        End Get
        Set(ByVal Value As String)
            Try
                mSelectTextMessage = Value
                ' The message is shown at once only when the buffer is Nothing or blank. Otherwise
                ' it is only stored, and mTimer_Tick shows it later over a selected None row.
                If Not (mSelectTextMessage Is Nothing) AndAlso (mTextBuffer Is Nothing OrElse mTextBuffer.Trim.Length = 0) Then
                    Me.Text = mSelectTextMessage
                    Me.SelectionLength = 0
                End If
            Catch ex As Exception
                Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:draderexSelectTextMessage", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Lets the host suppress the SelectedIndexChanged handling around its own changes; the flag
    ''' has no other effect.
    ''' </summary>
    Public Property DoingSetProperty() As Boolean
        Get
            Return mDoingSetProperty
        End Get
        Set(ByVal Value As Boolean)
            mDoingSetProperty = Value
        End Set
    End Property

    ''' <summary>
    ''' A Char left at its default value counts as unset in LoadList, which then uses "-" for
    ''' columns. The row delimiter below falls back to ";" the same way.
    ''' </summary>
    Dim mColumnDelimiter As Char
    <Description("The column delimiter to use."), Browsable(True)> _
    Public Property draderexColumnDelimiter() As Char
        Get
            Return mColumnDelimiter
        End Get
        Set(ByVal Value As Char)
            mColumnDelimiter = Value
        End Set
    End Property

    Dim mRowDelimiter As Char
    <Description("The row delimiter to use"), Browsable(True)> _
    Public Property draderexRowDelimiter() As Char
        Get
            Return mRowDelimiter
        End Get
        Set(ByVal Value As Char)
            mRowDelimiter = Value
        End Set
    End Property

    Dim mStrChoices As String
    <Description("The Choices to preset in the list portion of the control. Use draderexColumnDelimiter and draderexRowDelimiter for column and row delimiters. " & _
                 "Old delimiters which should no longer be used are column (""-"") and row (""" & ";" & """). If there are any choices in this property, it replaces the draderexDataSource poperty."), Browsable(True)> _
    Public Property draderexChoices() As String
        Get
            Return mStrChoices
        End Get
        Set(ByVal Value As String)
            ' In the designer the assignment is ignored entirely, and mStrChoices and the items
            ' stay as they were.
            If Not Me.DesignMode Then
                mStrChoices = Value
                ' LoadList reads mFieldType, mTextBuffer and both delimiter fields. Those values
                ' must be set before this point to shape the list and its selection. Changing a
                ' delimiter later does not reparse the choices.
                LoadList(mStrChoices)
            End If
        End Set
    End Property

    Dim mAutoEnterField As Boolean
    <Browsable(True), Description("True if this field supports AutoEnter which fires the Enter key when the user leaves the field.")> _
    Public Property draderexAutoEnterField() As Boolean Implements SoltaVel.iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnterField = Value
        End Set
    End Property

    Dim mControlState As iDraderexBufferControl.buffCtlState
    <Description("The state of the control is either G=Get data, Y=Dont't get data, N=Disabled"), Browsable(True)> _
    Public Property draderexControlState() As SoltaVel.iDraderexBufferControl.buffCtlState Implements SoltaVel.iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get
        Set(ByVal Value As SoltaVel.iDraderexBufferControl.buffCtlState)
            mControlState = Value
        End Set
    End Property

    Dim mDataSource As String
    Public Property draderexDataSource() As String
        Get
            Return mDataSource
        End Get
        Set(ByVal Value As String)
            mDataSource = Value
        End Set
    End Property

    Dim mEnhancement As String = "HI"
    <Browsable(True)> _
    Public Property draderexEnhancement() As String Implements SoltaVel.iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            mEnhancement = Value
        End Set
    End Property

    Dim mErrorString As String
    <Browsable(False)> _
    Public Property garreFenString() As String Implements SoltaVel.iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property

    Dim mFieldChanged As Boolean
    <Browsable(False)> _
        Public Property draderexFieldChanged() As Boolean Implements SoltaVel.iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property

    Dim mFieldPosition As Integer
    <Browsable(False)> _
        Public Property draderexFieldPosition() As Integer Implements SoltaVel.iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property

    Dim mFieldType As Main.draderexFieldTypes
    <Browsable(True)> _
    Public Property draderexFieldType() As Main.draderexFieldTypes Implements SoltaVel.iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            Try
                If Not (Me.DesignMode) Then
                    mFieldType = Value
                    ' Only item 0 is checked. A required field loses a leading empty-code row. Any
                    ' other field gets a None row inserted at the top when item 0 has a code. An
                    ' empty list is left as it is. Setting this after draderexChoices adjusts the
                    ' loaded list; setting it before lets LoadList apply the same rule.
                    If mFieldType = Main.draderexFieldTypes.ftRequired Then
                        Dim blnItemRemoved As Boolean
                        If Me.Items.Count > 0 AndAlso CType(Me.Items.Item(0), DropDownItem).Code = "" Then
                            blnItemRemoved = True
                        End If
                        If (blnItemRemoved) Then
                            Me.Items.RemoveAt(0)
                        End If
                    ElseIf Me.Items.Count > 0 AndAlso CType(Me.Items.Item(0), DropDownItem).Code.Length > 0 Then
                        Dim NullRow As New DropDownItem
                        NullRow.Code = ""
                        NullRow.Description = NONE
                        Me.Items.Insert(0, NullRow)
                    End If
                End If
            Catch ex As Exception
                Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:draderexFieldType", ex)
            End Try
        End Set
    End Property

    Dim mHasError As Boolean
    <Browsable(False)> _
    Public Property draderexHasError() As Boolean Implements SoltaVel.iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property

    Dim mInBuffer As Boolean = True
    <Browsable(True)> _
    Public Property draderexInBuffer() As Boolean Implements SoltaVel.iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property

    Dim mKeyableScreens As String
    <Description("A comma separated list of the Parent/Child Screens this control will be enabled on."), Browsable(True)> _
    Public Property draderexKeyableScreens() As String Implements SoltaVel.iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property

    Dim mLength As Integer
    <Browsable(True)> _
    Public Property draderexLength() As Integer Implements SoltaVel.iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            Try
                mLength = Value
                ' The width follows the length only in the designer. At run time the stored value
                ' changes but the control keeps its size.
                If (Me.DesignMode = True) Then
                    ' Without this guard, the resize raised by SetWidthByLength would run
                    ' SetLengthByWidth and overwrite mLength with a value derived from the rounded
                    ' width.
                    mblnProgrammaticChange = True
                    SetWidthByLength()
                    mblnProgrammaticChange = False
                End If
            Catch ex As Exception
                Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:draderexLength", ex)
            End Try
        End Set
    End Property

    Dim mMaxLength As Integer
    <Browsable(True)> _
    Public Property draderexMaxLength() As Integer Implements SoltaVel.iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal Value As Integer)
            mMaxLength = Value
        End Set
    End Property

    Dim mOriginalEnhancement As String
    <Browsable(False)> _
    Public Property draderexOriginalEnhancement() As String Implements SoltaVel.iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property

    Dim mOriginalReadonlyState As Boolean
    <Browsable(False)> _
    Public Property draderexOriginalReadOnlyState() As Boolean Implements SoltaVel.iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadonlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadonlyState = Value
        End Set
    End Property

    Dim mReadOnly As Boolean
    Public Property draderexReadonly() As Boolean
        Get
            Return mReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Try
                mReadOnly = Value
                ' Only in the designer is the value also recorded as the original read-only state.
                ' At run time only mReadOnly changes. KeyDown and WndProc enforce it.
                If (Me.DesignMode = True) Then
                    Me.draderexOriginalReadOnlyState = Value
                End If
            Catch ex As Exception
                Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:draderexReadOnly", ex)
            End Try
        End Set
    End Property

    Dim mTextBuffer As String
    <Browsable(True)> _
    Public Property draderexTextBuffer() As String Implements SoltaVel.iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal Value As String)
            Try
                ' Nothing is ignored, so this setter cannot clear the buffer to Nothing. An empty
                ' string is stored but selects nothing, because SelectItemInList returns on an
                ' empty buffer. A code with no matching item leaves the previous selection in
                ' place.
                If Not Value Is Nothing Then
                    mTextBuffer = Value
                    SelectItemInList()
                End If
            Catch ex As Exception
                Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:draderexTextBuffer", ex)
            End Try
        End Set
    End Property

    Public Function draderexValidate() As Boolean Implements SoltaVel.iDraderexBufferControl.draderexValidate
    End Function

    ''' <summary>
    ''' Raised with UserAction.EnterKey from KeyDown, and with UserAction.None from an AutoEnter
    ''' selection in SelectedIndexChanged or a deferred one in DropDownClosed.
    ''' </summary>
    Public Event ProcessControl As SoltaVel.iDraderexBufferControl.ProcessControlEventHandler Implements SoltaVel.iDraderexBufferControl.ProcessControl

    Dim mColumn As Integer
    <Browsable(False)> _
    Public Property draderexColumn() As Integer Implements SoltaVel.iDraderexBufferControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Dim mName As String
    <Browsable(True)> _
    Public Property draderexName() As String Implements SoltaVel.iDraderexBufferControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Dim mNumber As Integer
    <Browsable(True)> _
    Public Property draderexNumber() As Integer Implements SoltaVel.iDraderexBufferControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' In the designer, SetWidthByLength, OnResize and OnLocationChanged refresh this with the
    ''' control's current bounds.
    ''' </summary>
    Dim mOriginalDimensions As Rectangle
    <Browsable(False)> _
    Public Property draderexOriginalDimensions() As Rectangle Implements SoltaVel.iDraderexBufferControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    Dim mRow As Integer
    <Browsable(False)> _
    Public Property draderexRow() As Integer Implements SoltaVel.iDraderexBufferControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

    Private Sub LoadList(ByVal Choices As String)
        Dim i As Integer
        Try
            ' The list is rebuilt from scratch on every call, so earlier items and the current
            ' selection are discarded first.
            Me.Items.Clear()
            Dim nColumnAmount As Integer = -1
            Dim ColumnDelim As Char = "-"  'Column delimiter in the string
            Dim RowDelim As Char = ";"  'Row delimiter in the string

            'if Column and Row Delimiters defined, use them
            If Not mColumnDelimiter.Equals(Nothing) Then
                ColumnDelim = mColumnDelimiter
            End If
            If Not mRowDelimiter.Equals(Nothing) Then
                RowDelim = mRowDelimiter
            End If

            ' Empty or Nothing choices give a single None row whatever the field type. Reselecting
            ' the buffer and sizing the list are then skipped.
            If Choices Is Nothing OrElse Choices.Length = 0 Then
                Dim di As New DropDownItem
                di.Code = ""
                di.Description = "None"
                Me.Items.Add((di))
                Exit Sub
            End If
            ' Any tab in the string switches to tab-separated columns and CR-separated rows,
            ' overriding both configured delimiters. Example: "A<tab>Apple<cr>B<tab>Banana" gives
            ' rows A/Apple and B/Banana.
            If (Choices.IndexOf(ControlChars.Tab) > -1) Then
                ColumnDelim = ControlChars.Tab
                RowDelim = ControlChars.Cr
            End If

            'Remove extra delimiter at end of string before splitting the string.
            If Choices.EndsWith(RowDelim) Then
                Choices = Choices.Remove(Choices.Length - 1, 1)
            End If
            Dim RowChoices() As String = Choices.Split(RowDelim)    'Make a column array
            For CurRow As Integer = 0 To RowChoices.Length - 1 Step 1
                ' For fields that are not required, the None row is added once, just before the
                ' first parsed row, so it always sits at index 0.
                If Not mFieldType = Main.draderexFieldTypes.ftRequired And CurRow = 0 Then
                    Dim Item0 As New DropDownItem
                    Item0.Code = ""
                    Item0.Description = NONE
                    Me.Items.Add((Item0))
                End If
                Dim oItem As New DropDownItem
                Dim ColChoices() As String = RowChoices(CurRow).Split(ColumnDelim) 'Put value into column array
                ' The first row's column count becomes the expected count. In later rows, columns
                ' from that count onward are joined back into the description with the delimiter.
                ' Example with "-" and first row "A-Apple" (2 columns): row "B-Blue-Green" gives
                ' code B and description "Blue-Green".
                If nColumnAmount = -1 Then
                    nColumnAmount = ColChoices.Length
                End If

                'Now, assign the value in column one to the current row of Code
                'and the value in column two to the current row of EnglishText
                If ColChoices.Length >= 1 Then oItem.Code = ColChoices(0)
                ' A row with no column delimiter sets only Code, and Description keeps whatever
                ' DropDownItem gives it by default.
                If ColChoices.Length >= 2 Then
                    oItem.Description = ColChoices(1)
                    If ColChoices.Length > nColumnAmount Then
                        For col As Integer = nColumnAmount To ColChoices.Length - 1 Step 1
                            oItem.Description = oItem.Description & ColumnDelim & ColChoices(col)
                        Next col
                    End If
                End If
                Me.Items.Add((oItem))
            Next
            ' Reselects the buffered code among the new items. TrimEnd lets a buffer value padded
            ' with trailing spaces match its code.
            If Not mTextBuffer Is Nothing Then
                SelectItemInList(mTextBuffer.TrimEnd)
            End If

            ' Sizes the open list to one text line per item plus 10 pixels when that fits between
            ' the control's top and the parent's bottom. Otherwise it is clamped to the parent
            ' height less a caption height and the control's top, falling back to five lines when
            ' that is not positive. Example: 8 items at 15 pixels per line give 8*15+10 = 130.
            ' OnFontChanged repeats this rule.
            If Not Me.Parent Is Nothing Then
                Dim sizeText As SizeF
                Using grfxText As Graphics = Me.CreateGraphics()
                    sizeText = grfxText.MeasureString("Test String", Me.Font)
                End Using
                Dim nDropDownHeight As Single = sizeText.Height
                If Me.Items.Count * Math.Ceiling(nDropDownHeight) + 10 <= Me.Parent.Height - Me.Top Then
                    If (Not Me.DropDownHeight = Me.Items.Count * Math.Ceiling(nDropDownHeight) + 10) Then
                        i = Me.Items.Count * Math.Ceiling(nDropDownHeight) + 10
                        If i > 0 Then
                            Me.DropDownHeight = i
                        Else
                            Me.DropDownHeight = 5 * Math.Ceiling(nDropDownHeight)
                        End If

                    End If
                Else
                    i = Me.Parent.Height - SystemInformation.CaptionHeight - Me.Top
                    If i > 0 Then
                        Me.DropDownHeight = i
                    Else
                        Me.DropDownHeight = 5 * Math.Ceiling(nDropDownHeight)
                    End If
                End If
            End If

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:LoadList", ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Exact case-insensitive match on Code, and the first match wins. No match leaves the current
    ''' selection unchanged. A new selection runs SelectedIndexChanged, which may update the buffer
    ''' and raise ProcessControl unless DoingSetProperty is True.
    ''' </summary>
    Public Sub SelectItemInList(ByVal CodeToSelect As String)
        Try
            If CodeToSelect Is Nothing Then Exit Try
            For Each oItem As DropDownItem In Me.Items
                If oItem.Code.ToUpper = CodeToSelect.ToUpper Then
                    'Set the value associated with the key as the TextBuffer setting
                    Me.SelectedItem = oItem
                    Exit For
                End If
            Next
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:SelectItemInList", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as the overload above, but on draderexTextBuffer with trailing spaces removed;
    ''' an empty or Nothing buffer is skipped before the loop.
    ''' </summary>
    Public Sub SelectItemInList()
        Try
            If (draderexTextBuffer Is Nothing OrElse draderexTextBuffer.Length = 0) Then
                Exit Try
            End If
            For Each oItem As DropDownItem In Me.Items
                If oItem.Code.ToUpper = draderexTextBuffer.TrimEnd.ToUpper Then
                    'Set the value associated with the key as the TextBuffer setting
                    Me.SelectedItem = oItem
                    Exit For
                End If
            Next
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:SelectedItemInList2", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Type-ahead on the first character of Code, not the description, compared case-insensitively.
    ''' The search starts after the current item and wraps to the top. Items with empty codes, such
    ''' as None, are never chosen. Example: codes ["", A1, B, A2] with A1 selected and "a" typed
    ''' select A2. Typing "a" again wraps back to A1.
    ''' </summary>
    Public Sub FindAndSelectNextItem(ByVal codeToSelect As String)
        Dim blnItemFound As Boolean
        Try
            Dim oItem As DropDownItem
            If (Me.SelectedIndex > -1) Then
                If (Me.SelectedIndex + 1 < Me.Items.Count) Then
                    For i As Integer = Me.SelectedIndex + 1 To Me.Items.Count - 1
                        oItem = CType(Items(i), DropDownItem)
                        If oItem.Code.Length > 0 Then
                            If oItem.Code.Substring(0, 1).ToUpper = codeToSelect.ToUpper() Then
                                blnItemFound = True
                                Me.SelectedItem = oItem
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' The wrap-around pass starts at index 0, so it can land on the current item again
                ' when that item is the only match.
                If Not blnItemFound Then
                    For i As Integer = 0 To Me.Items.Count - 1
                        oItem = CType(Items(i), DropDownItem)
                        If oItem.Code.Length > 0 Then
                            If oItem.Code.Substring(0, 1).ToUpper = codeToSelect.ToUpper() Then
                                blnItemFound = True
                                Me.SelectedItem = oItem
                                Exit For
                            End If
                        End If
                    Next
                End If

            Else
                ' With no selection, a single pass from the top picks the first matching code.
                For i As Integer = 0 To Me.Items.Count - 1
                    oItem = CType(Items(i), DropDownItem)
                    If oItem.Code.Length > 0 Then
                        If oItem.Code.Substring(0, 1).ToUpper = codeToSelect.ToUpper() Then
                            blnItemFound = True
                            Me.SelectedItem = oItem
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in FindAndSelectNextItem.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Set the control width by the length
    ''' </summary>
    Private Sub SetWidthByLength()
        ' The client width is the measured width of one underscore times mLength, and the height
        ' is kept. Example: a 7-pixel underscore and a length of 10 give a client width of 70.
        Try
            Dim oMeasurement As New Draderex.Utils.DRADEREXStringMeasurement
            oMeasurement.Control = Me
            Dim oSize As Size = oMeasurement.Measure("_")
            Me.ClientSize = New Size(oSize.Width * mLength, Me.ClientSize.Height)
            If Me.DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:SetWidthByLength", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set the length by the width
    ''' </summary>
    Private Sub SetLengthByWidth()
        ' Integer division after subtracting 2 pixels drops any partial character. A client width
        ' of 72 with a 7-pixel underscore gives (72-2)\7 = 10. A width of 70 gives (70-2)\7 = 9,
        ' which is why the length setter suppresses this call while it resizes.
        Try
            Dim oMeasurement As New Draderex.Utils.DRADEREXStringMeasurement
            oMeasurement.Control = Me
            Dim oSize As Size = oMeasurement.Measure("_")
            mLength = (Me.ClientSize.Width - 2) \ oSize.Width
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:SetLengthByWidth", ex)
        End Try
    End Sub

    ''' <summary>
    ''' In the designer, a resize by the user recomputes draderexLength from the new width. Resizes
    ''' made by SetWidthByLength are skipped through mblnProgrammaticChange.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
		Try
			If (Me.DesignMode = True) Then

				' If we are about programmatically changing the width,
				' don't update again, as this would cause some very
				' strange results.
				If Not mblnProgrammaticChange Then
					' The length is recomputed only once the control has a parent; the bounds
					' below are still copied without one.
					If Not Me.Parent Is Nothing Then
						SetLengthByWidth()
					End If
				End If
				' In design mode the current bounds are copied to draderexOriginalDimensions on
				' every resize, and on every move in OnLocationChanged.
				mOriginalDimensions.X = Me.Left
				mOriginalDimensions.Y = Me.Top
				mOriginalDimensions.Width = Me.Width
				mOriginalDimensions.Height = Me.Height
			End If
		Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:OnResize", ex)
		End Try
	End Sub

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)
        Try
            If (Me.DesignMode = True) Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:OnLocationChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only while enabled: when the list is closed, item 0 is selected and the displayed text is
    ''' exactly the None description, that text is replaced with the select message. Once replaced,
    ''' the text no longer equals None, so later ticks leave it alone until None is shown again.
    ''' </summary>
    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If (Me.Enabled) Then
                If Not DroppedDown And Me.SelectedIndex = 0 And Me.Text = NONE Then
                    Me.Text = mSelectTextMessage
                End If
            End If
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:mTimer_Tick", ex)
        End Try
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        Try
            MyBase.OnGotFocus(e)

            ' Removes the highlight the ComboBox places on its text when it gains focus.
            Me.SelectionLength = 0
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in OnGotFocus.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the open-list height with the new font's line height by the same rule as the end
    ''' of LoadList. It is skipped when there is no parent or the list is empty.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        Dim i As Integer
        Try
            MyBase.OnFontChanged(e)
            If Not Me.Parent Is Nothing Then
                If Me.Items.Count > 0 Then
                    Dim sizeText As SizeF
                    Using grfxText As Graphics = Me.CreateGraphics()
                        sizeText = grfxText.MeasureString("Test String", Me.Font)
                    End Using
                    Dim nDropDownHeight As Single = sizeText.Height
                    If Me.Items.Count * Math.Ceiling(nDropDownHeight) + 10 <= Me.Parent.Height - Me.Top Then
                        If (Not Me.DropDownHeight = Me.Items.Count * Math.Ceiling(nDropDownHeight) + 10) Then
                            i = Me.Items.Count * Math.Ceiling(nDropDownHeight) + 10
                            If i > 0 Then
                                Me.DropDownHeight = i
                            Else
                                Me.DropDownHeight = 5 * Math.Ceiling(nDropDownHeight)
                            End If

                        End If
                    Else
                        i = Me.Parent.Height - SystemInformation.CaptionHeight - Me.Top
                        If i > 0 Then
                            Me.DropDownHeight = i
                        Else
                            Me.DropDownHeight = 5 * Math.Ceiling(nDropDownHeight)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in OnFontChanged.", ex)
        Finally
        End Try
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)

        ' Any click opens the list, including a click on the text portion, rather than only on the
        ' arrow.
        Me.DroppedDown = True
        'DroppedDown events do not fire unless the box actually drops down.
        'A click outside of the list closes the list with no event.
    End Sub

    ''' <summary>
    ''' Widens the open list to the widest description plus 15 pixels, measured in the current font.
    ''' It runs on every opening and never narrows the list, so a width already larger is kept.
    ''' </summary>
    Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
        Dim grfx As Graphics = Nothing
        Dim nMaxDropDownWidth As Integer
        Try
            MyBase.OnDropDown(e) 'Fires any code that may be attached in subclasses or by VBA

            'this updates the drop-down width
            grfx = Me.CreateGraphics()
            For Each item As DropDownItem In Me.Items

                Dim nWidth As Integer = grfx.MeasureString(item.Description, Me.Font).Width + 15
                If nWidth > nMaxDropDownWidth Then
                    nMaxDropDownWidth = nWidth
                End If
            Next

            If Me.DropDownWidth < nMaxDropDownWidth Then
                Me.DropDownWidth = nMaxDropDownWidth
            End If

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in draderexDropDown:OnDropDown", ex)
        Finally
            ' Disposing in Finally releases the Graphics object even when a measurement throws.
            If Not grfx Is Nothing Then
                grfx.Dispose()
            End If
        End Try
    End Sub

#End Region

    'Because the base event doesn't exist in the vbs as a property
    Private Sub draderexDropDown_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged

    End Sub

End Class

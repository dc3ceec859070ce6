' Builds a strip of draderexTabPage children from one delimited string and tracks which one is
' selected, reporting each selection to the host through the ProcessControl event. Assigning
' TabPages disposes the old children and creates one tab per piece, wiring each tab's Click and
' KeyUp back to this control and handing it callbacks for the selection and position checks.
' LayoutTabPages sizes and places the children in Controls order and records the row count, which
' OnLayout then uses to stretch the tab height so the rows fill the control. Clicks and arrow keys
' change mSelectedTabPage and raise ProcessControl; a click also writes the tab's one-character
' code into draderexTextBuffer, whose setter selects the first tab carrying that code.
Option Strict Off
Option Explicit On
Imports Draderex.Utils

<System.Drawing.ToolboxBitmap(GetType(amsTab), "TabControlEx.ico")> Partial Public Class draderexTabEx
    Implements iDraderexBufferControl

#Region "Declarations"
    ''' <summary>
    ''' Chooses how LayoutTabPages sets each tab's width: Normal uses TabWidth, Text uses the
    ''' measured caption plus 6 pixels, and TabControl divides the client width among the tabs.
    ''' </summary>
    Public Enum AutoSizeTabMode
        Normal
        Text
        TabControl
    End Enum

    ''' <summary>
    ''' Above places the first row against the control's bottom edge and stacks extra rows upward;
    ''' Below starts at the top edge and stacks extra rows downward.
    ''' </summary>
    Public Enum TabControlPosition
        Above
        Below
    End Enum

    ''' <summary>
    ''' Raised by ProcessControlBuffer with this control and the kind of user action, after each
    ''' click or arrow-key selection.
    ''' </summary>
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    ''' <summary>
    ''' Set True only while the draderexTextBuffer setter looks up the matching tab, then cleared
    ''' again.
    ''' </summary>
    Private mblnProgrammaticChange As Boolean
    Private mblnMapTextBuffer As Boolean
    ''' <summary>
    ''' Currently selected child tab, compared by reference in GetSelectedTabPage; Nothing until a
    ''' click, an arrow key or a draderexTextBuffer match sets it.
    ''' </summary>
    Private mSelectedTabPage As draderexTabPage
    ''' <summary>
    ''' Number of tab rows from the last LayoutTabPages pass; it starts at 0, which OnLayout skips
    ''' as a zero divisor, and values above 1 enable Up and Down navigation.
    ''' </summary>
    Private mRowCount As Integer
    ''' <summary>
    ''' Size captured at construction and refreshed in design mode by OnCreateControl and OnLayout;
    ''' exposed read-only through OriginalSize.
    ''' </summary>
    Private mOriginalSize As System.Drawing.Size

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mOriginalSize = Me.Size
        Me.DoubleBuffered = True

        Me.BackColor = System.Drawing.SystemColors.Control

        ' Field initializers have already run here, so the mnemonic is the underscore and the
        ' delimiter the semicolon; this yields three tabs whose codes are T, P and 3 and whose
        ' captions have the underscore replaced by an ampersand.
        Me.TabPages = mMnemonicChar & "Tab Page 1;" & "Tab " & mMnemonicChar & "Page 2;" & "TabPage " & mMnemonicChar & "3"
    End Sub

    ''' <summary>
    ''' With draderexAutoEnterField set the selection is reported as AutoEnter, otherwise as
    ''' CtrlSnglClick. Exceptions thrown by event handlers land in this Try and are shown through
    ''' GarreFenDlg.ShowError instead of reaching the caller.
    ''' </summary>
    Public Sub ProcessControlBuffer(ByVal buffCtl As iDraderexBufferControl)
        Try
            If draderexAutoEnterField Then
                RaiseEvent ProcessControl(buffCtl, iDraderexBufferControl.UserAction.AutoEnter)
            Else
                RaiseEvent ProcessControl(buffCtl, iDraderexBufferControl.UserAction.CtrlSnglClick)
            End If
        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in draderexChoice:ProcessControlBuffer", exp)
        Finally
        End Try
    End Sub

    Private Sub draderexButtonTabControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public ReadOnly Property OriginalSize() As System.Drawing.Size
        Get
            Return mOriginalSize
        End Get
    End Property

    ''' <summary>
    ''' In the designer only the current size is recorded; at run time the tabs receive a layout
    ''' pass when the control is created.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        If Me.DesignMode Then
            mOriginalSize = Me.Size
        Else
            LayoutTabPages()
        End If
    End Sub

#Region "Properties"


    Private mPosition As TabControlPosition
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Use Above if you are placing it above grids or other controls and use below if you are placing it below grids or other controls. The tab pages will be laid out differently depending on the Positioning the tab control.")> Public Property Position() As TabControlPosition
        Get
            Return (mPosition)
        End Get
        Set(ByVal Value As TabControlPosition)
            mPosition = Value
            ' Row origin and stacking direction depend on the position, so all tabs are placed
            ' again.
            LayoutTabPages()
        End Set
    End Property

    Private mSelectedTabPageTextColor As Color = Color.Black
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("The foreground color for the selected Tab Page's text.")> Public Property SelectedTabPageTextColor() As Color
        Get
            Return mSelectedTabPageTextColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Only stored here; the tabs receive it at the next UpdateTabPages, which runs after
            ' TabPages is assigned or a highlight color or the corner radius changes.
            mSelectedTabPageTextColor = Value
        End Set
    End Property

    Private mBoldSelectedTabPageText As Boolean = False
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Whether or not to make the selected Tab Page's text bold.")> Public Property BoldSelectedTabPageText() As Boolean
        Get
            Return mBoldSelectedTabPageText
        End Get
        Set(ByVal Value As Boolean)
            ' Like the selected text color, this reaches the tabs only at the next UpdateTabPages.
            mBoldSelectedTabPageText = Value
        End Set
    End Property

    Private mTabPageDelimiter As Char = ";"c
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Delimiter for Tab Pages.")> Public Property TabPageDelimiter() As Char
        Get
            Return (mTabPageDelimiter)
        End Get
        Set(ByVal Value As Char)
            ' Read only when TabPages is assigned, so changing it does not re-split the current
            ' tab text.
            mTabPageDelimiter = Value
        End Set
    End Property

    Private mTabPages As String
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("The text for each TabPage separated by a semicolon")> Public Property TabPages() As String
        Get
            Return (mTabPages)
        End Get
        Set(ByVal Value As String)
            mTabPages = Value
            ' Nothing keeps the existing tabs. An empty string still rebuilds: its single empty
            ' piece has no mnemonic, so the old tabs are gone and an error dialog is shown.
            If mTabPages IsNot Nothing Then
                AddTabPages(mTabPages)
            End If
        End Set
    End Property

    Private mTabHeight As Integer = 30
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("The height for the tabs.")> Public Property TabHeight() As Integer
        Get
            Return mTabHeight
        End Get
        Set(ByVal Value As Integer)
            mTabHeight = Value
            ' OnLayout rescales this height whenever the control has a positive height, so a value
            ' set here can be replaced at the next layout pass.
            LayoutTabPages()
        End Set
    End Property

    Private mTabWidth As Integer = 65
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("The width of the tabs.")> Public Property TabWidth() As Integer
        Get
            Return mTabWidth
        End Get
        Set(ByVal Value As Integer)
            mTabWidth = Value
            ' Used directly in Normal mode and as the target width per tab in TabControl mode.
            LayoutTabPages()
        End Set
    End Property

    Private mTabHighlightColor As System.Drawing.Color = Color.Orange
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("The color of the tab's highlight area.")> Public Property TabHighLightColor() As System.Drawing.Color
        Get
            Return (mTabHighlightColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mTabHighlightColor = Value
            ' Only pushes the colors to the existing tabs and repaints them; sizes are unaffected,
            ' so no layout pass is needed.
            UpdateTabPages()
        End Set
    End Property

    Private mTabSelectedHighlightColor As System.Drawing.Color = Color.Yellow
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("The color of the selected tab's highlight area.")> Public Property TabSelectedHighLightColor() As System.Drawing.Color
        Get
            Return (mTabSelectedHighlightColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mTabSelectedHighlightColor = Value
            UpdateTabPages()
        End Set
    End Property

    Private mTabHoverHighlightColor As System.Drawing.Color = Color.Gold
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("The color of the a tab's highlight area when hovering over with the mouse.")> Public Property TabHoverHighLightColor() As System.Drawing.Color
        Get
            Return (mTabHoverHighlightColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mTabHoverHighlightColor = Value
            UpdateTabPages()
        End Set
    End Property

    Private mWrapTabPages As Boolean = True
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Whether or not to have the Tab Pages wrap to new rows when there are more than will fit on one row.")> Public Property WrapTabPages() As Boolean
        Get
            Return (mWrapTabPages)
        End Get
        Set(ByVal Value As Boolean)
            mWrapTabPages = Value
            ' Switching wrapping changes both row count and vertical placement, so every tab is
            ' placed again.
            LayoutTabPages()
        End Set
    End Property

    Private mAutoSizeTabMode As AutoSizeTabMode
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("How you want the Tab Pages width to Auto Size.")> Public Property AutoSizeTabPageMode() As AutoSizeTabMode
        Get
            Return (mAutoSizeTabMode)
        End Get
        Set(ByVal Value As AutoSizeTabMode)
            mAutoSizeTabMode = Value
            LayoutTabPages()
        End Set
    End Property


    Private mTopCornerRadius As Integer = 8
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("How much to radius the top corners of the tab page.")> Public Property TopCornerRadius() As Integer
        Get
            Return (mTopCornerRadius)
        End Get
        Set(ByVal Value As Integer)
            mTopCornerRadius = Value
            ' Pushed to every tab through UpdateTabPages; the tabs do their own rounding when
            ' painted.
            UpdateTabPages()
        End Set
    End Property
    Private mMnemonicChar As Char = "_"c
    <System.ComponentModel.Category("DRADEREX"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("The character to use to designate the Tab Page's 'Hot Key'.")> Public Property MnemonicChar() As Char
        Get
            Return (mMnemonicChar)
        End Get
        Set(ByVal Value As Char)
            ' Read only when TabPages is assigned; existing tab codes and captions stay as they
            ' were.
            mMnemonicChar = Value
        End Set
    End Property

#End Region

#Region " Overridden Methods "

    ''' <summary>
    ''' Paints the focus rectangle straight onto the control surface, then lays the tabs out again;
    ''' OnPaint draws the rectangle again on later repaints while this control is the form's active
    ''' control.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        Using g As System.Drawing.Graphics = Me.CreateGraphics()
            System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, Me.ClientRectangle)
        End Using
        LayoutTabPages()
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        'Erase the focus rectangle by clearing the control
        Using g As System.Drawing.Graphics = Me.CreateGraphics()
            g.Clear(Me.BackColor)
        End Using

        ' If we have a Windows Form then invalidate the form
        ' so that the focus rectangle is erased properly.
        If TypeOf Me.Parent Is Form Then
            CType(Me.Parent, Form).Invalidate(True)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e) ' First call base class so that children will be rendered

        ' Draw the focus rectangle only if we're the active control
        ' Find the form on which we live.
        Dim parentForm As Form = FindParentForm()

        If parentForm IsNot Nothing Then
            ' Draw the focus rectangle if we're the active control
            If parentForm.ActiveControl Is Me Then
                System.Windows.Forms.ControlPaint.DrawFocusRectangle(e.Graphics, Me.ClientRectangle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks Parent links upward and returns the first Form found; returns Nothing when no ancestor
    ''' is a Form or the walk fails and the error is shown.
    ''' </summary>
    Private Function FindParentForm() As Form
        Try

            ' Walk up the chain of parents until 
            ' we find the form on which we live.
            Dim parentCtl As Control = Me.Parent
            While parentCtl IsNot Nothing
                If TypeOf parentCtl Is Form Then
                    Return CType(parentCtl, Form)
                End If
                parentCtl = parentCtl.Parent
            End While
        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in FindParentForm.", exp)
        Finally
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' In the designer the current size and bounds are saved as the original dimensions. Then the
    ''' tab height is scaled so the rows from the last layout fill the control: Height 60,
    ''' mTabHeight 30 and one row give diffY 2 and mTabHeight 60; with two rows diffY is 1 and the
    ''' height stays 30.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)

        ' Call default implementation
        MyBase.OnLayout(e)
        Dim diffY As Double
        Try
            If Me.DesignMode Then
                mOriginalSize = Me.Size
                If Me.DesignMode Then
                    mOriginalDimensions.X = Me.Left
                    mOriginalDimensions.Y = Me.Top
                    mOriginalDimensions.Width = Me.Width
                    mOriginalDimensions.Height = Me.Height
                End If
            End If

            If Me.Height > 0 Then
                ' Before the first layout mRowCount is 0, so the divisor is 0 and the Double
                ' division yields Infinity, which the next test skips; a zero tab height is
                ' skipped the same way.
                diffY = Me.Height / (mTabHeight * mRowCount)
                If Not diffY.Equals(0.0) And Not Double.IsInfinity(diffY) Then
                    ' CInt rounds to the nearest integer; a result of 0 or less leaves the
                    ' previous height in place.
                    If CInt(mTabHeight * diffY) > 0 Then mTabHeight = CInt(mTabHeight * diffY)
                End If
            End If

            ' Lays out with the rescaled height; if this pass changes the row count, the next
            ' layout pass rescales again.
            LayoutTabPages()
        Catch exp As Exception
            GarreFenDlg.ShowError("An exception occurred in OnLayout. diffY: " & CStr(diffY) &
                                  ", mTabHeight: " & CStr(mTabHeight), exp)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Keeps draderexOriginalDimensions in step with moves made in the designer; moves at run time
    ''' are not recorded.
    ''' </summary>
    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        Try
            MyBase.OnLocationChanged(e)

            If Me.DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in draderexChoice:OnLocationChanged", exp)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

    End Sub

#End Region

#Region " Tab Page Stuff "


    ''' <summary>
    ''' Shared KeyUp handler for every tab page. With no tab selected yet, any key selects the first
    ''' child and reports it without navigating. Left and Right step through Controls order, which
    ''' is also the layout order, and do nothing at either end; Up and Down are tried only when the
    ''' last layout produced more than one row.
    ''' </summary>
    Private Sub TabPageKeyUP(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim intCurrentIndex As Integer
        Try
            ' Without children there is nothing to select, and the Controls(0) lookup below would
            ' fail.
            If Me.Controls.Count = 0 Then
                Return
            End If

            If mSelectedTabPage Is Nothing Then
                mSelectedTabPage = CType(Me.Controls(0), draderexTabPage)
                LayoutTabPages()
                ProcessControlBuffer(Me)
                Return
            End If
            intCurrentIndex = Me.Controls.IndexOf(mSelectedTabPage)
            Dim abvTabPage, bwlTabPage As draderexTabPage
            ' Unlike a click, arrow-key selection leaves draderexTextBuffer and draderexFieldChanged
            ' unchanged.
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.Left
                    If intCurrentIndex > 0 Then
                        mSelectedTabPage = Me.Controls(intCurrentIndex - 1)
                        ProcessControlBuffer(Me)
                    End If
                Case System.Windows.Forms.Keys.Right
                    If intCurrentIndex < Me.Controls.Count - 1 Then
                        mSelectedTabPage = Me.Controls(intCurrentIndex + 1)
                        ProcessControlBuffer(Me)
                    End If
                Case System.Windows.Forms.Keys.Up
                    If mRowCount > 1 Then
                        ' FindTabPageAbove returns the given tab itself when nothing lines up
                        ' above it, so on the edge row the selection stays the same but
                        ' ProcessControl is still raised.
                        abvTabPage = FindTabPageAbove(mSelectedTabPage)
                        If Not abvTabPage Is Nothing Then
                            mSelectedTabPage = abvTabPage
                            ProcessControlBuffer(Me)
                        End If
                    End If
                Case System.Windows.Forms.Keys.Down
                    If mRowCount > 1 Then
                        bwlTabPage = FindTabPageBelow(mSelectedTabPage)
                        If Not bwlTabPage Is Nothing Then
                            mSelectedTabPage = bwlTabPage
                            ProcessControlBuffer(Me)
                        End If
                    End If
            End Select
            ' Repaints the control and all tabs so the new selection shows, even when the key
            ' changed nothing.
            LayoutTabPages()
            Me.Invalidate(True)
        Catch exp As Exception
            GarreFenDlg.ShowError("An exception occurred in TabPageKeyUp.", exp)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first other tab in the same column whose bottom edge lies within 5 pixels of
    ''' this tab's top, i.e. the row just above on screen. With Below and 30-pixel rows, a
    ''' second-row tab at Top 31 matches the first-row tab at Top 1, whose Bottom is 31. With Above,
    ''' later rows sit higher, so Up moves toward later tabs.
    ''' </summary>
    Private Function FindTabPageAbove(ByVal TabPage As draderexTabPage) As draderexTabPage
        For Each tpz As draderexTabPage In Me.Controls
            If tpz IsNot TabPage Then
                If tpz.Left = TabPage.Left And tpz.Bottom + 5 > TabPage.Top And tpz.Bottom <= TabPage.Top + 5 Then
                    Return tpz
                End If
            End If
        Next
        ' No match returns the argument itself rather than Nothing.
        Return TabPage
    End Function

    Private Function FindTabPageBelow(ByVal TabPage As draderexTabPage) As draderexTabPage

        For Each tpz As draderexTabPage In Me.Controls
            If tpz IsNot TabPage Then
                ' Takes the first other tab in the same column that lies lower than this one,
                ' with its top edge within 5 pixels of this tab's bottom, so the next row down.
                ' Columns only line up when tabs share widths.
                If tpz.Left = TabPage.Left And tpz.Top > TabPage.Top And tpz.Top < TabPage.Bottom + 5 Then
                    Return tpz
                End If
            End If
        Next
        Return TabPage
    End Function

    ''' <summary>
    ''' Replaces all children with one tab page per piece of TabStr split on the delimiter. Each
    ''' piece must contain the mnemonic: the character after it becomes TabPageCode and that
    ''' character's index in the piece becomes TabPageCodeIndex, so "Tab _Page 2" gives code "P" and
    ''' index 5. A piece without it throws; tabs already added stay, while later pieces and the
    ''' layout and style passes are skipped.
    ''' </summary>
    Private Sub AddTabPages(ByVal TabStr As String)
        Dim intHotKeyIndex As Integer
        Try
            Dim strTabPages As String()

            strTabPages = TabStr.Split(mTabPageDelimiter)
            ' Old children are copied out before clearing so each can be disposed after it has
            ' left the collection.
            Dim oldTabPages(Me.Controls.Count - 1) As Control
            Me.Controls.CopyTo(oldTabPages, 0)
            Me.Controls.Clear()
            For Each oldTabPage As Control In oldTabPages
                oldTabPage.Dispose()
            Next

            For intIndex As Integer = 0 To strTabPages.Length - 1
                Dim tabPageZ As New draderexTabPage()

                AddHandler tabPageZ.Click, AddressOf TabPageClicked
                AddHandler tabPageZ.KeyUp, AddressOf TabPageKeyUP
                ' The tab pages call back through these delegates to ask whether they are selected
                ' and whether the strip is positioned Above.
                tabPageZ.GetSelectedTabPage = AddressOf GetSelectedTabPage
                tabPageZ.IsPositionTop = AddressOf IsPositionTop

                intHotKeyIndex = CInt(strTabPages(intIndex).IndexOf(mMnemonicChar))
                If intHotKeyIndex > -1 Then
                    ' A mnemonic as the last character leaves no code character, so Substring
                    ' throws and the catch below reports it.
                    tabPageZ.TabPageCode = strTabPages(intIndex).Substring(intHotKeyIndex + 1, 1)
                    tabPageZ.TabPageCodeIndex = intHotKeyIndex + 1
                    tabPageZ.Text = ParseTextHotKey(strTabPages(intIndex))
                Else
                    ' A trailing delimiter produces an empty last piece, which also ends up here.
                    Throw New Exception("The delimiter for the Code and Description is missing.")
                End If


                Me.Controls.Add(tabPageZ)
            Next


            ' Both passes run only when every piece parsed, sizing and placing the new tabs before
            ' styling and invalidating them.
            LayoutTabPages()
            UpdateTabPages()
        Catch exp As Exception
            GarreFenDlg.ShowError("An exception occurred in draderexButtonTabControl.Layout.", exp)
        Finally
        End Try

    End Sub

    Private mRow As Integer
    Private mOriginalDimensions As System.Drawing.Rectangle
    ''' <summary>
    ''' Sizes each child by AutoSizeTabPageMode and places them left to right in Controls order,
    ''' resetting mRowCount to 1 and adding one for each wrap. nextLeft starts at -1 to mark the
    ''' first tab, and the fit test adds the width to it, so a first tab fits when it is at most
    ''' Width + 1 wide; a wider one starts a second row and the first stays empty.
    ''' </summary>
    Private Sub LayoutTabPages()
        Dim autoTabWidth As Integer
        Dim nextLeft As Integer = -1
        Dim row As Integer = 0
        Try
            mRowCount = 1

            If mPosition = TabControlPosition.Above Then
                ' Above anchors the first row one tab height up from the bottom edge.
                row = Me.Height - mTabHeight
            End If

            ' Every child is assumed to be an draderexTabPage; AddTabPages clears all other
            ' controls.
            For Each tp As draderexTabPage In Me.Controls
                If AutoSizeTabPageMode = AutoSizeTabMode.Text Then
                    Using g As System.Drawing.Graphics = Me.CreateGraphics()
                        ' Text mode: the caption's width in the control's font plus 6 pixels of
                        ' padding.
                        tp.Size = New System.Drawing.Size((g.MeasureString(tp.Text, Me.Font).ToSize.Width + 6), mTabHeight)
                    End Using
                ElseIf AutoSizeTabPageMode = AutoSizeTabMode.Normal Then
                    tp.Size = New System.Drawing.Size(mTabWidth, mTabHeight)
                ElseIf AutoSizeTabPageMode = AutoSizeTabMode.TabControl Then
                    ' TabControl mode: when an equal share would be narrower than TabWidth, as
                    ' many TabWidth tabs as fit share each row; otherwise all tabs share the width
                    ' evenly. Width 300, TabWidth 65: 3 tabs get 100 each; 6 tabs give 50, below
                    ' 65, so 300 \ 65 = 4 per row at 75 pixels and the fifth wraps. With no
                    ' children the loop body never runs, so Count is never a zero divisor.
                    If Me.ClientSize.Width / Me.Controls.Count < mTabWidth Then
                        Dim intWrapTabsCount As Integer = Me.Width \ mTabWidth
                        If intWrapTabsCount > 0 Then
                            autoTabWidth = Me.ClientSize.Width \ intWrapTabsCount
                        Else
                            ' A control narrower than TabWidth gives each tab the full client
                            ' width, one per row.
                            autoTabWidth = Me.ClientSize.Width
                        End If
                    Else
                        autoTabWidth = Me.ClientSize.Width \ Me.Controls.Count
                    End If
                    tp.Size = New System.Drawing.Size(autoTabWidth, mTabHeight)
                End If
                If mPosition = TabControlPosition.Below Then
                    If WrapTabPages Then
                        ' Below with wrapping: rows go downward from y = 1, each one TabHeight
                        ' lower.
                        If nextLeft + tp.Width <= Me.Width Then
                            If nextLeft = -1 Then
                                tp.Location = New System.Drawing.Point(0, row + 1)
                            Else
                                tp.Location = New System.Drawing.Point(nextLeft, row + 1)
                            End If
                            nextLeft = tp.Left + tp.Width
                        Else
                            mRowCount = mRowCount + 1
                            row = row + mTabHeight
                            tp.Location = New System.Drawing.Point(0, row + 1)
                            nextLeft = tp.Left + tp.Width
                        End If
                    Else
                        ' Without wrapping every tab goes on one line at y = 1, running past the
                        ' right edge if they do not fit.
                        If nextLeft = -1 Then
                            tp.Location = New System.Drawing.Point(0, 1)
                        Else
                            tp.Location = New System.Drawing.Point(nextLeft, 1)
                        End If
                        nextLeft = tp.Left + tp.Width
                    End If
                ElseIf mPosition = TabControlPosition.Above Then
                    If WrapTabPages Then
                        If nextLeft + tp.Width <= Me.Width Then
                            If nextLeft = -1 Then
                                tp.Location = New System.Drawing.Point(0, row - 1)
                            Else
                                tp.Location = New System.Drawing.Point(nextLeft, row - 1)
                            End If
                            nextLeft = tp.Left + tp.Width
                        Else
                            mRowCount = mRowCount + 1
                            ' Above with wrapping: the nth row's top is at Height - TabHeight * n,
                            ' less one pixel, so extra rows stack upward.
                            row = Me.Height - mTabHeight * mRowCount
                            tp.Location = New System.Drawing.Point(0, row - 1)
                            nextLeft = tp.Left + tp.Width
                        End If
                    Else
                        If nextLeft = -1 Then
                            ' Without wrapping, one line flush with the bottom edge, without the
                            ' one-pixel offset used when wrapping.
                            tp.Location = New System.Drawing.Point(0, Me.Height - tp.Height)
                        Else
                            tp.Location = New System.Drawing.Point(nextLeft, Me.Height - tp.Height)
                        End If
                        nextLeft = tp.Left + tp.Width
                    End If
                End If
            Next

            Me.Invalidate(True)
        Catch exp As Exception
            GarreFenDlg.ShowError("An exception occurred in LayoutTabPages.", exp)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Turns every mnemonic character into an ampersand, e.g. "_Tab Page 1" becomes "&amp;Tab Page
    ''' 1". On an exception it shows a DevExpress message box with the message and stack trace and
    ''' returns Nothing.
    ''' </summary>
    Private Function ParseTextHotKey(ByVal strText As String) As String
        Try
            Dim intHotKeyIndex = strText.IndexOf(mMnemonicChar) + 1
            If intHotKeyIndex > -1 Then
                ParseTextHotKey = strText.Replace(mMnemonicChar.ToString, "&")
            Else
                ParseTextHotKey = strText
            End If
        Catch exp As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An exception occurred in ParseTextHotKey" & vbCrLf &
                                exp.Message & vbCrLf & exp.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Copies the strip's highlight, text and corner settings onto every child and invalidates each
    ''' one so the change is painted; each child is cast to draderexTabPage by the loop.
    ''' </summary>
    Private Sub UpdateTabPages()
        Dim tp As draderexTabPage

        For Each tp In Me.Controls
            tp.TabHighLightColor = mTabHighlightColor
            tp.TabHoverHighLightColor = mTabHoverHighlightColor
            tp.TabSelectedHighhLightColor = mTabSelectedHighlightColor
            tp.TabSelectedTextColor = mSelectedTabPageTextColor
            tp.TabBoldSelectedText = mBoldSelectedTabPageText
            tp.TopCornerRadius = TopCornerRadius
            tp.Invalidate()
        Next
    End Sub

    ''' <summary>
    ''' A click selects the tab, stores its code as the field value, marks the field changed and
    ''' reports the action. Setting draderexTextBuffer reselects by code, so when two tabs share a
    ''' code the first one in Controls order ends up selected even if the later one was clicked.
    ''' </summary>
    Private Sub TabPageClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim clickedTabPage As draderexTabPage = CType(sender, draderexTabPage)

        mSelectedTabPage = clickedTabPage
        draderexTextBuffer = clickedTabPage.TabPageCode
        draderexFieldChanged = True
        ProcessControlBuffer(Me)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Callback handed to each tab page; True only for the tab that is the current selection by
    ''' reference, otherwise the function's default False.
    ''' </summary>
    Public Function GetSelectedTabPage(ByVal tp As draderexTabPage) As Boolean
        If tp Is mSelectedTabPage Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Selects the first child whose TabPageCode equals the given code; no match leaves the
    ''' selection as it was. Nothing is repainted here.
    ''' </summary>
    Private Sub SetSeletedTabPage(ByVal TabPageCode As String)
        For Each tp As draderexTabPage In Me.Controls
            If tp.TabPageCode = TabPageCode Then
                mSelectedTabPage = tp
                Exit For
            End If
        Next
    End Sub

    Public Function GetTabSelectedHighLightColor() As System.Drawing.Color
        Return (mTabSelectedHighlightColor)
    End Function

    ''' <summary>
    ''' Callback handed to each tab page; True for Above, otherwise the function's default False.
    ''' </summary>
    Public Function IsPositionTop() As Boolean
        If mPosition = TabControlPosition.Above Then
            Return True
        End If
    End Function

#End Region

#Region "draderexBuffer Control Implementation"

    Private mFieldType As Main.draderexFieldTypes
    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property

    Private mEditRules As Object
    <System.ComponentModel.Description("This property contains the Processing Specs from the HP FormSpec file.")>
    Public Property draderexEditRules() As Object
        Get
            draderexEditRules = mEditRules
        End Get
        Set(ByVal Value As Object)
            mEditRules = Value
        End Set
    End Property

    Protected mAutoEnterField As Boolean
    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnterField = Value
        End Set
    End Property

    Private mEnhancement As String
    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            ' In the designer the value is also stored as draderexOriginalEnhancement; at run time
            ' only the current value changes.
            mEnhancement = Value
            'save the previous value
            If Me.DesignMode Then
                draderexOriginalEnhancement = Value
            End If
        End Set
    End Property

    Private mFieldPosition As Integer
    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property

    Protected mTextBuffer As String
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal Value As String)
            ' The code is stored first, then a non-empty value selects the first tab with that
            ' code; Nothing or an empty string only stores the value and keeps the current
            ' selection, without a repaint.
            mTextBuffer = Value
            mblnProgrammaticChange = True
            If Not IsNothing(Value) AndAlso Not Value.Equals(String.Empty) Then
                SetSeletedTabPage(mTextBuffer)
            End If
            mblnProgrammaticChange = False
        End Set
    End Property

    Private mColumn As Integer
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible),
     System.ComponentModel.Browsable(False)>
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Private mName As String
    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Private mNumber As Integer
    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible),
     System.ComponentModel.Browsable(False)>
    Public Property draderexOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            ' Also written by OnLayout and OnLocationChanged while in design mode.
            mOriginalDimensions = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(
        System.ComponentModel.DesignerSerializationVisibility.Visible)>
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

    Protected mLength As Integer
    Public Overridable Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property

    Private mMaxLength As Integer
    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal Value As Integer)
            mMaxLength = Value
        End Set
    End Property

    Private mErrorString As String
    <System.ComponentModel.Browsable(False)> Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property

    Private mDataSource As String
    Public Property draderexDataSource() As String
        Get
            Return mDataSource
        End Get
        Set(ByVal Value As String)
            mDataSource = Value
        End Set
    End Property

    Private mControlState As iDraderexBufferControl.buffCtlState
    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mControlState = Value
        End Set
    End Property

    Public Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        ' Every value is reported as valid.
        Return True
    End Function

    Private mInBuffer As Boolean = True
    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property

    Protected mFieldChanged As Boolean
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible),
     System.ComponentModel.Browsable(False)>
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property

    Private mHasError As Boolean
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible),
     System.ComponentModel.Browsable(False)>
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property

    Private mKeyableScreens As String
    <System.ComponentModel.Description("A comma separated list of the Parent/Child Screens this control will be enabled on."),
     System.ComponentModel.Browsable(True)>
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property

    Private mReadOnly As Boolean
    Public Property draderexReadonly() As Boolean
        Get
            Return mReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mReadOnly = Value
            'save the previous value
            If Me.DesignMode Then
                ' In the designer the value is also stored as draderexOriginalReadOnlyState; at
                ' run time only the current flag changes.
                draderexOriginalReadOnlyState = Value
            End If
        End Set
    End Property

    Private mOriginalEnhancement As String
    <System.ComponentModel.Browsable(False)>
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property

    Private mOriginalReadOnlyState As Boolean
    <System.ComponentModel.Browsable(False)>
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property

#End Region


End Class

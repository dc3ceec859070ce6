''' <summary>
''' Shows a message form with one to five buttons, laid out along the bottom or down the right edge,
''' and reports which button closed it. Setting the button count or the position property re-runs
''' PositionButtons, which resizes the form and finds each button by its number suffix. A click
''' records the button and its text before closing, so a caller reads ButtonClickedText or
''' draderexButtonClicked after the form has closed. While the form is visible, a timer keeps
''' setting it topmost; the timer is stopped and disposed when the form closes.
''' </summary>
Public Class DraderexMessage
    Const WM_NCACTIVATE As Long = &H86

    Private mUtils As New cUtils

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        mNumButtonsToShow = 1
        ' Captions start empty, so a shown button has no text until one is assigned.
        Button1.Text = ""
        Button2.Text = ""
        Button3.Text = ""
        Button4.Text = ""
        Button5.Text = ""
    End Sub

    Private mNumButtonsToShow As Integer = 1
    <System.ComponentModel.Description("The number of buttons to show on the form. Valid number is 1 to 5")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property draderexNumButtonsToShow() As Integer
        Get
            Return mNumButtonsToShow
        End Get
        Set(ByVal Value As Integer)
            ' Counts outside 1 to 5 are rejected because PositionButtons only finds buttons by the
            ' suffixes 1 to 5 and the layout divides by the count.
            If Value < 1 Or Value > 5 Then
                Throw New Exception("Value must be 1 to 5 buttons.")
            End If
            mNumButtonsToShow = Value
            ' Every change re-lays out the form at once, so whichever of the count and position
            ' setters runs last decides the final size.
            PositionButtons()
        End Set
    End Property

    Private mButtonPositionOnForm As ButtonPosition = ButtonPosition.Horizontal
    <System.ComponentModel.Description("Where to position the buttons on the form. Horizontal will be centered along the bottom edge of the form. Vertical will be aligned along the right edge of the form.")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property draderexButtonPositionOnForm() As ButtonPosition
        Get
            Return mButtonPositionOnForm
        End Get
        Set(ByVal Value As ButtonPosition)
            mButtonPositionOnForm = Value
            PositionButtons()
        End Set
    End Property

    Private mButtonClickedText As String
    <System.ComponentModel.Description("This is the text of the Button that was clicked and caused the form to close.")> _
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ButtonClickedText() As String
        Get
            Return mButtonClickedText
        End Get
    End Property

    Private mButtonClicked As Button
    <System.ComponentModel.Description("This is the button on the form that was clicked and caused the form to close.")> _
    <System.ComponentModel.Browsable(True)> _
    Public ReadOnly Property draderexButtonClicked() As Button
        Get
            Return mButtonClicked
        End Get
    End Property

    Private Sub DraderexMessage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A registered main MDI form that is minimized is restored before this message
            ' appears; any failure is reported through GarreFenDlg.ShowError and loading
            ' continues.
            If Not cUtils.MdiMainForm Is Nothing Then
                'If It Is Minimized Then
                If cUtils.MdiMainForm.WindowState = FormWindowState.Minimized Then
                    'Set It To Normal
                    cUtils.MdiMainForm.WindowState = FormWindowState.Normal
                End If
            End If
            Beep()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexMessage:Load", ex)
        End Try
    End Sub

    Private Sub DraderexMessage_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' The timer is set to Nothing after disposal so the VisibleChanged handler skips it from
        ' then on.
        If Not Timer1 Is Nothing Then
            Timer1.Stop()
            Timer1.Dispose()
            Timer1 = Nothing
        End If
    End Sub

    Private Sub DraderexMessage_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' The topmost timer runs only while the form is shown.
        If Not Timer1 Is Nothing Then Timer1.Enabled = Me.Visible
    End Sub

    Enum ButtonPosition
        Horizontal
        Vertical
        ''' <summary>
        ''' An alias of Horizontal (value 0), so both names select the bottom layout.
        ''' </summary>
        bpLower = Horizontal
    End Enum

    Private Sub PositionButtons()
        Dim R As Control
        Dim i, BtnSpacing As Integer
        Dim ButtonSpacing As Integer = 12
        Dim t As Integer
        Dim Btn As Button

        Try
            ' All five buttons are hidden first; only the first mNumButtonsToShow are made visible
            ' again below.
            Button1.Visible = False
            Button2.Visible = False
            Button3.Visible = False
            Button4.Visible = False
            Button5.Visible = False

            If mButtonPositionOnForm = ButtonPosition.Horizontal Then
                ' Height is set before the buttons are placed because their Top is computed from
                ' the resulting ClientSize.Height.
                Me.Height = MinimumSize.Height + Button1.Height + 25
                ' With a bottom anchor only, the buttons keep their distance from the bottom edge,
                ' and with no left or right anchor they move by half of any width change, so the
                ' row stays centred on resize.
                Button1.Anchor = AnchorStyles.Bottom
                Button2.Anchor = AnchorStyles.Bottom
                Button3.Anchor = AnchorStyles.Bottom
                Button4.Anchor = AnchorStyles.Bottom
                Button5.Anchor = AnchorStyles.Bottom
                t = ButtonSpacing
                ' The form is at least three button slots wide and widens by one slot per button
                ' beyond three. With 75-pixel buttons, three or fewer give (87*3)+24 = 285, and
                ' five give (5*87)+24 = 459.
                If mNumButtonsToShow > 3 Then
                    Me.Width = (mNumButtonsToShow * (Button1.Width + ButtonSpacing)) + (ButtonSpacing * 2)
                Else
                    Me.Width = ((Button1.Width + ButtonSpacing) * 3) + (ButtonSpacing * 2)
                End If
                ' Each shown button gets an equal share of the width inside the outer margins,
                ' e.g. (285-24)\2 = 130 for two buttons.
                BtnSpacing = (Me.Width - (ButtonSpacing * 2)) \ mNumButtonsToShow
                '
                ' Find each button and position it on the form at bottom center.
                '
                For i = 1 To mNumButtonsToShow
                    For Each R In Me.Controls
                        If TypeOf R Is Button Then
                            Btn = CType(R, Button)
                            ' Matches the first Button placed directly on the form whose name ends
                            ' with the current number; controls inside containers are not
                            ' searched.
                            If Btn.Name.EndsWith(i.ToString) Then
                                R.Visible = True
                                R.Top = ClientSize.Height - Button1.Height - ButtonSpacing
                                ' Centres the button in its share, shifted right by half the
                                ' spacing. For two 75-pixel buttons and a share of 130, the lefts
                                ' are 130-37-65+6 = 34 and 260-37-65+6 = 164.
                                R.Left = (BtnSpacing * i) - (R.Width \ 2) - (BtnSpacing \ 2) + ButtonSpacing \ 2
                                Exit For
                            End If
                        End If
                    Next
                Next
            Else
                ' The vertical layout fixes the width to one button column plus a margin and
                ' anchors the buttons top-right, so they follow the right edge on resize.
                Me.Width = MinimumSize.Width + Button1.Width + 25
                Button1.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                Button2.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                Button3.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                Button4.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                Button5.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                t = ButtonSpacing
                For i = 1 To mNumButtonsToShow
                    For Each R In Me.Controls
                        If TypeOf R Is Button Then
                            Btn = CType(R, Button)
                            If Btn.Name.EndsWith(i.ToString) Then
                                R.Visible = True
                                R.Top = t
                                ' t carries the next top, stacking the buttons 6 pixels apart from
                                ' 12 down; with 23-pixel buttons the tops are 12, 41 and 70.
                                t = R.Top + R.Height + (ButtonSpacing \ 2)
                                R.Left = Me.Width - R.Width - ButtonSpacing
                                Exit For
                            End If
                        End If
                    Next
                Next
                ' R still refers to the last button placed, because Exit For left the loop on it.
                ' The form grows just enough to leave 12 pixels below that button, e.g. 70+23+12 =
                ' 105 client pixels for three buttons.
                If ClientSize.Height < R.Top + R.Height + ButtonSpacing Then
                    Me.Height += (R.Top + R.Height + ButtonSpacing) - ClientSize.Height
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexMessage:PositionButtons", ex)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            ' Both fields are set before Close, so they are already filled when the caller regains
            ' control after the form closes.
            mButtonClickedText = Button1.Text
            mButtonClicked = Button1
            Me.Close()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexMessage:Button1_Click", ex)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            mButtonClickedText = Button2.Text
            mButtonClicked = Button2
            Me.Close()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexMessage:Button2_Click", ex)
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            mButtonClickedText = Button3.Text
            mButtonClicked = Button3
            Me.Close()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexMessage:Button3_Click", ex)
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try
            mButtonClickedText = Button4.Text
            mButtonClicked = Button4
            Me.Close()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexMessage:Button4_Click", ex)
        End Try
    End Sub

    Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            mButtonClickedText = Button5.Text
            mButtonClicked = Button5
            Me.Close()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexMessage:Button5_Click", ex)
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' TopMost is reapplied on every tick while the form is visible.
        Me.TopMost = True
    End Sub
End Class

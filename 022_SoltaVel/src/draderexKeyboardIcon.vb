' Puts a keyboard icon on a form; clicking it toggles a floating on-screen touch keyboard, and
' clicking any registered text box or combo box opens it. The keyboard is built lazily on first
' show, with a default size and a position near the owning form when none was set. Before showing,
' it raises a shared event so that other icons hide their own keyboards. Hiding and the config
' dialog, when requested from key presses, run later from a 200 ms timer tick rather than inside
' the keyboard's event.
Imports Draderex.Utils
Imports DevComponents.DotNetBar.Keyboard
Imports System.ComponentModel

Public Class draderexKeyboardIcon : Inherits System.Windows.Forms.PictureBox
    ''' <summary>
    ''' One-shot timer that carries out the action stored in DeferedAction after the handler that
    ''' requested it has returned.
    ''' </summary>
    Private WithEvents DeferedActionTimer As New Timer
    Private DeferedAction As DeferedActionEnum
    Private mKeyboardActive As Boolean
    Private Enum DeferedActionEnum
        NoAction
        HideKeyboard
        ShowConfigDialog
    End Enum
    ''' <summary>
    ''' Controls whose MouseClick is hooked, kept so Dispose can unhook them.
    ''' </summary>
    Private RegisteredTextBoxes As New List(Of Control)
    ReadOnly Property KeyboardActive As Boolean
        Get
            Return mKeyboardActive
        End Get
    End Property
    Friend WithEvents mKeyboard As TouchKeyboard
    Public Property InitialKeyboardSize As Size
    Public Property InitialKeyboardLocation As Point

    Public Sub New()
        ' Both events are raised from outside this instance, so Dispose must remove these handlers
        ' again.
        AddHandler cUtils.onKeyboardIconShouldBeVisibleChanged, AddressOf ShowOrHideKeyboardIcon
        AddHandler draderexKeyboardStandardLayouts.KeyboardBecomingvisible, AddressOf OnKeyboardBecomingvisible
        Me.Image = cUtils.KeyboardIcon
        Me.SizeMode = PictureBoxSizeMode.Zoom
        Me.BorderStyle = BorderStyle.None
        If Me.DesignMode Then
            Me.SizeMode = PictureBoxSizeMode.Zoom
            Me.BorderStyle = BorderStyle.None
            Me.Size = Me.Image.Size
        End If
    End Sub
    Private IsDisposed As Boolean
    ''' <summary>
    ''' The IsDisposed flag makes repeated calls do nothing. The timer is stopped before it is
    ''' dropped so a pending tick cannot run against a disposed keyboard.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not IsDisposed Then
            If disposing = True Then
                RemoveHandler cUtils.onKeyboardIconShouldBeVisibleChanged, AddressOf ShowOrHideKeyboardIcon
                RemoveHandler draderexKeyboardStandardLayouts.KeyboardBecomingvisible, AddressOf OnKeyboardBecomingvisible
                If DeferedActionTimer IsNot Nothing Then
                    DeferedActionTimer.Enabled = False
                    DeferedActionTimer = Nothing
                End If
                If mKeyboard IsNot Nothing Then
                    mKeyboard.Dispose()
                    mKeyboard = Nothing
                    For Each ctl In RegisteredTextBoxes
                        RemoveHandler ctl.MouseClick, AddressOf TextFieldClicked
                    Next
                    RegisteredTextBoxes.Clear()
                End If
            End If
            IsDisposed = True
            MyBase.Dispose(disposing)
        End If
    End Sub

    Public Sub AddAllTextBoxesInContainerToTouchMonitor(ByVal ContainerCtl As Control)
        ' This local shadows the field of the same name, so only AddTextBoxToTouchMonitor fills
        ' the field.
        Dim RegisteredTextBoxes As List(Of Control) = cUtils.FindAllControls(ContainerCtl)
        If RegisteredTextBoxes IsNot Nothing Then
            For Each ctl In RegisteredTextBoxes
                If TypeOf ctl Is TextBox OrElse TypeOf ctl Is ComboBox Then
                    AddTextBoxToTouchMonitor(ctl)
                End If
            Next
        End If
    End Sub


    Public Sub AddTextBoxToTouchMonitor(ByVal TextBox As Control)
        ' Calling this twice for one control attaches two handlers, and each click then calls
        ' ShowKeyboard twice.
        AddHandler TextBox.MouseClick, AddressOf TextFieldClicked
        RegisteredTextBoxes.Add(TextBox)
    End Sub
    Public Sub ShowOrHideKeyboardIcon(ByVal KeyboardIconShouldBeVisible As Boolean)
        Me.Visible = KeyboardIconShouldBeVisible
    End Sub

    Private Sub KeyboardIconClicked(Senders As Object, e As EventArgs) Handles Me.MouseClick
        ' Toggles the keyboard: it shows when never created or hidden, and hides at once
        ' otherwise, with no timer delay.
        If mKeyboard Is Nothing OrElse mKeyboard.FloatingKeyboardForm.Visible = False Then
            ShowKeyboard()
        Else
            mKeyboard.HideKeyboard()
        End If
    End Sub

    Private Sub TextFieldClicked(ByVal Sender As Object, e As EventArgs)
        ' No keyboard opens when the shared flag is off, when a combo box's list is open (so
        ' choosing an item does not pop it up), or when the control is disabled.
        If TypeOf Sender Is Control AndAlso cUtils.ShowKeyboardOnThisClickEvent Then
            If TypeOf Sender Is ComboBox Then
                Dim cb As ComboBox = Sender
                If cb.DroppedDown Then Exit Sub
            End If
            Dim ctl As Control = Sender
            If ctl.Enabled Then
                ShowKeyboard()
            End If
        End If
    End Sub


    Public Sub ShowKeyboard()
        If mKeyboard Is Nothing Then
            mKeyboard = New TouchKeyboard
            ' The default size is used when either dimension is zero or negative.
            If Not (Me.InitialKeyboardSize.Height > 0 AndAlso Me.InitialKeyboardSize.Width > 0) Then Me.InitialKeyboardSize = SetDefaultSize()
            Me.mKeyboard.FloatingSize = Me.InitialKeyboardSize
            ' A location of exactly (0,0) counts as unset, so the keyboard cannot be asked to
            ' start at the screen origin.
            If (Me.InitialKeyboardLocation.X = 0 AndAlso Me.InitialKeyboardLocation.Y = 0) Then Me.InitialKeyboardLocation = SetDefaultLocation()
            Me.mKeyboard.FloatingLocation = Me.InitialKeyboardLocation
            Me.mKeyboard.TouchEnabled = False
            draderexKeyboardStandardLayouts.CreateLayouts(mKeyboard.KeyboardControl.Keyboard)
            ' Selects layout index 5 of the layouts that CreateLayouts just built.
            mKeyboard.KeyboardControl.Keyboard.CurrentLayoutIndex = 5
            mKeyboard.Renderer = New draderexKeyboardStandardLayouts.ThreeDRenderer(mKeyboard.KeyboardControl)
            draderexKeyboardStandardLayouts.SetDraderexColors(mKeyboard.KeyboardControl)
        End If
        If Not mKeyboard.FloatingKeyboardForm.Visible Then
            ' Raised before showing so that every other icon's OnKeyboardBecomingvisible hides its
            ' keyboard, leaving one floating keyboard on screen.
            draderexKeyboardStandardLayouts.RaiseEventKeyboardBecomingvisible(mKeyboard)
            mKeyboard.ShowKeyboard(Me, TouchKeyboardStyle.Floating)
            mKeyboardActive = True
        End If
        ' Runs on every call, including when the keyboard was already visible.
        draderexKeyboardStandardLayouts.TurnOffCapsLock()
    End Sub

    Private Function SetDefaultSize() As System.Drawing.Size
        SetDefaultSize = New Size
        ' The height is 40% of the smaller screen dimension and the width is height / 0.33. For
        ' example, 1000 gives a height of 400 and a width of about 1212, rounded when stored in
        ' the Integer Width.
        SetDefaultSize.Height = Common.GetLesserOfScreenHeightOrWidth * 0.4
        SetDefaultSize.Width = SetDefaultSize.Height / 0.33F
    End Function

    Private Function SetDefaultLocation() As System.Drawing.Point
        SetDefaultLocation = New Point
        Dim ctl As Control = Me
        Dim pForm As Form
        ' Climbs the parent chain to the nearest Form. If this control sits in no form, the main
        ' MDI form is used instead.
        Do While pForm Is Nothing
            If TypeOf ctl Is Form Then
                pForm = ctl
            ElseIf ctl.Parent Is Nothing Then
                Exit Do
            Else
                ctl = ctl.Parent
            End If
        Loop
        If pForm Is Nothing Then pForm = cUtils.MdiMainForm
        Dim frmScreenArea As Rectangle = Common.GetScreenWorkingAreaFormIsOn(pForm)
        Dim kbForm As Form = mKeyboard.FloatingKeyboardForm
        If pForm Is cUtils.MdiMainForm Then
            'We are centering the keyboard vertically over the main form
            SetDefaultLocation.Y = pForm.Top + (pForm.Height - kbForm.Height) / 2
        Else
            ' Prefers placing the keyboard just below the form, then just above it, then at Y = 0.
            ' For example, Bottom 700 with a keyboard height of 300 on a screen ending at 1040
            ' gives 1000 <= 1040, so Y becomes 700.
            If pForm.Bottom + kbForm.Height <= frmScreenArea.Bottom Then
                SetDefaultLocation.Y = pForm.Bottom
            ElseIf pForm.Top >= kbForm.Height Then
                SetDefaultLocation.Y = pForm.Top - kbForm.Height
            Else
                SetDefaultLocation.Y = 0
            End If
        End If
        ' Centres the keyboard horizontally on the form, then clamps it to the screen. For
        ' example, Left 100 and Width 400 with a 1212-wide keyboard give -306, which becomes the
        ' screen's left edge.
        SetDefaultLocation.X = pForm.Left + (pForm.Width - kbForm.Width) / 2
        If SetDefaultLocation.X < frmScreenArea.Left Then
            SetDefaultLocation.X = frmScreenArea.Left
        ElseIf SetDefaultLocation.X + kbForm.Width > frmScreenArea.Right Then
            SetDefaultLocation.X = frmScreenArea.Right - kbForm.Width
        End If
    End Function


    Public Sub OnKeyboardBecomingvisible(ByVal sender As Object)
        ' Acts only when this icon's keyboard exists and is visible, and was not the one that
        ' raised the event.
        If Not (mKeyboard Is Nothing OrElse mKeyboard.FloatingKeyboardForm.Visible = False) Then
            If Not (sender Is mKeyboard) Then
                mKeyboard.HideKeyboard()
            End If
        End If
    End Sub

    Private Sub mKeyboard_KeyboardClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mKeyboard.KeyboardClosing
        mKeyboardActive = False
    End Sub
    Private Sub mKeyboard_KeyboardOpening(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.Keyboard.CancelKeyboardEventArgs) Handles mKeyboard.KeyboardOpening
        mKeyboardActive = True
    End Sub
    Private Sub mKeyboard_SendingKey(ByVal sender As Object, ByVal e As KeyboardKeyCancelEventArgs) Handles mKeyboard.SendingKey
        draderexKeyboardStandardLayouts.TurnOffCapsLock()
    End Sub


    Private Sub mKeyboard_KeySent(ByVal sender As Object, ByVal e As KeyboardKeyEventArgs) Handles mKeyboard.KeySent
        ' Key strings are compared exactly, so two INS presses and four INS presses are distinct
        ' keys.
        Select Case e.Key
            Case "{INS}{INS}"
                'Actually, I'm substituting {INS}{INS} to mean the Enter key, since I don't know how to force it to send Enter
                Me.HideKeyboard()
            Case "{INS}{INS}{INS}{INS}"
                ShowConfigDialg()
        End Select
    End Sub

    Public Sub HideKeyboard()
        ' While the timer is running, further hide or dialog requests are ignored, so the first
        ' request within 200 ms wins. mKeyboardActive drops at once, even though the keyboard
        ' disappears only on the tick.
        If Not DeferedActionTimer.Enabled AndAlso mKeyboard IsNot Nothing Then
            mKeyboardActive = False
            DeferedActionTimer.Interval = 200
            DeferedActionTimer.Start()
            DeferedAction = DeferedActionEnum.HideKeyboard
        End If
    End Sub

    Private Sub ShowConfigDialg()
        If Not DeferedActionTimer.Enabled AndAlso mKeyboard IsNot Nothing Then
            DeferedActionTimer.Interval = 200
            DeferedActionTimer.Start()
            DeferedAction = DeferedActionEnum.ShowConfigDialog
        End If
    End Sub


    Private Sub HideTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeferedActionTimer.Tick
        ' Disabling the timer first makes it fire once per request and lets new requests through
        ' again.
        DeferedActionTimer.Enabled = False
        If mKeyboard IsNot Nothing Then
            Select Case DeferedAction
                Case DeferedActionEnum.HideKeyboard
                    mKeyboard.HideKeyboard()
                Case DeferedActionEnum.ShowConfigDialog
                    Dim ConfigDialg As New amsKeyboardConfig
                    ' The dialog is modal and owned by the floating keyboard form. Its Dispose
                    ' runs only after the dialog closes.
                    ConfigDialg.ShowDialog(mKeyboard.FloatingKeyboardForm)
                    ConfigDialg.Dispose()
            End Select
        End If
        ' Cleared even when mKeyboard was gone, so no stale action survives into the next tick.
        DeferedAction = DeferedActionEnum.NoAction
    End Sub

End Class

Imports DevComponents.DotNetBar.Keyboard

Public Class amsKeyboardControl
    Inherits KeyboardControl
    ' It is not essential that an Ams keyboard be defined via a control derived from
    ' DevComponents.DotNetBar.Keyboard.KeyboardControl.  However, that is the easiest
    ' way of specifying the CreateLayouts routine when the Keyboard is created.  
    ' CreateLayouts assigns geometry and keyboard labels to created keys.
    ' There is some custom routine in amsKeyboardPOC.  For example, the ability to
    ' "stick shift" the keyboard to upper or lower third of the screen.

    'Layouts (such as Qwerty, Punctuation, Numbers etc) are specified via CreateLayout
    'functions in amsKeyboardControl.  By default, Qwerty (letters) layout is shown.

    ''uses SendKeys to send keypresses to main application (default is to send Windows messages which
    'doesn't work for us in this application). In the SendKeys usage, keyboard must be "made visible"
    ' without taking focus... therefore used DOTNETBAR trick with parent/child form
    'see programming notes below for more info on this technique.

    ' It would be possible (and perhaps tidier) to create a custom version of KeyboardControl instead of deriving from 
    ' the DevComponents version.

    'useful programming notes:
    '   amsKeyBoard has IsTopBarVisible = False to hide the top bar.  But also doesn't like sometimes
    '   to show from here (if leaves top bar hidden) dragging top bar still shows it.

    '   http://www.devcomponents.com/blogs/eugene/archive/2007/02/28/Soft-Keyboard-Control.aspx
    '   Moreover, I create a parent window for the KeyboardControl object that has ShowWithoutActivation 
    '   property returning True. This is the window you add to your application that will contain the keyboard, 
    '   and then you add keyboard control to it.

    '   Prior to showing the keyboard, you should set Keyboard.Target property which specifies another control 
    '   (TexBox control for example) to which the keyboard sends key messages. 
    '   Typically when you show the tool also you focus it, but in this case you show 
    '   it programmatically in OnEnter event of text box for example.

    '   To hide keyboard tool you simply hide the parent window


    Delegate Sub KeyboardBecomingInactiveEventHandler(ByVal Sender As Object)

    ''' <summary>
    ''' The one action the timer runs when it next ticks.
    ''' </summary>
    Private Enum DeferedActionEnum
        NoAction
        HideKeyboard
        ShowConfigDialog
    End Enum
    Public Event KeyboardBecomingInactive As KeyboardBecomingInactiveEventHandler

    Private WithEvents DeferedActionTimer As New Timer
    Private DeferedAction As DeferedActionEnum

    'associate contructs for defining colors/renderer
    Dim MyRenderer As draderexKeyboardStandardLayouts.ThreeDRenderer

    Private mKeyboardActive As Boolean

    ''' <summary>
    ''' Turns False as soon as hiding is requested, before the control is hidden.
    ''' </summary>
    Public ReadOnly Property KeyboardActive() As Boolean
        Get
            Return mKeyboardActive
        End Get
    End Property

    ''' <summary>
    ''' CreateLayouts has to run before CurrentLayoutIndex is set, since the index refers to a
    ''' created layout.
    ''' </summary>
    Public Sub New()

        AddHandler draderexKeyboardStandardLayouts.KeyboardBecomingvisible, AddressOf OnKeyboardBecomingvisible

        Me.IsTopBarVisible = False
        Me.TouchEnabled = False     'Set to true for touch screen.  Note that with Mode = Full (TRUE) on Dell 11 touch screen, 
        'special characters (!, $, &, inverted comma) come out odd when using SendKeys.  Use Windows API send in this case.

        'Call user defined subs which creates groups 
        'of keys in each of the "layouts" and assigns physical arrangements. 
        draderexKeyboardStandardLayouts.CreateLayouts(Me.Keyboard)

        'At this point the layouts exist.
        'Set the highlighted start layout.
        Me.Keyboard.CurrentLayoutIndex = 5
        'create our own renderer
        MyRenderer = New draderexKeyboardStandardLayouts.ThreeDRenderer(Me)

        'associate the DotNetBar control with our own renderer
        Me.Renderer = MyRenderer

        mKeyboardActive = Me.Visible

        'set our own colors
        draderexKeyboardStandardLayouts.SetDraderexColors(Me)
    End Sub

    'Ams keyboard in Layouts Group is added to a specified parent in amsKeyboardPOC
    'This takes the keyboard and declares a child specifying amsKeyboardControl
    'THEREFORE THE KEYBOARD CONTROL NEEDS TO BE IN A SPECIFIC FORM.  "Dim" ALWAYS
    'IN THE RIGHT PLACE.

    'Setting the flag "ShowWithoutActivation = True" make the keyboard not take the focus
    '  -- see code in amsKeyboardPOC.vb



    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        'Otherwise we tend to get repeat on screen icons on our main keyboard form
    End Sub



    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Unsubscribing stops a disposed keyboard from still being called when another keyboard
        ' shows.
        RemoveHandler draderexKeyboardStandardLayouts.KeyboardBecomingvisible, AddressOf OnKeyboardBecomingvisible

    End Sub

    Sub OnKeyboardBecomingvisible(ByVal sender As Object)
        ' Every instance listens to the same event, and this instance raises it itself when shown,
        ' so the sender check keeps it from hiding itself.
        If Not sender Is Me Then
            HideKeyboard()
        End If

    End Sub


    Private Sub amsKeyboardControl_SendingKey(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.Keyboard.KeyboardKeyCancelEventArgs) Handles Me.SendingKey
        'SendKeys has to be allowed to change CapsLock = False for lower case letters
        draderexKeyboardStandardLayouts.TurnOffCapsLock()
    End Sub


    Private Sub amsKeyboardControl_KeySent(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.Keyboard.KeyboardKeyEventArgs) Handles Me.KeySent
        Select Case e.Key
            ' Special keys are recognised by their exact key string: two Inserts hide, four open
            ' the configuration dialog.
            Case "{INS}{INS}"
                HideKeyboard()
            Case "{INS}{INS}{INS}{INS}"
                ShowConfigDialg()
        End Select
    End Sub

    Public Sub HideKeyboard()
        'this function hides the keyboard control in a way that doesn't lead to an endless loop 
        'and avoids a restart of the current module.  
        'It is called from a menu button in amsKeyboardPOC
        '   DO NOT SET Me.VISIBLE=FALSE in the main menu button as this makes amsKeyboardControl invisible
        '   AND DOES NOT TAKE FOCUS OFF THE MAIN FORM WHICH CONTAINS THE KEYBOARD. 
        '   In amskeyboardPOC the keyboard is added to the native form which owns.

        If DeferedActionTimer.Enabled Then
        Else
            ' The active flag and the event change at once, about 100 ms before the control is
            ' actually hidden.
            mKeyboardActive = False
            RaiseEvent KeyboardBecomingInactive(Me)

            'The visible flag is now Sent to false when the timer expires.
            'This is to avoid the "dollar and quotes" appear issue on Dell 11 Win 8 touch screen as mentioned
            'http://www.devcomponents.com/forums/showthread.php?t=1046
            'which indicates a fix by DevComponents on Dec 16th 2009
            'which doesn't seem to have solved it on the Dell.

            DeferedActionTimer.Interval = 100
            DeferedActionTimer.Start()
            DeferedAction = DeferedActionEnum.HideKeyboard
        End If
    End Sub


    Private Sub ShowConfigDialg()
        If DeferedActionTimer.Enabled Then
            'Restart.. some problem with the timer expiring again while we 
            'in the routine to handle it
        Else
            ' Deferring lets the KeySent handler return before the modal dialog opens.
            DeferedActionTimer.Interval = 200
            DeferedActionTimer.Start()
            DeferedAction = DeferedActionEnum.ShowConfigDialog
        End If
    End Sub


    'Now available for use in a keyboard context.
    Private Sub HideTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles DeferedActionTimer.Tick
        Dim KBConfigForm As amsKeyboardConfig

        ' Disabled first so the timer fires once per request, and so Enabled is false again while
        ' the modal dialog below is open.
        DeferedActionTimer.Enabled = False

        Select Case DeferedAction
            Case DeferedActionEnum.HideKeyboard
                Me.Visible = False
            Case DeferedActionEnum.ShowConfigDialog
                KBConfigForm = New amsKeyboardConfig
                ' ShowDialog blocks this handler until the dialog closes, with the keyboard
                ' control as owner.
                KBConfigForm.ShowDialog(Me)
                KBConfigForm.Dispose()
            Case DeferedActionEnum.NoAction
                'Do nothing
        End Select

        ' Cleared after the action so a later tick with no request does nothing.
        DeferedAction = DeferedActionEnum.NoAction
    End Sub

    Private Sub OnMyVisiblityChanged() Handles Me.VisibleChanged
        If Me.Visible Then
            mKeyboardActive = True
            ' Announcing this keyboard makes any other visible keyboard hide.
            draderexKeyboardStandardLayouts.RaiseEventKeyboardBecomingvisible(Me)
            ' Caps Lock is also cleared on every show, not just before each key.
            draderexKeyboardStandardLayouts.TurnOffCapsLock()
        Else
            mKeyboardActive = False
        End If
    End Sub


End Class

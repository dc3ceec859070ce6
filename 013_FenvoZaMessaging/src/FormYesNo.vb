' Shows a fixed, centered, topmost yes/no prompt that answers itself when nobody clicks in time.
' The constructor fills in the title, message and button captions and starts the countdown, so the
' time runs from construction rather than from display. A click or a timer tick sets DialogResult,
' which closes the form when it is shown modally. Closing stops the timer, and showing the same
' instance again restarts it with the full interval.
Imports System.Windows.Forms

Public Class FormYesNo

#Region " Properties "

    Public Property DefaultMailClient() As String
        Get
            Return mDefaultMailClient
        End Get
        Set(ByVal Value As String)
            mDefaultMailClient = Value
        End Set
    End Property
    Private mDefaultMailClient As String

    Public Property OperationStartTime() As String
        Get
            Return mOperationStartTime
        End Get
        Set(ByVal Value As String)
            mOperationStartTime = Value
        End Set
    End Property
    Private mOperationStartTime As String

    Public Property CustomMessageText() As String
        Get
            Return mCustomMessageText
        End Get
        Set(ByVal Value As String)
            mCustomMessageText = Value
        End Set
    End Property
    Private mCustomMessageText As String

#End Region

#Region " Variables "

    ''' <summary>
    ''' This is a WinForms timer, so Tick is raised on the UI thread and may touch the controls
    ''' directly. It keeps ticking every Interval until it is stopped.
    ''' </summary>
    Private WithEvents maxDisplayTimer As New Timer
    ''' <summary>
    ''' Set only when FormClosed halted a running timer, so VisibleChanged restarts the countdown
    ''' for a reused instance but not on the first show.
    ''' </summary>
    Private mDisplayTimerStoppedOnClose As Boolean

#End Region

#Region " Creation "

    Public Sub New(ByVal dialogDisplayMillisecBeforeQuit As Integer, ByVal theDefaultMailClient As String, ByVal titleText As String, ByVal messageText As String, ByVal yesButtonText As String, ByVal noButtonText As String)

        'get component controls set
        Me.InitializeComponent()

        mDefaultMailClient = theDefaultMailClient

        ' Interval must be at least 1 or the timer throws. With 30000, the dialog answers itself
        ' 30 seconds after this line if no button was clicked.
        maxDisplayTimer.Interval = dialogDisplayMillisecBeforeQuit
        maxDisplayTimer.Start()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = Windows.Forms.FormStartPosition.CenterScreen

        Me.Text = titleText
        Me.UserMessageText.Text = messageText
        Me.BtnYes.Text = yesButtonText
        Me.BtnNo.Text = noButtonText

    End Sub

#End Region

#Region " User Interface Events "

    Private Sub BtnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnYes.Click

        'close the form then just bail
        Me.DialogResult = Windows.Forms.DialogResult.Yes

    End Sub

    Private Sub BtnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNo.Click

        'close the form then just bail
        Me.DialogResult = Windows.Forms.DialogResult.No

    End Sub

#End Region

#Region " Timer Events "

    Private Sub maxDisplayTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles maxDisplayTimer.Tick

        ' A timeout counts as Yes while the Yes button is usable. If Yes is disabled the result is
        ' OK instead, a value distinct from both button answers.
        If Me.BtnYes.Enabled Then
            Me.DialogResult = Windows.Forms.DialogResult.Yes

        Else

            Me.DialogResult = Windows.Forms.DialogResult.OK

        End If


    End Sub

    Private Sub FormUserReturnMessageFormBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Raises and activates the prompt so it is not left behind other windows while its
        ' countdown runs.
        Me.BringToFront()
        Me.TopMost = True
        Me.Activate()

    End Sub

    ''' <summary>
    ''' Ends the countdown once the prompt has closed; it starts again if the prompt is shown again.
    ''' </summary>
    Private Sub FormYesNo_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed

        If maxDisplayTimer.Enabled Then
            maxDisplayTimer.Stop()
            mDisplayTimerStoppedOnClose = True
        End If

    End Sub

    Private Sub FormYesNo_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        ' Visible also turns False on close, so the flag check keeps a hide from restarting
        ' anything; only the next show after a stopped timer resumes it.
        If Me.Visible AndAlso mDisplayTimerStoppedOnClose Then
            mDisplayTimerStoppedOnClose = False
            maxDisplayTimer.Start()
        End If

    End Sub

#End Region

End Class

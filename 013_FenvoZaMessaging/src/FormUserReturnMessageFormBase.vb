' A shared message form that closes itself after a set time when shown with ShowDialog. The
' constructor stores the client name and start time, starts the timer and makes the window a
' centered, fixed-size dialog, and Load then keeps it on top. Each button sets DialogResult to
' Yes, OK or No. The first timer tick also sets it, to Yes if Wait is enabled and to OK otherwise.
' Closing the form stops the timer, and showing the same instance again restarts it.
Imports System.Windows.Forms

Public Class FormUserReturnMessageFormBase

  ''' <summary>
  ''' This is a Windows Forms timer, so Tick runs on the UI thread and can set DialogResult
  ''' directly.
  ''' </summary>
  Private WithEvents maxDisplayTimer As New Timer
  Private mDefaultMailClient As String
  Private mOperationStartTime As String
  Private mCustomMessageText As String
  ''' <summary>
  ''' Set only when FormClosed stops a running timer, so the timer restarts on the next show and not
  ''' on every visibility change.
  ''' </summary>
  Private mDisplayTimerStoppedOnClose As Boolean

#Region "public properties"

  Property DefaultMailClient() As String
    Get
      Return mDefaultMailClient
    End Get
    Set(ByVal Value As String)
      mDefaultMailClient = Value
    End Set
  End Property

  Property OperationStartTime() As String
    Get
      Return mOperationStartTime
    End Get
    Set(ByVal Value As String)
      mOperationStartTime = Value
    End Set
  End Property

  Property CustomMessageText() As String
    Get
      Return mCustomMessageText
    End Get
    Set(ByVal Value As String)
      mCustomMessageText = Value
    End Set
  End Property

#End Region

  Public Sub New()
    MyBase.New()
  End Sub 'New

  Public Sub New(ByVal dialogDisplayMillisecBeforeQuit As Integer, ByVal theDefaultMailClient As String, ByVal theOperationStartTime As String)
    MyBase.New()

    InitializeComponent()

    mDefaultMailClient = theDefaultMailClient
    mOperationStartTime = theOperationStartTime

    'Track when the slightly unsettling message will disappear on its own
    maxDisplayTimer.Interval = dialogDisplayMillisecBeforeQuit
    ' The timer starts at construction, not when the form is shown. An Interval below 1 makes the
    ' setter throw ArgumentOutOfRangeException.
    maxDisplayTimer.Start()

    'Message and behavior
    Me.FormBorderStyle = FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.StartPosition = FormStartPosition.CenterScreen

  End Sub 'New

#Region " event handlers "

  Private Sub BtnWait_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnWait.Click
    'SendMailInitTimeout dialog command button
    Me.DialogResult = Windows.Forms.DialogResult.Yes
  End Sub 'BtnWait_Click

  Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOk.Click
    'SendMailModalTimeout dialog command button
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub 'BtnOk_Click

  Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
    'SendMailInitTimeout dialog command button
    Me.DialogResult = Windows.Forms.DialogResult.No
  End Sub 'BtnCancel_Click

  Private Sub maxDisplayTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles maxDisplayTimer.Tick
    ' A dialog that offers Wait times out as "keep waiting" (Yes), never as Cancel.
    If Me.BtnWait.Enabled Then
      Me.DialogResult = Windows.Forms.DialogResult.Yes
    Else
      Me.DialogResult = Windows.Forms.DialogResult.OK
    End If
  End Sub 'maxDisplayTimer_Tick

  Private Sub FormUserReturnMessageFormBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Me.BringToFront()
    ' Load runs once per instance, so showing the same dialog again does not repeat these steps.
    Me.TopMost = True
    Me.Activate()
  End Sub 'FormUserReturnMessageFormBase_Load

  Private Sub FormUserReturnMessageFormBase_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
    If maxDisplayTimer.Enabled Then
      ' A modal form is hidden, not disposed, when DialogResult is set. Without this stop, the
      ' timer would keep ticking against the hidden form.
      maxDisplayTimer.Stop()
      mDisplayTimerStoppedOnClose = True
    End If
  End Sub 'FormUserReturnMessageFormBase_FormClosed

  Private Sub FormUserReturnMessageFormBase_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
    If Me.Visible AndAlso mDisplayTimerStoppedOnClose Then
      mDisplayTimerStoppedOnClose = False
      ' Stop followed by Start resets the count, so a dialog shown again waits the full interval.
      maxDisplayTimer.Start()
    End If
  End Sub 'FormUserReturnMessageFormBase_VisibleChanged

  Private Sub FormUserReturnMessageFormBase_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    ' The timer is a field created with New, so it is released here together with the form.
    maxDisplayTimer.Dispose()
  End Sub 'FormUserReturnMessageFormBase_Disposed

#End Region

End Class 'FormUserReturnMessageFormBase

Imports Draderex.Utils

''' <summary>
''' Pop-up form that hides whenever it loses activation. Its AssistorTextBox positions it each
''' time it is shown.
''' </summary>
Public Class AssistorTextBoxForm
	Inherits Form

	'////////////////////////////////////////////////////////////////////////////
	' Member variables.
	'////////////////////////////////////////////////////////////////////////////

	Protected mtbAssistor As AssistorTextBox						' A reference to an instance of the AssistorTextBox.

	'-- Member variables used in implementing MouseDown/Move/Up events. --
	'////////////////////////////////////////////////////////////////////////////
	Private mptMouseDown As System.Drawing.Point	     ' Position of the mouse click.
	''' <summary>
	''' True by default, so the first show positions the form.
	''' </summary>
	Private mblnSetFormPositionRequired As Boolean = True	 ' True:  Set form position.

	Public Event EnterKeyPress()
	Public Event EscapeKeyPress()

	''' <summary>
	''' A manual start position lets the location set by SetFormPosition take effect.
	''' </summary>
	Public Sub New()
		MyBase.New()
		'
		' This call is required by the Windows Form Designer.
		'
		InitializeComponent()
		'
		' Add any initialization after the InitializeComponent() call.
		'
		StartPosition = FormStartPosition.Manual
	End Sub

	'////////////////////////////////////////////////////////////////////////////
	' AssistorTextBox - Gets/Sets the Assistor text box which has invoked this form.
	'////////////////////////////////////////////////////////////////////////////
	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.Description("Gets/Sets the Assistor text box associated with the form.")> _
	Public Property AssistorTextBox() As AssistorTextBox
		Get
			Return mtbAssistor
		End Get
		Set(ByVal Value As AssistorTextBox)
			mtbAssistor = Value
		End Set
	End Property

	'////////////////////////////////////////////////////////////////////////////
	' SetFormPosition - Gets/Sets a Boolean flag which indicates whether the form
	' position should be set or not.
	'////////////////////////////////////////////////////////////////////////////
	Friend Property SetFormPositionRequired() As Boolean
		Get
			Return mblnSetFormPositionRequired
		End Get
		Set(ByVal Value As Boolean)
			mblnSetFormPositionRequired = Value
		End Set
	End Property

	'////////////////////////////////////////////////////////////////////////////
	' OnDeactivate - Hides the form when the focus is moved away from this form.
	'////////////////////////////////////////////////////////////////////////////
	Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
		' Hides rather than closes, so the instance can be shown again.
		MyBase.OnDeactivate(e)
		'
		Me.Hide()
	End Sub

	'////////////////////////////////////////////////////////////////////////////
	' WndProc - Overrides the window procedure for the Form.  When the form is
	' being shown, the AssistorTextBox control sets the form position if
	' required.
	'////////////////////////////////////////////////////////////////////////////
	Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
		' The base runs first so every message is handled normally. In design mode nothing
		' further happens, so the designer never calls into a text box.
		MyBase.WndProc(m)
		'
		Dim intKey As Integer
		'
		If Me.DesignMode Then Exit Sub
		'
		Try
			' For WM_SHOWWINDOW, WParam is nonzero when the window is being shown and zero
			' when it is being hidden.
			intKey = m.WParam.ToInt32()
			'
			Select Case m.Msg
				Case &H18 ' WM_SHOWWINDOW
					If intKey <> 0 Then                             ' The form is being shown.
						' Position the form if required.
						If mblnSetFormPositionRequired Then
							' AssistorTextBox must be set before the form is shown. Otherwise
							' the NullReferenceException is caught and reported.
							mtbAssistor.SetFormPosition()
						End If
					End If
				Case Else
					' Ignore this message.
			End Select
		Catch ex As Exception
			GarreFenDlg.ShowError("An error occurred in AssistorTextBoxForm.WndProc.", ex)
		End Try
	End Sub
End Class

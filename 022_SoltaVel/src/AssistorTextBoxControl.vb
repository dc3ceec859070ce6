Imports Draderex.Utils

''' <summary>
''' Panel hidden from the toolbox. The user drags it by its caption label, and it hides itself
''' when the close button is clicked.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> Public Class AssistorTextBoxControl
	Inherits System.Windows.Forms.UserControl

	'////////////////////////////////////////////////////////////////////////////
	' Member variables.
	'////////////////////////////////////////////////////////////////////////////

	Protected mtbAssistor As AssistorTextBox						' A reference to an instance of the AssistorTextBox.

	'-- Member variables used in implementing MouseDown/Move/Up events. --
	'////////////////////////////////////////////////////////////////////////////
	Private mDiffX As Integer ' Difference between the X position...
	''' <summary>
	''' mDiffX and mDiffY hold where the press landed inside the caption label. The label moves
	''' with the control, so later e.X and e.Y stay relative to the same origin.
	''' </summary>
	Private mDiffY As Integer ' Difference between the Y position...
	''' <summary>
	''' Only a left-button press sets this, and only a left-button release clears it.
	''' </summary>
	Private mMouseDown As Boolean ' Boolean flag that indicates that the mouse is down...
	'...when we get a mouse move event.
	Private mCloseButton As Button

	'////////////////////////////////////////////////////////////////////////////////////////////////
	Private mCaption As String

    Public Sub New()
        MyBase.New()
        '
        ' This call is required by the Windows.Forms Form Designer.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Get/Set the Assistor text box associated with this form
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
	<System.ComponentModel.Browsable(False)> _
	<System.ComponentModel.Description("Gets/Sets the Assistor text box associated with the form.")> Public Property AssistorTextBox() As AssistorTextBox
		Get
			Return mtbAssistor
		End Get
		Set(ByVal Value As AssistorTextBox)
			mtbAssistor = Value
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> _
	Public ReadOnly Property draderexCloseButton() As System.Windows.Forms.Button
		Get
			Return cmdCloseBtn
		End Get
	End Property

	<System.ComponentModel.Browsable(True)> _
	Protected Property draderexCaption() As String
		Get
			Return Me.lblCaption.Text
		End Get
		Set(ByVal Value As String)
			Me.lblCaption.Text = Value
		End Set
	End Property

	'////////////////////////////////////////////////////////////////////////////
	' OnResize - Sizes the caption label to the width left beside the close button.
	'////////////////////////////////////////////////////////////////////////////
	Protected Overrides Sub OnResize(ByVal e As EventArgs)
		MyBase.OnResize(e)

		Try
			' The label fills the width beside the close button. With the designer sizes, 384
			' - 22 = 362, the button's X position.
			Me.lblCaption.Width = Me.Width - cmdCloseBtn.Width
		Catch ex As Exception
			GarreFenDlg.ShowError("An exception occurred in draderexModalControl.OnResize.", ex)
		End Try

	End Sub

	'////////////////////////////////////////////////////////////////////////////
	' lblCaption_MouseMove - Moves the control while the caption is dragged.
	'////////////////////////////////////////////////////////////////////////////
	Private Sub lblCaption_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseMove
		Try
			' Evaluate whether the mouse button is down.
			If mMouseDown Then
				' The mouse is being clicked and dragged across the screen...
				'... therefore, the dialog must be moved with the mous movement.
				Me.Left += e.X - mDiffX
				' Moves by the offset from the press point. Pressed at X=10, a move event at
				' X=14 gives Left += 4. The control then shifts under the cursor, so the next
				' e.X falls back near 10.
				Me.Top += e.Y - mDiffY

			End If
		Catch ex As Exception
			GarreFenDlg.ShowError("An exception occurred in draderexModalControl.lblCaption.MouseMove.", ex)
		End Try
	End Sub

	'////////////////////////////////////////////////////////////////////////////
	' lblCaption_MouseDown - Starts dragging the control with the left button.
	'////////////////////////////////////////////////////////////////////////////
	Private Sub lblCaption_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseDown
		Try
			' Evaluate type of mouse button which was pressed.
			If e.Button = MouseButtons.Left Then
				' The left mouse button was pressed therefore this is a dialog...
				'... repositioning click.
				mMouseDown = True           ' Set mouse down flag.
				mDiffX = e.X                ' Initialize mouse down X position.
				mDiffY = e.Y                ' Initialize mouse down Y position.
			End If
		Catch ex As Exception
			GarreFenDlg.ShowError("An exception occurred in draderexModalControl.lblCaption.MouseDown.", ex)
		End Try
	End Sub

	'////////////////////////////////////////////////////////////////////////////
	' lblCaption_MouseUp - Ends dragging and re-centers the control if it was
	' dragged off the visible region.
	'////////////////////////////////////////////////////////////////////////////
	Private Sub lblCaption_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseUp
		Dim intOffScreenRegion As Integer

		' Only the first failing test re-centres. Each side keeps a 25 pixel margin, but the
		' top edge is re-centred as soon as it reaches 0. Width 384 at Left -360 gives a right
		' edge of 24, which is at most 25, so the panel is centred.
		Try
			' Evaluate which mouse button was pressed.
			If e.Button = MouseButtons.Left Then
				' The left mouse was pressed therefore this is a dialog...
				'... repositioning click.
				mMouseDown = False				' Set mouse down flag.

				intOffScreenRegion = 50

				' Test for dialog which drags left of screen's visible region.
				If (Me.Left + Me.Width) <= 25 Then
					CenterPanel()
					' Test for dialog which drags right of screen's visible region.
				ElseIf Me.Left >= Me.Parent.ClientSize.Width - 25 Then
					' Center the dialog.
					CenterPanel()
					' Test for dialog which drags above top of screen's visible region.
				ElseIf Me.Top <= 0 Then
					' Center the dialog.
					CenterPanel()
					' Test for dialog which drags below bottom of screen's visible region.
				ElseIf Me.Top >= Me.Parent.ClientSize.Height - 25 Then
					' Center the dialog.
					CenterPanel()
				End If
			End If
		Catch ex As Exception
			GarreFenDlg.ShowError("An exception occurred in draderexModalControl.lblCaption.MouseUp.", ex)
		End Try
	End Sub

	'////////////////////////////////////////////////////////////////////////////
	' CenterPanel - Centers the panel on the Parent control.
	'////////////////////////////////////////////////////////////////////////////
	Friend Sub CenterPanel()
		Try
			' Uses integer division. A parent of 800x600 and a control of 384x304 gives Left
			' 400 - 192 = 208 and Top 300 - 152 = 148. The result is negative when the control
			' is larger than the parent. With no Parent, the NullReferenceException is caught
			' and reported.
			Me.Left = (Me.Parent.ClientSize.Width \ 2) - (Me.Width \ 2)
			Me.Top = (Me.Parent.ClientSize.Height \ 2) - (Me.Height \ 2)
		Catch ex As Exception
			GarreFenDlg.ShowError("An exception occurred in draderexModalControl.CenterPanel.", ex)
		End Try
	End Sub

	'////////////////////////////////////////////////////////////////////////////
	' OnCloseBtn_Click - Hides the control when the close button is clicked.
	' Derived classes can override this method.
	'////////////////////////////////////////////////////////////////////////////
	Protected Overridable Sub OnCloseBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCloseBtn.Click
		' Hide keeps the control and its state, so it can be shown again.
		Me.Hide()

	End Sub


	Private Sub lblCaption_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblCaption.MouseLeave
		Me.Cursor = Cursors.Default
	End Sub

	''' <summary>
	''' The hand cursor shows only over the caption, the one area that starts a drag.
	''' </summary>
	Private Sub lblCaption_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblCaption.MouseEnter
		Me.Cursor = Cursors.Hand
	End Sub

	Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
		' Show Help
		Me.Cursor = Cursors.Help
	End Sub

	Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
		MyBase.WndProc(m)
	End Sub

	Private Sub AssistorTextBoxControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		' Keeps Tab navigation from landing on the close button, which stays clickable with
		' the mouse.
		cmdCloseBtn.TabStop = False
		cmdCloseBtn.Enabled = True
	End Sub

End Class

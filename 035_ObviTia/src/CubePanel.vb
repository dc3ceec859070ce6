Partial Public Class CubePanel

	Private mCubeControl As DRADEREXCubeControl
	Private mblnShowingFullScreen As Boolean = False
	Private mblnGotFocus As Boolean = False

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Public Property DRADEREXCubeControl() As DRADEREXCubeControl
		Get
			Return mCubeControl
		End Get
		Set(ByVal NewValue As DRADEREXCubeControl)
			mCubeControl = NewValue
		End Set
	End Property

	Friend WriteOnly Property ShowingFullScreen() As Boolean
		Set(ByVal NewValue As Boolean)
			mblnShowingFullScreen = NewValue
		End Set
	End Property

	Public Overrides Function PreProcessMessage(ByRef msg As Message) As Boolean
		Dim WParam As Integer
		Dim blnIgnoreKeyStroke As Boolean = False

		' Only key-down messages are examined; anything else goes to the base handling.
		If msg.Msg <> &H100 Then Return MyBase.PreProcessMessage(msg)

		WParam = msg.WParam.ToInt32

		Select Case WParam
			' Ctrl+L closes the full-screen view only while ShowingFullScreen is set.
			Case System.Windows.Forms.Keys.L
				'CTRL_L (close the maximized pivottable view of the cube control)
				If (Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control And mblnShowingFullScreen Then
					'self close 
					Me.mCubeControl.FullScreenFormObject.Close()
					blnIgnoreKeyStroke = True
				End If
		End Select

		' Returning True swallows the keystroke so the L does not reach the base handling.
		If blnIgnoreKeyStroke Then
			Return True
		End If

		Return MyBase.PreProcessMessage(msg)
	End Function

	Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)

		' Are we drop in a copy-file format? 
		If drgevent.Data.GetDataPresent(DataFormats.FileDrop) Then

			' Yes, we are allowing copy 
			drgevent.Effect = DragDropEffects.Copy

		Else

			' No, disallow drop 
			drgevent.Effect = DragDropEffects.None

		End If

	End Sub

	Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)

		' Capture the filename array, the Data member of the 
		' DragEventArgs is an object, we know it is an 
		' Array, so we can cast it. 
		Dim objData As Object
		Dim stringArray As Array
		Dim strFullPath As String

		objData = drgevent.Data.GetData(DataFormats.FileDrop)

		If TypeOf objData Is Array Then
			stringArray = CType(objData, Array)

			'We just grab the first filename.			
			strFullPath = CType(stringArray.GetValue(0), String)
			' Only the first dropped file is passed on; DRADEREXCubeControl must be set before a
			' drop.
			mCubeControl.OnCubePanelDragDrop(strFullPath)

		End If

	End Sub

	Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
		mblnGotFocus = True
	End Sub

	Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
		mblnGotFocus = False
	End Sub

	Protected Overrides Sub OnResize(ByVal eventargs As System.EventArgs)
		MyBase.OnResize(eventargs)

		' Requires at least one child control; the first child is stretched to fill the client
		' area on every resize.
		Dim ctrl As Control = Controls(0)

		ctrl.Top = 0
		ctrl.Left = 0
		ctrl.Width = Me.ClientSize.Width
		ctrl.Height = Me.ClientSize.Height

		ctrl = Nothing
	End Sub

End Class

Option Strict On
Option Explicit On
Option Compare Binary
Imports System.Drawing.Printing
Imports Draderex.Utils

''' <summary>
''' Represents a scalable paper size for the Report Viewer.
''' </summary>
Friend NotInheritable Class ScalablePaperSize
	Implements ICloneable

	''' <summary>
	''' PaperSize width and height are in hundredths of an inch.
	''' </summary>
	Private mPaperSize As PaperSize								'The standard paperSize object from the .NET Framework
	Private mblnLandscape As Boolean							'Landscape if true
	Private mActualSizeInPixels As New Size						'Size of the paper in pixels
	Private mScaledSizeInPixels As Size							'Scaled size of the paper in pixels
	''' <summary>
	''' A value of 1 shows the page at actual size and 0.5 at half size.
	''' </summary>
	Private msngScalePercentage As Single = 1					'Scale percentage (1 = actual size, less < 1, greater > 1)
	''' <summary>
	''' While this is True, the setters only store values. ComputeSizes must be called afterwards,
	''' because clearing the flag does not recompute anything.
	''' </summary>
	Private mblnDisableSizeComputation As Boolean = False		'Set to True to defer calling of ComputeActualSize and ComputeScaledSize until the property is set to false
	Private mViewer As Viewer

	''' <summary>
	''' Initializes a new instance of the <see cref="ScalablePaperSize"/> class.
	''' </summary>
	''' <param name="ps">Windows PaperSize object.</param>
	''' <param name="blnLandscape">Indicates whether or not the paper is displayed in landscape mode.</param>
	Public Sub New(ByVal ps As PaperSize, ByVal blnLandscape As Boolean, ByVal Viewer As Viewer)
		' mViewer and mPaperSize are assigned before Landscape because the Landscape setter
		' computes sizes, which reads both of them.
		mViewer = Viewer
		mPaperSize = ps
		Landscape = blnLandscape
	End Sub

	''' <summary>
	''' Private variant of the default constructor.
	''' </summary>
	''' <remarks>(Used in Clone)</remarks>
	Private Sub New()
		mPaperSize = Nothing
	End Sub

	''' <summary>
	''' Gets or sets the PaperSize object.
	''' </summary>
	''' <value>PaperSize value.</value>
	Public Property PaperSize() As PaperSize
		Get
			Return mPaperSize
		End Get
		Set(ByVal Value As PaperSize)
			mPaperSize = Value
			If Not mblnDisableSizeComputation Then
				ComputeActualSize()
				ComputeScaledSize()
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets a Boolean value which determines whether the size is landscape or portrait.
	''' </summary>
	''' <value><c>True</c> if landscape, <c>False</c> if portrait.</value>
	Public Property Landscape() As Boolean
		Get
			Return mblnLandscape
		End Get
		Set(ByVal Value As Boolean)
			mblnLandscape = Value
			If Not mblnDisableSizeComputation Then
				ComputeActualSize()
				ComputeScaledSize()
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets a Boolean value which determines whether the calls to the ComputeActualSize 
	''' and ComputeScaledSize methods are deferred. This is utilized when initializing entire objects.
	''' </summary>
	''' <value><c>True</c> to disable, <c>False</c> to enable.</value>
	Public Property DisableSizeComputation() As Boolean
		Get
			Return mblnDisableSizeComputation
		End Get
		Set(ByVal Value As Boolean)
			mblnDisableSizeComputation = Value
		End Set
	End Property

	''' <summary>
	''' Determines the width (dependent upon whether it is set for landscape or portrait).
	''' </summary>
	''' <value>The width.</value>
	Public ReadOnly Property Width() As Integer
		Get
			' Landscape swaps the paper's axes. The values stay in hundredths of an inch.
			If mblnLandscape Then
				Return mPaperSize.Height
			Else
				Return mPaperSize.Width
			End If
		End Get
	End Property

	''' <summary>
	''' Determines the height (dependent upon whether it is set for landscape or portrait).
	''' </summary>
	''' <value>The height.</value>
	Public ReadOnly Property Height() As Integer
		Get
			If mblnLandscape Then
				Return mPaperSize.Width
			Else
				Return mPaperSize.Height
			End If
		End Get
	End Property

	''' <summary>
	''' Scales the margins.
	''' </summary>
	''' <param name="m">Margins to scale.</param>
	''' <remarks>This needs to be done with the ActualSizeInPixels.</remarks>
	Public Sub ScaleMargins(ByRef m As Printing.Margins)
		' m is overwritten in place, so pass unscaled margins; a second call would scale them
		' again. Margins are in hundredths of an inch, and each one becomes screen pixels per
		' physical inch, times inches, times the scale. For example, 1920 px over 16 in with a
		' margin of 100 at scale 1 gives 120 px. Left and right always use the horizontal extent,
		' matching the page width, in either orientation.
		Dim scr As Screen = Screen.FromControl(mViewer)
		With m
			.Left = CInt(scr.Bounds.Width * (m.Left / 100) / Viewer.ScreenInformation.HorizontalSizeInInches * msngScalePercentage)
			.Top = CInt(scr.Bounds.Height * (m.Top / 100) / Viewer.ScreenInformation.VerticalSizeInInches * msngScalePercentage)
			.Right = CInt(scr.Bounds.Width * (m.Right / 100) / Viewer.ScreenInformation.HorizontalSizeInInches * msngScalePercentage)
			.Bottom = CInt(scr.Bounds.Height * (m.Bottom / 100) / Viewer.ScreenInformation.VerticalSizeInInches * msngScalePercentage)
		End With
	End Sub

	''' <summary>
	''' Scales the page to fit within the window.
	''' </summary>
	''' <param name="sizeWindow">Size of the viewer window.</param>
	Public Sub ScaleFitInWindow(ByVal sizeWindow As Size)
		Dim intWindowWidth As Integer
		Dim intWindowHeight As Integer

		intWindowWidth = sizeWindow.Width
		intWindowHeight = sizeWindow.Height

		' The page is fitted along its longer side first. If the other side still overflows, it is
		' refitted along that side so both fit. For example, an 986x1195 page in an 800x600 window
		' scales to a height of 600, giving a width of 495, which fits.
		If mActualSizeInPixels.Width >= mActualSizeInPixels.Height Then
			ScaleToWidth(intWindowWidth)
			If mScaledSizeInPixels.Height > intWindowHeight Then ScaleToHeight(intWindowHeight)
		Else
			ScaleToHeight(intWindowHeight)
			If mScaledSizeInPixels.Width > intWindowWidth Then ScaleToWidth(intWindowWidth)
		End If

		' The percentage is recomputed from the rounded sizes so that a later ComputeScaledSize
		' reproduces them.
		ComputeScaledPercentage()
	End Sub

	''' <summary>
	''' Scales the page to fit the window width.
	''' </summary>
	''' <param name="sizeWindow">Size of the viewer window</param>
	Public Sub ScaleFitWidth(ByVal sizeWindow As Size)
		' Only the width is fitted, so the height may exceed the window.
		ScaleToWidth(sizeWindow.Width)
		ComputeScaledPercentage()
	End Sub

	''' <summary>
	''' Returns the size in pixels (Actual Size)
	''' </summary>
	Public ReadOnly Property ActualSizeInPixels() As Size
		Get
			Return mActualSizeInPixels
		End Get
	End Property

	''' <summary>
	''' Gets the scaled size of the paper in pixels.
	''' </summary>
	Public ReadOnly Property ScaledSizeInPixels() As Size
		Get
			Return mScaledSizeInPixels
		End Get
	End Property

	''' <summary>
	''' Gets or sets the scaled percentage used to display the page.
	''' </summary>
	Public Property ScalePercentage() As Single
		Get
			Return msngScalePercentage
		End Get
		Set(ByVal Value As Single)
			msngScalePercentage = Value
			If Not mblnDisableSizeComputation Then
				' Only the scaled size changes here; the actual size depends on the paper and the
				' screen alone.
				ComputeScaledSize()
			End If
		End Set
	End Property

	''' <summary>
	''' Computes the actual and scaled size.
	''' </summary>
	Public Sub ComputeSizes()
		ComputeActualSize()
		ComputeScaledSize()
	End Sub

	''' <summary>
	''' Screen bounds feed the actual size, so a display change needs a full recompute.
	''' </summary>
	Public Sub OnDisplayChange()
		ComputeSizes()
	End Sub
	''' <summary>
	''' Scales the page to fit an individual width.
	''' </summary>
	''' <param name="intWidth">The width.</param>
	Private Sub ScaleToWidth(ByVal intWidth As Integer)
		Try
			' A zero actual width leaves the scaled size unchanged instead of dividing by zero.
			If mActualSizeInPixels.Width > 0 Then
				mScaledSizeInPixels.Width = intWidth
				mScaledSizeInPixels.Height = CInt(((mScaledSizeInPixels.Width / mActualSizeInPixels.Width) * mActualSizeInPixels.Height))
			End If
		Catch ex As Exception
			Throw New Exception("ScalablePaperSize.ScaleToWidth - mScaledSizeInPixels.Width: " & mScaledSizeInPixels.Width & ", mActualSizeInPixels.Width: " & _
			   mActualSizeInPixels.Width & ", mActualSizeInPixels.Height: " & mActualSizeInPixels.Height, ex)
		End Try
	End Sub

	''' <summary>
	''' Scales the page to fit an individual height.
	''' </summary>
	''' <param name="intHeight">The height.</param>
	Private Sub ScaleToHeight(ByVal intHeight As Integer)
		Try
			If mActualSizeInPixels.Height > 0 Then
				mScaledSizeInPixels.Height = intHeight
				mScaledSizeInPixels.Width = CInt(((mScaledSizeInPixels.Height / mActualSizeInPixels.Height) * mActualSizeInPixels.Width))
			End If
		Catch ex As Exception
			Throw New Exception("ScalablePaperSize.ScaleToHeight - mScaledSizeInPixels.Height: " & mScaledSizeInPixels.Height & ", mActualSizeInPixels.Height: " & _
			   mActualSizeInPixels.Height & ", mAcutalSizeInPixels.Width: " & mActualSizeInPixels.Width, ex)
		End Try
	End Sub

	''' <summary>
	''' Computes the actual size in pixels.
	''' </summary>
	Private Sub ComputeActualSize()
		mActualSizeInPixels.Width = 850
		mActualSizeInPixels.Height = 1100

		Dim intWidth As Integer
		Dim intHeight As Integer
		If mblnLandscape Then
			intWidth = mPaperSize.Height
			intHeight = mPaperSize.Width
		Else
			intWidth = mPaperSize.Width
			intHeight = mPaperSize.Height
		End If

		' Zero sizes are only logged. Computation continues and gives 0 px on that axis.
		If intWidth = 0 Or intHeight = 0 Then
			GarreFenDlg.LogMessage("RVCore.ComputeActualSize intWidth or intHeight = 0, mPaperSize.Width: " & mPaperSize.Width & ", mPaperSize.Height: " & mPaperSize.Height)
		End If

		Dim scr As Screen = Screen.FromControl(mViewer)
		Dim ratio As Single = CSng(scr.Bounds.Width / scr.Bounds.Height)
		Dim horizontalSizeInInches As Single
		Dim verticalSizeInInches As Single

		' The physical screen size here is chosen by aspect ratio alone.
		If ratio > 1.55 Then
			horizontalSizeInInches = 16.56F
			verticalSizeInInches = 9.9375F

		Else
			horizontalSizeInInches = 13.25F
			verticalSizeInInches = 9.9375F
		End If

		' Example: letter portrait (850 x 1100) on a 1920x1080 screen has a ratio of 1.78. That
		' gives 1920*8.5/16.56 ≈ 986 px wide and 1080*11/9.9375 ≈ 1195 px high.
		mActualSizeInPixels.Width = CInt(scr.Bounds.Width * (intWidth / 100) / horizontalSizeInInches)
		mActualSizeInPixels.Height = CInt(scr.Bounds.Height * (intHeight / 100) / verticalSizeInInches)
	End Sub

	''' <summary>
	''' Computes the scaled size in pixels.
	''' </summary>
	Private Sub ComputeScaledSize()
		mScaledSizeInPixels.Width = CInt(CSng(msngScalePercentage * mActualSizeInPixels.Width))
		mScaledSizeInPixels.Height = CInt(CSng(msngScalePercentage * mActualSizeInPixels.Height))
	End Sub

	''' <summary>
	''' Computes the scaled percentage.
	''' </summary>
	Private Sub ComputeScaledPercentage()
		' Averaging the two ratios evens out the rounding difference between width and height. For
		' example, 495/986 and 600/1195 are both about 0.502.
		Try
			' NOTE! - We are going to compute the scaled percentage as an average of the difference from the actual to the scaled.
			' This will enable us to handle the display of correct proportions given other than letter size paper.
			msngScalePercentage = CSng(((mScaledSizeInPixels.Width / mActualSizeInPixels.Width) +
			   (mScaledSizeInPixels.Height / mActualSizeInPixels.Height)) / 2)
		Catch ex As Exception
			Throw New Exception("An exception occurred in ComputeScaledPercentage. " &
			   "msngScalePercentage: " & msngScalePercentage & ", " &
			   "mScaledSizeInPixels.Width: " & mScaledSizeInPixels.Width & ", " &
			   "mAcutalSizeInPixels.Width: " & mActualSizeInPixels.Width & ", " &
			   "mAcutualSizeInPixels.Height: " & mActualSizeInPixels.Height, ex)
		End Try
	End Sub

	''' <summary>
	''' Copies this <see cref="ScalablePaperSize"/> object to another.
	''' </summary>
	''' <param name="sps">Object to copy to.</param>
	Public Sub CopyTo(ByVal sps As ScalablePaperSize)
		With sps
			' mViewer is copied before PaperSize because that setter may compute sizes using the
			' viewer's screen. The field copies that follow overwrite whatever it computed.
			.mViewer = mViewer
			.PaperSize = mPaperSize
			.mblnLandscape = mblnLandscape
			.mActualSizeInPixels = mActualSizeInPixels
			.mScaledSizeInPixels = mScaledSizeInPixels
			.msngScalePercentage = msngScalePercentage
			.mblnDisableSizeComputation = mblnDisableSizeComputation
		End With
	End Sub

	''' <summary>
	''' Creates a new Scalable Paper Size from the Current scalable paper size.
	''' </summary>
	''' <returns>New Scalable Paper Size object.</returns>
	Public Function Clone() As Object Implements ICloneable.Clone
		' The private constructor leaves the fields at their defaults, and CopyTo fills them in.
		Dim sps As New ScalablePaperSize
		CopyTo(sps)

		Return sps
	End Function

End Class

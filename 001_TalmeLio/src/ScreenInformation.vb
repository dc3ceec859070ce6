''' <summary>
''' Class for retrieving the information about the screen.  
''' </summary>
Friend NotInheritable Class ScreenInformation
	Private mdblHorizontalSizeInInches As Double
	Private mdblVerticalSizeInInches As Double

	''' <summary>
	''' Creates an instance of a screen information object
	''' </summary>
	Public Sub New()
		Dim frmForm As Form = Nothing
		Dim g As Graphics = Nothing
		Dim caps As DeviceCaps

		' On any failure both sizes stay 0. Callers that divide by them get infinite values, which
		' CInt rejects with OverflowException.
		Try
			frmForm = New Form
			' A Graphics on a throwaway form's handle gives a device context for reading the
			' display's physical size.
			g = Graphics.FromHwnd(frmForm.Handle)
			caps = New DeviceCaps(g)
			mdblHorizontalSizeInInches = caps.HorizontalSizeInInches
			mdblVerticalSizeInInches = caps.VerticalSizeInInches
		Catch ex As Exception
			' Don't do a thing!  Just skip it...
		Finally
			' g is disposed before the form whose handle it uses.
			If Not g Is Nothing Then g.Dispose()
			If Not frmForm Is Nothing Then frmForm.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Obtains the horizontal screen size.
	''' </summary>
	Public ReadOnly Property HorizontalSizeInInches() As Double
		Get
			Return mdblHorizontalSizeInInches
		End Get
	End Property

	''' <summary>
	''' Obtains the vertical screen size.
	''' </summary>
	Public ReadOnly Property VerticalSizeInInches() As Double
		Get
			Return mdblVerticalSizeInInches
		End Get
	End Property
End Class

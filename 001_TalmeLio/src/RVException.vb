''' <summary>
''' Represents an application exception for the Report Viewer.
''' </summary>
Public Class RVException
	Inherits ApplicationException

	''' <summary>
	''' Creates an instance of an RVException
	''' </summary>
	''' <param name="strMessage">The exception message</param>
	''' <param name="exceptionCode">The exception code</param>
	''' <param name="strSource">The exception source</param>
	Public Sub New(ByVal strMessage As String, ByVal exceptionCode As Integer, ByVal strSource As String)
		' Source is set explicitly, so the exception reports the caller-given source rather than
		' the default one.
		MyBase.New(strMessage)
		MyBase.Source = strSource
		' The code is stored in HResult, and ErrorCode reads it back from there.
		HResult = exceptionCode
	End Sub

	''' <summary>
	''' Creates an instance of an RVException
	''' </summary>
	''' <param name="strMessage">The exception message</param>
	''' <param name="exceptionCode">The exception code</param>
	''' <param name="strSource">The exception source</param>   
	''' <param name="exInner">An exception object to be used as the inner exception</param>
	Public Sub New(ByVal strMessage As String, ByVal exceptionCode As Integer, ByVal strSource As String, ByVal exInner As Exception)
		MyBase.New(strMessage, exInner)
		MyBase.Source = strSource
		HResult = exceptionCode
	End Sub

	''' <summary>
	''' Creates an instance of an RVException
	''' </summary>
	''' <param name="strMessage">The exception message</param>
	''' <param name="strSource">The exception source</param>
	''' <remarks>This version of the constructor does not have an associated exception code (-1 is set)</remarks>
	Public Sub New(ByVal strMessage As String, ByVal strSource As String)
		MyBase.New(strMessage)
		MyBase.Source = strSource
		' -1 marks an exception with no code, so ErrorCode returns -1 in that case.
		HResult = -1
	End Sub

	''' <summary>
	''' Creates an instance of an RVException
	''' </summary>
	''' <param name="strMessage">The exception message</param>
	''' <param name="strSource">The exception source</param>
	''' <param name="exInner">An exception object to be used as the inner exception</param>
	''' <remarks>This version of the constructor does not have an associated exception code (-1 is set)</remarks>
	Public Sub New(ByVal strMessage As String, ByVal strSource As String, ByVal exInner As Exception)
		MyBase.New(strMessage, exInner)
		MyBase.Source = strSource
		HResult = -1
	End Sub

	''' <summary>
	''' Returns the message associated with the exception.  If an inner exception exists,
	''' then the message from the inner exception will be returned.
	''' </summary>
	Public Overrides ReadOnly Property Message() As String
		Get
			' When an inner exception exists, its message replaces strMessage entirely. The text
			' given to the constructor is only visible when there is no inner exception.
			If InnerException Is Nothing Then
				Return MyBase.Message
			Else
				Return InnerException.Message
			End If
		End Get
	End Property

	''' <summary>
	''' This is the same value as HResult: the code given to the constructor, or -1 when none was
	''' given.
	''' </summary>
	Public ReadOnly Property ErrorCode() As Integer
		Get
			Return HResult
		End Get
	End Property
End Class

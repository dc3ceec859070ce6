' An ApplicationException that stores a status code in HResult, using -1 when none is given, along
' with a source string and an AllowSendToDRADEREX flag that defaults to True. When an inner
' exception is wrapped, Message reports that exception's message; otherwise it reports its own.
' ErrorCode exposes HResult.
Imports Draderex.Utils

Public Class UIHelperException
    Inherits ApplicationException

#Region "Members and Constants"

#Region "Members"
    ''' <summary>
    ''' This starts as True, and only the property setter changes it.
    ''' </summary>
    Private mblnAllowSendToDRADEREX As Boolean = True

#End Region 'Members

#End Region 'Members and Constants

#Region "Constructor"

    Public Sub New(ByVal strMessage As String, ByVal exceptionCode As Integer, ByVal strSource As String)
        MyBase.New(strMessage)

        Source = strSource
        HResult = exceptionCode

    End Sub

    Public Sub New(ByVal strMessage As String, ByVal exceptionCode As Integer, ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New(strMessage, exInner)

        Source = strSource
        HResult = exceptionCode

    End Sub

    ''' <summary>
    ''' The overloads that take no code set HResult to -1, and ErrorCode then returns that value.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal strSource As String)
        MyBase.New(strMessage)

        Source = strSource
        HResult = -1

    End Sub

    Public Sub New(ByVal strMessage As String, ByVal strSource As String, ByVal exInner As Exception)
        MyBase.New(strMessage, exInner)

        Source = strSource
        HResult = -1

    End Sub

#End Region 'Constructor

#Region "Properties"

    Public Property AllowSendToDRADEREX() As Boolean
        Get
            Return mblnAllowSendToDRADEREX
        End Get
        Set(ByVal value As Boolean)
            mblnAllowSendToDRADEREX = value
        End Set
    End Property

    Public Overrides ReadOnly Property Message() As String
        Get
            Try
                ' When there is an inner exception, its message replaces this exception's own
                ' text, so the strMessage passed to the constructor is not shown through Message.
                If Me.InnerException Is Nothing Then
                    Return MyBase.Message
                Else
                    Return Me.InnerException.Message
                End If
            Catch oException As Exception
                GarreFenDlg.ShowError("An error has occurred in UIHelperException.Message.", oException)
            Finally
            End Try
            ' This line is reached only when reading the message throws: the error is shown and an
            ' empty string is returned.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return HResult
        End Get
    End Property

    '	Description:	Wrapper for HResult.
    '	Inputs:         None
    '	Return:         Integer - the status code passed into the constructor
    '	Notes:          None

#End Region 'Properties 

End Class

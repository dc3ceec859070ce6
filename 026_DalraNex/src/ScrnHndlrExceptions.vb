''' <summary>
''' Groups the screen handler's exception types as nested classes that derive from
''' ApplicationException and override Message to return fixed text. Most of them take an optional
''' detail string in a second constructor and append it on a new line after the fixed sentence.
''' UnableToLoadForm instead places a form name inside its sentence, and MissingFunKeyParams and
''' PostMessageFailed take no detail at all. Every constructor calls the base constructor with no
''' arguments, so the text a catcher reads comes only from these Message overrides, and no inner
''' exception is attached. The outer class holds no state and only scopes the nested types.
''' </summary>
Public Class ScrnHndlrExceptions
    Public Class UnableToLoadForm
        Inherits ApplicationException


        ''' <summary>
        ''' Stays Nothing when the parameterless constructor is used, and Message checks it to
        ''' choose between the generic sentence and the named one.
        ''' </summary>
        Private formName As String

        Public Sub New(ByVal frmName As String)
            ' The base gets no message, so the Message override below is the only source of text
            ' for this exception.
            MyBase.New()
            Me.formName = frmName
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                ' With frmName "Orders", Message returns Unable to load the requested form
                ' 'Orders'. An empty string is not Nothing, so it produces empty quotes rather
                ' than the generic sentence.
                If Me.formName Is Nothing Then
                    Return "Unable to load the requested form."
                Else
                    Return "Unable to load the requested form '" + formName + "'."
                End If
            End Get
        End Property
    End Class

    Public Class UnableToLoadScreen
        Inherits ApplicationException

        ''' <summary>
        ''' This is an optional detail. Nothing means Message returns only the fixed sentence, and
        ''' the parameterless constructor leaves it that way.
        ''' </summary>
        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "Unable to load the requested screen."
                Else
                    ' The detail goes on its own line through vbCrLf. For example, New
                    ' UnableToLoadScreen("x") gives the fixed sentence, a line break, then x. An
                    ' empty string still adds the trailing line break, because only Nothing
                    ' selects the short form.
                    Return "Unable to load the requested screen." + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class


    Public Class FormNotFound
        Inherits ApplicationException


        ''' <summary>
        ''' Holds caller context for the failed lookup and follows the same Nothing rule as the
        ''' other detail fields.
        ''' </summary>
        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "Form not found in internal screens table."
                Else
                    Return "Form not found in internal screens table." + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class

    Public Class UnrecognizedFunctionKeyFlag
        Inherits ApplicationException

        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "There was an unrecognized function key flag."
                Else
                    Return "There was an unrecognized function key flag." + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Has only a parameterless constructor, so its Message is always the one fixed sentence and
    ''' callers cannot add context.
    ''' </summary>
    Public Class MissingFunKeyParams
        Inherits ApplicationException

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                Return "Function Key parameters are missing in Funkeys."
            End Get
        End Property
    End Class

    Public Class CurrentAmsFormIsNothing
        Inherits ApplicationException


        ''' <summary>
        ''' Follows the same detail pattern: without a msg the text says only that the current form
        ''' is unset.
        ''' </summary>
        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "Current AMS Form is not set!"
                Else
                    Return "Current AMS Form is not set!" + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class

    Public Class FunctionKeyCouldNotBeFound
        Inherits ApplicationException

        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        ''' <summary>
        ''' The fixed sentence stays first, so code or logs that match on it still match when a
        ''' detail line follows.
        ''' </summary>
        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "The Function Key could not be found!"
                Else
                    Return "The Function Key could not be found!" + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class

    Public Class ControlNotFound
        Inherits ApplicationException

        ''' <summary>
        ''' ControlNotFound, ActiveControlNotFound and PanelNotFound share this layout and differ
        ''' only in their fixed sentence, so the exception type tells the cases apart.
        ''' </summary>
        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "A control could not be found!"
                Else
                    Return "A control could not be found!" + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class

    Public Class ActiveControlNotFound
        Inherits ApplicationException

        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "The Active control could not be found!"
                Else
                    Return "The Active control could not be found!" + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class


    Public Class PanelNotFound
        Inherits ApplicationException

        ''' <summary>
        ''' The detail string is the only place to record which panel was missing, because the fixed
        ''' sentence names none.
        ''' </summary>
        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "The Panel control could not be found!"
                Else
                    Return "The Panel control could not be found!" + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Like MissingFunKeyParams, it accepts no detail, so its message is constant whatever the
    ''' failure.
    ''' </summary>
    Public Class PostMessageFailed
        Inherits ApplicationException

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                Return "There was a problem Posting the Message!"
            End Get
        End Property
    End Class

    Public Class FunctionKeysNotInitialized
        Inherits ApplicationException

        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        ''' <summary>
        ''' Reports that the function keys were used before setup; a detail passed to the second
        ''' constructor appears on the following line.
        ''' </summary>
        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    Return "The Function Keys have not been initialized!"
                Else
                    Return "The Function Keys have not been initialized!" + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class

    Public Class MissingScreenBuffer
        Inherits ApplicationException

        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    ' One sentence covers both an empty and an absent buffer, so only a detail
                    ' string can show which case happened.
                    Return "The ScreenBuffer is Empty or Missing!"
                Else
                    Return "The ScreenBuffer is Empty or Missing!" + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class

    Public Class ModuleFailedToLoad
        Inherits ApplicationException

        Dim mMsg As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal msg As String)
            MyBase.New()
            mMsg = msg
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                If Me.mMsg Is Nothing Then
                    ' The fixed text already ends with the instruction to call support, so any
                    ' detail appears after that instruction, on the next line.
                    Return "The Module you were attempting to load could not be loaded! Call Tech Support!"
                Else
                    Return "The Module you were attempting to load could not be loaded! Call Tech Support!" + vbCrLf + mMsg
                End If
            End Get
        End Property
    End Class
End Class

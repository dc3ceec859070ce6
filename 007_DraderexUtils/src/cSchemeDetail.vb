' Holds one colour scheme as plain properties: two integer IDs plus a set of Color values for
' forms, panels, keyable and non-keyable fields, errors, messages, function keys, headings, lines
' and grids. The class is MustInherit, so callers can only create a derived type. The setters do
' no checks or conversions, and nothing in the class links one colour to another. Each value is
' read back exactly as it was stored.
Imports System.Drawing

<CLSCompliant(True)>
Public MustInherit Class cSchemeDetail

    ''' <summary>
    ''' An identifier for this detail record, kept apart from SchemeID.
    ''' </summary>
    Private mSchemeDetailID As Integer
    ''' <summary>
    ''' The scheme this detail belongs to. This class does not check that the two IDs agree with
    ''' anything.
    ''' </summary>
    Private mSchemeID As Integer
    ''' <summary>
    ''' Color is a structure, so each colour field starts as Color.Empty until its property is set.
    ''' Callers that apply the scheme should expect Empty for any colour that was never loaded.
    ''' </summary>
    Private mColorBgForm As Color
    Private mColorBgPanel As Color
    Private mColorBgKeyable As Color
    Private mColorFgKeyable As Color
    Private mColorFgNonKeyable As Color
    Private mColorBgError As Color
    Private mColorFgError As Color
    Private mColorBgMessage As Color
    Private mColorFgMessage As Color
    Private mColorBgFKeys As Color
    Private mColorFgFKeys As Color
    Private mColorFGFieldHeadings As Color
    Private mColorFGUnderLine As Color
    Private mColorFGLines As Color
    Private mColorBGGrid As Color
    Private mColorFGGridLines As Color
    Private mColorBGGridFixed As Color
    Private mColorFGGridFixed As Color

    ''' <summary>
    ''' Assigning to the property name inside the getter returns the field, the same as the Return
    ''' form used further down.
    ''' </summary>
    Property SchemeDetailID() As Integer
        Get
            SchemeDetailID = mSchemeDetailID
        End Get
        Set(ByVal Value As Integer)
            mSchemeDetailID = Value
        End Set
    End Property

    Property SchemeID() As Integer
        Get
            SchemeID = mSchemeID
        End Get
        Set(ByVal Value As Integer)
            mSchemeID = Value
        End Set
    End Property

    ''' <summary>
    ''' The colour properties have no validation, so any Color can be stored, including Empty or a
    ''' semi-transparent one.
    ''' </summary>
    Property ColorBgForm() As Color
        Get
            ColorBgForm = mColorBgForm
        End Get
        Set(ByVal value As Color)
            mColorBgForm = value
        End Set
    End Property

    Property ColorBgPanel() As Color
        Get
            ColorBgPanel = mColorBgPanel
        End Get
        Set(ByVal value As Color)
            mColorBgPanel = value
        End Set
    End Property

    ''' <summary>
    ''' The keyable and non-keyable values are stored separately, so setting one has no effect on
    ''' the other.
    ''' </summary>
    Property ColorBgKeyable() As Color
        Get
            ColorBgKeyable = mColorBgKeyable
        End Get
        Set(ByVal value As Color)
            mColorBgKeyable = value
        End Set
    End Property

    Property ColorFgKeyable() As Color
        Get
            ColorFgKeyable = mColorFgKeyable
        End Get
        Set(ByVal value As Color)
            mColorFgKeyable = value
        End Set
    End Property

    Property ColorFgNonKeyable() As Color
        Get
            ColorFgNonKeyable = mColorFgNonKeyable
        End Get
        Set(ByVal value As Color)
            mColorFgNonKeyable = value
        End Set
    End Property

    ''' <summary>
    ''' The error and message background and foreground colours are four independent values that are
    ''' not checked against each other.
    ''' </summary>
    Property ColorBgError() As Color
        Get
            ColorBgError = mColorBgError
        End Get
        Set(ByVal value As Color)
            mColorBgError = value
        End Set
    End Property

    Property ColorFgError() As Color
        Get
            ColorFgError = mColorFgError
        End Get
        Set(ByVal value As Color)
            mColorFgError = value
        End Set
    End Property

    Property ColorBgMessage() As Color
        Get
            ColorBgMessage = mColorBgMessage
        End Get
        Set(ByVal value As Color)
            mColorBgMessage = value
        End Set
    End Property

    Property ColorFgMessage() As Color
        Get
            ColorFgMessage = mColorFgMessage
        End Get
        Set(ByVal value As Color)
            mColorFgMessage = value
        End Set
    End Property

    ''' <summary>
    ''' The background and foreground colours for FKeys are a separate pair from the error and
    ''' message colours.
    ''' </summary>
    Property ColorBgFKeys() As Color
        Get
            ColorBgFKeys = mColorBgFKeys
        End Get
        Set(ByVal value As Color)
            mColorBgFKeys = value
        End Set
    End Property

    Property ColorFgFKeys() As Color
        Get
            ColorFgFKeys = mColorFgFKeys
        End Get
        Set(ByVal value As Color)
            mColorFgFKeys = value
        End Set
    End Property

    ''' <summary>
    ''' These getters use Return instead of assigning to the property name, but they behave the same
    ''' as the earlier ones.
    ''' </summary>
    Property ColorFGFieldHeadings() As Color
        Get
            Return mColorFGFieldHeadings
        End Get
        Set(ByVal value As Color)
            mColorFGFieldHeadings = value
        End Set
    End Property

    Property ColorFGUnderLine() As Color
        Get
            Return mColorFGUnderLine
        End Get
        Set(ByVal value As Color)
            mColorFGUnderLine = value
        End Set
    End Property

    Property ColorFGLines() As Color
        Get
            Return mColorFGLines
        End Get
        Set(ByVal value As Color)
            mColorFGLines = value
        End Set
    End Property

    ''' <summary>
    ''' The grid has its own background colour, separate from ColorBgForm and ColorBgPanel.
    ''' </summary>
    Property ColorBGGrid() As Color
        Get
            Return mColorBGGrid
        End Get
        Set(ByVal value As Color)
            mColorBGGrid = value
        End Set
    End Property

    Property ColorFGGridLines() As Color
        Get
            Return mColorFGGridLines
        End Get
        Set(ByVal value As Color)
            mColorFGGridLines = value
        End Set
    End Property

    ''' <summary>
    ''' This property is spelled ColorBGGRidFixed, but it reads and writes mColorBGGridFixed.
    ''' Callers must use the property name exactly as declared.
    ''' </summary>
    Property ColorBGGRidFixed() As Color
        Get
            Return mColorBGGridFixed
        End Get
        Set(ByVal value As Color)
            mColorBGGridFixed = value
        End Set
    End Property

    Property ColorFGGridFixed() As Color
        Get
            Return mColorFGGridFixed
        End Get
        Set(ByVal value As Color)
            mColorFGGridFixed = value
        End Set
    End Property

End Class

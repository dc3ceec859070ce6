''' <summary>
''' Stores one colour scheme's settings as plain data: two integer IDs and a set of Color values,
''' each behind a property whose getter and setter only read or write its private field. MustInherit
''' means it cannot be created directly, so instances come from a derived class. No setter validates
''' input or raises a change notification, so a new value is seen only by later reads.
''' CLSCompliant(True) holds because every public member is typed Integer or Color.
''' </summary>
<CLSCompliant(True)> _
Public MustInherit Class cSchemeDetail

#Region " Declarations "

    ' Properties
    Private mSchemeDetailID As Integer
    ''' <summary>
    ''' Together with mSchemeDetailID this ties the detail to its scheme, but neither ID is checked,
    ''' so zero, negative or repeated values are stored exactly as given.
    ''' </summary>
    Private mSchemeID As Integer
    ''' <summary>
    ''' Every colour field starts at the Color type's default value and keeps it until its setter is
    ''' called; nothing in this class fills them in.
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
    ''' <summary>
    ''' Grid colours are held separately from the form and panel colours above, so changing one
    ''' never updates another.
    ''' </summary>
    Private mColorBGGrid As Color
    Private mColorFGGridLines As Color
    Private mColorBGGridFixed As Color
    Private mColorFGGridFixed As Color
#End Region

#Region " Properties "

    ''' <summary>
    ''' Both ID properties are pass-through accessors; the class keeps no relation between
    ''' SchemeDetailID and SchemeID.
    ''' </summary>
    Public Property SchemeDetailID() As Integer
        Get
            Return mSchemeDetailID
        End Get
        Set(ByVal Value As Integer)
            mSchemeDetailID = Value
        End Set
    End Property
    Public Property SchemeID() As Integer
        Get
            Return mSchemeID
        End Get
        Set(ByVal Value As Integer)
            mSchemeID = Value
        End Set
    End Property
    ''' <summary>
    ''' Color is a structure, so the getter returns the stored value rather than a shared object,
    ''' and the scheme can change only through the setter.
    ''' </summary>
    Public Property ColorBgForm() As Color
        Get
            Return mColorBgForm
        End Get
        Set(ByVal Value As Color)
            mColorBgForm = Value
        End Set
    End Property
    Public Property ColorBgPanel() As Color
        Get
            Return mColorBgPanel
        End Get
        Set(ByVal Value As Color)
            mColorBgPanel = Value
        End Set
    End Property
    Public Property ColorBgKeyable() As Color
        Get
            Return mColorBgKeyable
        End Get
        Set(ByVal Value As Color)
            mColorBgKeyable = Value
        End Set
    End Property
    Public Property ColorFgKeyable() As Color
        Get
            Return mColorFgKeyable
        End Get
        Set(ByVal Value As Color)
            mColorFgKeyable = Value
        End Set
    End Property
    Public Property ColorFgNonKeyable() As Color
        Get
            Return mColorFgNonKeyable
        End Get
        Set(ByVal Value As Color)
            mColorFgNonKeyable = Value
        End Set
    End Property
    Public Property ColorBgError() As Color
        Get
            Return mColorBgError
        End Get
        Set(ByVal Value As Color)
            mColorBgError = Value
        End Set
    End Property
    Public Property ColorFgError() As Color
        Get
            Return mColorFgError
        End Get
        Set(ByVal Value As Color)
            mColorFgError = Value
        End Set
    End Property
    Public Property ColorBgMessage() As Color
        Get
            Return mColorBgMessage
        End Get
        Set(ByVal Value As Color)
            mColorBgMessage = Value
        End Set
    End Property
    Public Property ColorFgMessage() As Color
        Get
            Return mColorFgMessage
        End Get
        Set(ByVal Value As Color)
            mColorFgMessage = Value
        End Set
    End Property
    Public Property ColorBgFKeys() As Color
        Get
            Return mColorBgFKeys
        End Get
        Set(ByVal Value As Color)
            mColorBgFKeys = Value
        End Set
    End Property
    Public Property ColorFgFKeys() As Color
        Get
            Return mColorFgFKeys
        End Get
        Set(ByVal Value As Color)
            mColorFgFKeys = Value
        End Set
    End Property
    Public Property ColorFGFieldHeadings() As Color
        Get
            Return mColorFGFieldHeadings
        End Get
        Set(ByVal Value As Color)
            mColorFGFieldHeadings = Value
        End Set
    End Property
    Public Property ColorFGUnderLine() As Color
        Get
            Return mColorFGUnderLine
        End Get
        Set(ByVal Value As Color)
            mColorFGUnderLine = Value
        End Set
    End Property
    Public Property ColorFGLines() As Color
        Get
            Return mColorFGLines
        End Get
        Set(ByVal Value As Color)
            mColorFGLines = Value
        End Set
    End Property
    Public Property ColorBGGrid() As Color
        Get
            Return mColorBGGrid
        End Get
        Set(ByVal Value As Color)
            mColorBGGrid = Value
        End Set
    End Property
    Public Property ColorFGGridLines() As Color
        Get
            Return mColorFGGridLines
        End Get
        Set(ByVal Value As Color)
            mColorFGGridLines = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes mColorBGGridFixed; Visual Basic names ignore case, so callers writing
    ''' ColorBGGridFixed reach this same property.
    ''' </summary>
    Public Property ColorBGGRidFixed() As Color
        Get
            Return mColorBGGridFixed
        End Get
        Set(ByVal Value As Color)
            mColorBGGridFixed = Value
        End Set
    End Property
    ''' <summary>
    ''' Last accessor of the set; adding a colour means adding a field under Declarations and a
    ''' matching property here, since nothing enumerates them.
    ''' </summary>
    Public Property ColorFGGridFixed() As Color
        Get
            Return mColorFGGridFixed
        End Get
        Set(ByVal Value As Color)
            mColorFGGridFixed = Value
        End Set
    End Property

#End Region

End Class

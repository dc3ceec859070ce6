' Defines a record for one file row: its name, menu option, sequence number, job library details,
' title, destination, type, body file and several switch strings, plus Boolean flags for
' downloaded, downloading and client-sent state. The properties are plain pass-through accessors
' with no validation, so any string, including Nothing, can be stored. Through ICloneable a caller
' can copy a row and change the copy without touching the original. An exception type with a fixed
' message about adding more rows than the grid has is also defined.
Imports Pervasive.Data.SqlClient
Imports System.Linq.Enumerable
Imports System.Threading.Thread
Public Class RowFileInfo
    Implements ICloneable
    ''' <summary>
    ''' Every String field starts as an empty string rather than Nothing, so a new record can be
    ''' read and compared without null checks until a setter assigns Nothing.
    ''' </summary>
    Private mFileName As String = ""
    Private mMenuOpt As String = ""
    Private mSeqNo As String = ""
    Private mJobLibName As String = ""
    Private mJobLibDateTime As String = ""
    ''' <summary>
    ''' The Boolean fields default to False, and this class does nothing to stop Downloaded and
    ''' Downloading from both being True, so callers must keep them consistent.
    ''' </summary>
    Private mDownloaded As Boolean
    Private mDownloading As Boolean
    Private mTitle As String = ""
    Private mDestName As String = ""
    Private mType As String = ""
    Private mClientSentFlag As Boolean
    Private mBodyFileName As String = ""
    Private mPdfSw As String = ""
    Private mBodySw As String = ""
    Private mAttachFlag As String = ""
    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property
    Public Property MenuOpt() As String
        Get
            Return mMenuOpt
        End Get
        Set(ByVal Value As String)
            mMenuOpt = Value
        End Set
    End Property
    Public Property SeqNo() As String
        Get
            Return mSeqNo
        End Get
        Set(ByVal Value As String)
            mSeqNo = Value
        End Set
    End Property
    Public Property JobLibName() As String
        Get
            Return mJobLibName
        End Get
        Set(ByVal Value As String)
            mJobLibName = Value
        End Set
    End Property
    Public Property JobLibDateTime() As String
        Get
            Return mJobLibDateTime
        End Get
        Set(ByVal Value As String)
            mJobLibDateTime = Value
        End Set
    End Property
    Public Property DownLoaded() As Boolean
        Get
            Return mDownloaded
        End Get
        Set(ByVal Value As Boolean)
            mDownloaded = Value
        End Set
    End Property
    Public Property Downloading() As Boolean
        Get
            Return mDownloading
        End Get
        Set(ByVal Value As Boolean)
            mDownloading = Value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal Value As String)
            mTitle = Value
        End Set
    End Property
    Public Property DestName() As String
        Get
            Return mDestName
        End Get
        Set(ByVal Value As String)
            mDestName = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return mType
        End Get
        Set(ByVal Value As String)
            mType = Value
        End Set
    End Property
    Public Property ClientSentFlag() As Boolean
        Get
            Return mClientSentFlag
        End Get
        Set(ByVal Value As Boolean)
            mClientSentFlag = Value
        End Set
    End Property
    Public Property BodyFileName() As String
        Get
            Return mBodyFileName
        End Get
        Set(ByVal Value As String)
            mBodyFileName = Value
        End Set
    End Property
    Public Property PdfSw() As String
        Get
            Return mPdfSw
        End Get
        Set(ByVal Value As String)
            mPdfSw = Value
        End Set
    End Property
    Public Property BodySw() As String
        Get
            Return mBodySw
        End Get
        Set(ByVal Value As String)
            mBodySw = Value
        End Set
    End Property
    Public Property AttachFlag() As String
        Get
            Return mAttachFlag
        End Get
        Set(ByVal Value As String)
            mAttachFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy, which here gives a fully independent record because
    ''' every field is either an immutable String or a Boolean; callers must cast the result back to
    ''' RowFileInfo.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
End Class

Public Class NotEnoughtRowsInGrid
    Inherits ApplicationException

    ''' <summary>
    ''' Every instance reports this same text, because no constructor is declared (only the default
    ''' parameterless one exists) and Message is overridden.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "There are more rows being added than are available in the Grid!"
        End Get
    End Property
End Class

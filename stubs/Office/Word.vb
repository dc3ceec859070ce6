' Stand-in for Word (outside code), the program behind the ProgId Word.Application, under the names of
' its interop types: it opens (reads) the documents it is given and lays their lines out on the page
' setup and font set, so that the "Number Of Lines" property counts the lines as wrapped; it shows no
' window.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Word

    Public Enum WdWindowState
        wdWindowStateNormal = 0
        wdWindowStateMaximize = 1
        wdWindowStateMinimize = 2
    End Enum

    Public Enum WdPageFit
        wdPageFitNone = 0
        wdPageFitFullPage = 1
        wdPageFitBestFit = 2
    End Enum

    Public Enum WdOrientation
        wdOrientPortrait = 0
        wdOrientLandscape = 1
    End Enum

    Public Enum WdUnits
        wdCharacter = 1
        wdWord = 2
        wdLine = 5
        wdStory = 6
    End Enum

    <ProgId("Word.Application")>
    Public Class ApplicationClass
        Private ReadOnly mDocuments As New Documents(Me)
        Private ReadOnly mWindow As New Window
        Private ReadOnly mSelection As New Selection

        Public Property ScreenUpdating As Boolean = True
        Public Property Visible As Boolean
        Public Property WindowState As WdWindowState = WdWindowState.wdWindowStateNormal
        Friend Property Active As Document

        Public ReadOnly Property Documents() As Documents
            Get
                Return mDocuments
            End Get
        End Property

        Public ReadOnly Property ActiveDocument() As Document
            Get
                Return Active
            End Get
        End Property

        Public ReadOnly Property ActiveWindow() As Window
            Get
                Return mWindow
            End Get
        End Property

        Public ReadOnly Property Selection() As Selection
            Get
                Return mSelection
            End Get
        End Property
        ''' <summary>Ends the program: its documents close.</summary>
        Public Sub Quit()
            mDocuments.Close()
        End Sub
    End Class

    Public Class Documents
        Inherits List(Of Document)

        Private ReadOnly mApp As ApplicationClass

        Friend Sub New(ByVal app As ApplicationClass)
            mApp = app
        End Sub

        Public Function Open(ByVal FileName As String, Optional ByVal ConfirmConversions As Boolean = True) As Document
            Dim doc As New Document(mApp, FileName)
            Add(doc)
            mApp.Active = doc
            mApp.Selection.Document = doc
            Return doc
        End Function

        Public Overloads Sub Close()
            Clear()
            mApp.Active = Nothing
        End Sub
    End Class

    Public Class Document
        Private ReadOnly mApp As ApplicationClass
        Public ReadOnly FullName As String
        Public ReadOnly Paragraphs As String()
        Public ReadOnly PageSetup As New PageSetup
        Public Property ShowSpellingErrors As Boolean = True
        Public Property ShowGrammaticalErrors As Boolean = True

        Friend Sub New(ByVal app As ApplicationClass, ByVal fileName As String)
            mApp = app
            FullName = Path.GetFullPath(fileName)
            Paragraphs = File.ReadAllLines(fileName)
        End Sub

        Public Sub Activate()
            mApp.Active = Me
        End Sub

        ''' <summary>"Number Of Lines": the lines the text takes on the page in the font set.</summary>
        Public ReadOnly Property BuiltInDocumentProperties(ByVal name As String) As DocumentProperty
            Get
                If name <> "Number Of Lines" Then Throw New ArgumentException("Unknown document property " & name)
                Dim font As Font = mApp.Selection.Font
                ' A fixed-pitch character is 0.6 of its size wide, narrowed by the scaling.
                Dim charWidth As Double = font.Size * 0.6 * font.Scaling / 100
                Dim width As Double = If(PageSetup.Orientation = WdOrientation.wdOrientLandscape, 11 * 72, 8.5 * 72) -
                                      PageSetup.LeftMargin - PageSetup.RightMargin
                Dim perLine As Integer = Math.Max(1, CInt(Math.Floor(width / charWidth)))
                Dim lines As Integer
                For Each p As String In Paragraphs
                    lines += Math.Max(1, CInt(Math.Ceiling(p.TrimEnd().Length / perLine)))
                Next
                Return New DocumentProperty(name, lines)
            End Get
        End Property
    End Class

    Public Class DocumentProperty
        Public ReadOnly Name As String
        Public ReadOnly Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    Public Class PageSetup
        Public Property Orientation As WdOrientation = WdOrientation.wdOrientPortrait
        Public Property TopMargin As Single = 72
        Public Property BottomMargin As Single = 72
        Public Property LeftMargin As Single = 90
        Public Property RightMargin As Single = 90
    End Class

    Public Class Window
        Public ReadOnly ActivePane As New Pane
    End Class

    Public Class Pane
        Public ReadOnly View As New View
    End Class

    Public Class View
        Public ReadOnly Zoom As New Zoom
    End Class

    Public Class Zoom
        Public Property PageFit As WdPageFit = WdPageFit.wdPageFitNone
    End Class

    Public Class Selection
        Public ReadOnly Font As New Font
        Friend Document As Document
        Public Property WholeDocument As Boolean

        Public Sub WholeStory()
            WholeDocument = True
        End Sub

        ''' <summary>Moves to the start of the line: the selection shrinks to the insertion point.</summary>
        Public Function HomeKey(Optional ByVal Unit As WdUnits = WdUnits.wdLine) As Integer
            WholeDocument = False
            Return 0
        End Function
    End Class

    Public Class Font
        Public Property Name As String = "Times New Roman"
        Public Property Size As Single = 12
        Public Property Scaling As Integer = 100
        Public Property Bold As Integer
        Public Property Italic As Integer
    End Class

End Namespace

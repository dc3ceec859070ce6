' Stand-in for Excel (outside code), the program behind the ProgId Excel.Application, under the names
' of its interop types: it opens (reads) the workbooks it is given, as text lines, and keeps them in its
' Workbooks; it shows no window. The instances started in the process stay listed in Running, where
' what a user would see open in Excel (the workbooks, and whether it was made visible) can be read.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Excel

    Public Enum XlWindowState
        xlMaximized = -4137
        xlMinimized = -4140
        xlNormal = -4143
    End Enum

    Public Class Application
        Private Shared ReadOnly mRunning As New List(Of Application)
        Private ReadOnly mWorkbooks As New Workbooks

        Public Sub New()
            SyncLock mRunning
                mRunning.Add(Me)
            End SyncLock
        End Sub

        ''' <summary>The instances started in this process, the first started first.</summary>
        Public Shared ReadOnly Property Running() As Application()
            Get
                SyncLock mRunning
                    Return mRunning.ToArray()
                End SyncLock
            End Get
        End Property

        Public Property Visible As Boolean
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal

        Public ReadOnly Property Workbooks() As Workbooks
            Get
                Return mWorkbooks
            End Get
        End Property

        ''' <summary>The columns of the active sheet named like "A:A".</summary>
        Public ReadOnly Property Columns(ByVal reference As String) As Range
            Get
                Return New Range(reference)
            End Get
        End Property

        ''' <summary>A built-in dialog by its number (422 is Text to Columns).</summary>
        Public ReadOnly Property Dialogs(ByVal index As Integer) As Dialog
            Get
                Return New Dialog(index)
            End Get
        End Property

        ''' <summary>Ends the program: its workbooks close and its window goes; it stays listed in Running.</summary>
        Public Sub Quit()
            mWorkbooks.Clear()
            Visible = False
        End Sub
    End Class

    <ProgId("Excel.Application")>
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Inherits List(Of Workbook)

        ''' <summary>Opens a workbook file: its lines become the rows of the first sheet.</summary>
        Public Function Open(ByVal fileName As String) As Workbook
            Dim book As New Workbook(fileName, File.ReadAllLines(fileName))
            Add(book)
            Return book
        End Function

        ''' <summary>Opens a text file (delimited), as Open does.</summary>
        Public Function OpenText(ByVal fileName As String) As Workbook
            Return Open(fileName)
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly FullName As String
        Public ReadOnly Rows As String()

        Public Sub New(ByVal fileName As String, ByVal rows As String())
            FullName = Path.GetFullPath(fileName)
            Me.Rows = rows
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return Path.GetFileName(FullName)
            End Get
        End Property
    End Class

    Public Class Range
        Public ReadOnly Address As String
        Public Property Selected As Boolean

        Public Sub New(ByVal address As String)
            Me.Address = address
        End Sub

        Public Sub [Select]()
            Selected = True
        End Sub
    End Class

    Public Class Dialog
        Public ReadOnly Index As Integer

        Public Sub New(ByVal index As Integer)
            Me.Index = index
        End Sub

        ''' <summary>No one is there to fill the dialog in: it closes as with OK.</summary>
        Public Function Show() As Boolean
            Return True
        End Function
    End Class

End Namespace

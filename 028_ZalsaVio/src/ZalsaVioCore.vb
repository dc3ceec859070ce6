' Keeps in-memory records of requested menu options, files asked for from the server and
' client-for-server processes, and provides a helper that shows an exit form. Each collection
' wraps CollectionBase's InnerList with typed Add and Remove methods and default lookups that scan
' linearly and return the first match, or Nothing when none matches. Menu-option Remove overloads
' delete every match, while the file Remove by name and sequence deletes only the first.
' ShowExitForm needs Exiting and ParentForm assigned before w is called.
Option Strict On
Option Explicit On
Imports System.Threading
Imports Draderex.Utils
Imports Ams.AmsMessaging
Imports Ams.AmsCore
Imports DalraNex


Public Class RequestedAndRunningMenuOpts
    Inherits CollectionBase

    Public Sub Add(ByVal obj As RequestedAndRunningMenuOptsInfo)
        InnerList.Add(obj)
    End Sub
    ''' <summary>
    ''' Scans in insertion order, so with duplicate option names the earliest added entry wins.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal menuOption As String) As RequestedAndRunningMenuOptsInfo
        Get
            For Each ri As RequestedAndRunningMenuOptsInfo In InnerList
                If ri.MenuOption = menuOption Then
                    Return ri
                End If
            Next
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Token As Integer) As RequestedAndRunningMenuOptsInfo
        Get
            Dim i As Integer
            For i = 0 To InnerList.Count - 1
                If CType(InnerList(i), RequestedAndRunningMenuOptsInfo).Token = Token Then
                    Return CType(InnerList(i), RequestedAndRunningMenuOptsInfo)
                End If
            Next i
        End Get
    End Property

    ''' <summary>
    ''' Both the option and the token must match, so the same option started under two tokens can be
    ''' told apart.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MenuOption As String, ByVal Token As Integer) As RequestedAndRunningMenuOptsInfo
        Get
            Dim i As Integer
            For i = 0 To InnerList.Count - 1
                If CType(InnerList(i), RequestedAndRunningMenuOptsInfo).MenuOption = MenuOption And CType(InnerList(i), RequestedAndRunningMenuOptsInfo).Token = Token Then
                    Return CType(InnerList(i), RequestedAndRunningMenuOptsInfo)
                End If
            Next i
        End Get
    End Property

    ''' <summary>
    ''' PortNumber is stored as a string and converted with CDbl before it is compared, so "8080"
    ''' matches port 8080. A port string that is not numeric makes the conversion throw, and because
    ''' And evaluates both sides, the conversion runs for every entry scanned.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal PortNumber As Integer, ByVal MenuOption As String) As RequestedAndRunningMenuOptsInfo
        Get
            Dim i As Integer
            For i = 0 To InnerList.Count - 1
                If CType(InnerList(i), RequestedAndRunningMenuOptsInfo).MenuOption = MenuOption And CDbl(CType(InnerList(i), RequestedAndRunningMenuOptsInfo).PortNumber) = PortNumber Then
                    Return CType(InnerList(i), RequestedAndRunningMenuOptsInfo)
                End If
            Next i
        End Get
    End Property

    ''' <summary>
    ''' Returns the most recently added entry. On an empty collection the index is -1, so the
    ''' ArrayList indexer throws.
    ''' </summary>
    Public Function LastStarted() As RequestedAndRunningMenuOptsInfo
        Return CType(InnerList(InnerList.Count - 1), RequestedAndRunningMenuOptsInfo)
    End Function

    ''' <summary>
    ''' The function name serves as the counter and starts at 0. Three entries with one marked
    ''' Running give 2.
    ''' </summary>
    Public Function StartingMenuOptCount() As Integer
        For Each ri As RequestedAndRunningMenuOptsInfo In Me
            If Not ri.Running Then StartingMenuOptCount = StartingMenuOptCount + 1
        Next
End Function

Public Sub Remove(ByVal value As RequestedAndRunningMenuOptsInfo)
InnerList.Remove(value)
End Sub
''' <summary>
''' The loop walks backwards so that RemoveAt only shifts entries already visited, which lets every
''' matching entry be removed in one pass.
''' </summary>
Public Sub Remove(ByVal menuOption As String)
Dim i As Integer
For i = InnerList.Count - 1 To 0 Step -1
If CType(InnerList(i), RequestedAndRunningMenuOptsInfo).MenuOption = menuOption Then
	InnerList.RemoveAt(i)
End If
Next
End Sub
    ''' <summary>
    ''' Backward loop for the same reason as the option overload; every entry with this token is
    ''' removed.
    ''' </summary>
    Public Sub Remove(ByVal Token As Integer)
        Dim i As Integer
        For i = InnerList.Count - 1 To 0 Step -1
            If CType(InnerList(i), RequestedAndRunningMenuOptsInfo).Token = Token Then
                InnerList.RemoveAt(i)
            End If
        Next
    End Sub
    Public Sub Remove(ByVal MenuOption As String, ByVal Token As Integer)
        Dim i As Integer
        For i = InnerList.Count - 1 To 0 Step -1
            If CType(InnerList(i), RequestedAndRunningMenuOptsInfo).MenuOption = MenuOption And CType(InnerList(i), RequestedAndRunningMenuOptsInfo).Token = Token Then
                InnerList.RemoveAt(i)
            End If
        Next
    End Sub
Public Function Contains(ByVal value As RequestedAndRunningMenuOptsInfo) As Boolean
Return InnerList.Contains(value)
End Function
End Class

''' <summary>
''' One record per requested menu option. Running stays False until the option is started, which is
''' what StartingMenuOptCount counts.
''' </summary>
Public Class RequestedAndRunningMenuOptsInfo
    Private mMenuOption As String       'Menu Option
    Private mToken As Integer       'Token that was used to start this menu option.
    Private mPortNumber As String     'On which port number was this request received.
    Private mTimeStarted As DateTime         'Time that the request was received.
Public Property TimeBecameRunning As DateTime
    Private mRunning As Boolean     'Is the Menu Option running?
Public Property TimedEvent As New ConnectionInformation.TimmedEvent

    Public Property MenuOption() As String
        Get
            Return mMenuOption
        End Get
        Set(ByVal Value As String)
            mMenuOption = Value
        End Set
    End Property

    Public Property Token() As Integer
        Get
            Return mToken
        End Get
        Set(ByVal Value As Integer)
            mToken = Value
        End Set
    End Property

    Public Property PortNumber() As String
        Get
            Return mPortNumber
        End Get
        Set(ByVal Value As String)
            mPortNumber = Value
        End Set
    End Property

    Public Property TimeStarted() As DateTime
        Get
            Return mTimeStarted
        End Get
        Set(ByVal Value As DateTime)
            mTimeStarted = Value
        End Set
    End Property

    Public Property Running() As Boolean
        Get
            Return mRunning
        End Get
        Set(ByVal Value As Boolean)
            mRunning = Value
        End Set
    End Property

End Class

''' <summary>
''' Collection of files we get from the server
''' </summary>
''' <remarks></remarks>
Public Class RequestedFilesFromServer
Inherits CollectionBase

Public Sub Add(ByVal rf As RequestedFile)
InnerList.Add(rf)
End Sub

''' <summary>
''' Builds a new RequestedFile from the name and sequence; OpenFile stays False and GridPageName
''' stays unset.
''' </summary>
Public Sub Add(ByVal FileName As String, ByVal SequenceNumber As String)
Dim rf As New RequestedFile
rf.FileName = FileName
rf.SequenceNumber = SequenceNumber
InnerList.Add(rf)
End Sub

Public Sub Add(ByVal FileName As String, ByVal SequenceNumber As String, OpenFile As Boolean, gridPageName As String)
Dim rf As New RequestedFile
rf.FileName = FileName
rf.SequenceNumber = SequenceNumber
rf.OpenFile = OpenFile
rf.GridPageName = gridPageName
InnerList.Add(rf)
End Sub

Public Sub Remove(ByVal rf As RequestedFile)
InnerList.Remove(rf)
End Sub

''' <summary>
''' Exit Sub right after the removal is required: the For Each enumerates InnerList, and changing
''' the list mid-enumeration would make the next step throw. As a result only the first matching
''' file is removed.
''' </summary>
Public Sub Remove(ByVal FileName As String, ByVal SequenceNumber As String)
Dim mRf As RequestedFile
For Each mRf In Me
If mRf.FileName = FileName And mRf.SequenceNumber = SequenceNumber Then
	InnerList.Remove(mRf)
	Exit Sub
End If
Next
End Sub

''' <summary>
''' A file is identified by name and sequence number together, so the same name requested twice with
''' different sequences gives distinct entries.
''' </summary>
Public Default ReadOnly Property Item(ByVal fileName As String, ByVal seqNo As String) As RequestedFile
Get
Dim mRf As RequestedFile
For Each mRf In Me
	If mRf.FileName = fileName And mRf.SequenceNumber = seqNo Then
		Return mRf
	End If
Next
Return Nothing
End Get
End Property
End Class

Public Class RequestedFile
Private mFileName As String
Private mSequenceNumber As String
    Private mOpenFile As Boolean
Private mGridPageName As String

Public Property FileName() As String
Get
Return mFileName
End Get
Set(ByVal Value As String)
mFileName = Value
End Set
End Property

Public Property SequenceNumber() As String
Get
Return mSequenceNumber
End Get
Set(ByVal Value As String)
mSequenceNumber = Value
End Set
End Property
    Public Property OpenFile() As Boolean
        Get
            Return mOpenFile
        End Get
        Set(ByVal Value As Boolean)
            mOpenFile = Value
        End Set
    End Property
Public Property GridPageName() As String
Get
Return mGridPageName
End Get
Set(ByVal Value As String)
mGridPageName = Value
End Set
End Property
End Class

''' <summary>
''' Holds a collection of ClientForServerProcess
''' </summary>
''' <remarks></remarks>
Public Class ClientForServerProcessCollection
    Inherits CollectionBase

    Public Sub Add(ByVal obj As ClientForServerProcess)
        InnerList.Add(obj)
    End Sub

    ''' <summary>
    ''' The first process on the port is returned, or Nothing when no process uses that port.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal PortNumber As Integer) As ClientForServerProcess
        Get
            Dim cfsp As ClientForServerProcess
            For Each cfsp In Me.InnerList
                If cfsp.PortNumber = PortNumber Then
                    Return cfsp
                End If
            Next
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal MenuOption As String) As ClientForServerProcess
        Get
            Dim cfsp As ClientForServerProcess
            For Each cfsp In Me.InnerList
                If cfsp.MenuOption = MenuOption Then
                    Return cfsp
                End If
            Next
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal MenuOption As String, ByVal Token As Integer) As ClientForServerProcess
        Get
            Dim cfsp As ClientForServerProcess
            For Each cfsp In Me.InnerList
                If cfsp.MenuOption = MenuOption And cfsp.Token = Token Then
                    Return cfsp
                End If
            Next
        End Get
    End Property
    ''' <summary>
    ''' A port of -1 or lower turns off the port filter, so port -1 acts like the option-and-token
    ''' lookup. A port of 0 or higher must also match.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal menuoption As String, ByVal token As Integer, ByVal port As Integer) As ClientForServerProcess
        Get
            Dim cfsp As ClientForServerProcess
            For Each cfsp In Me.InnerList
                If port > -1 Then
                    If cfsp.MenuOption = menuoption And cfsp.Token = token And cfsp.PortNumber = port Then
                        Return cfsp
                    End If
                Else
                    If cfsp.MenuOption = menuoption And cfsp.Token = token Then
                        Return cfsp
                    End If
                End If
            Next
        End Get
    End Property

Public Sub Remove(ByVal value As ClientForServerProcess)
InnerList.Remove(value)
End Sub

Public Function Contains(ByVal value As ClientForServerProcess) As Boolean
Contains = InnerList.Contains(value)
End Function
End Class

''' <summary>
''' Pairs an Exiting form with the form it should be centred over, and displays it via w.
''' </summary>
Public Class ShowExitForm
Private mExiting As Exiting
Private mParentForm As System.Windows.Forms.Form

Public Property Exiting() As Exiting
Get
Return mExiting
End Get
Set(ByVal Value As Exiting)
mExiting = Value
End Set
End Property

Public Property ParentForm() As Form
Get
Return mParentForm
End Get
Set(ByVal Value As Form)
mParentForm = Value
End Set
End Property

''' <summary>
''' If either form is missing, the thrown exception is caught below and only written to the console,
''' so callers see no error.
''' </summary>
Public Sub w()
Try
Dim myUtils As New Draderex.Utils.cUtils
If mExiting Is Nothing Or mParentForm Is Nothing Then Throw New Exception("Exit Form or Parent Form not set!")
myUtils.CenterFormOnControl(mExiting, mParentForm)
mExiting.Show()
' Refresh paints the form right away, because the sleep that follows blocks this thread from
' processing paint messages.
mExiting.Refresh()
' Keeps the form up for 20 seconds; calling Interrupt on this thread ends the wait early through
' the ThreadInterruptedException handler.
Thread.Sleep(20000)
Catch exT As ThreadInterruptedException
Console.WriteLine("ShowExitForm Thread interrupted")
Catch ex As Exception
Console.WriteLine("ShowExitForm - " & ex.Message)
End Try
End Sub


End Class

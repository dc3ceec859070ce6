' Holds a list of Connection entries by wrapping an ArrayList, and every IList and ICollection
' member forwards directly to it. LoadDraderexCFfiles fills the list by scanning the Users folder
' under the application directory and adding one Connection for each matching file, named from its
' file name. Loading appends without clearing, so repeated calls add duplicate entries unless
' Clear is called first.
Imports System.Collections
Imports System.IO

Public Class Connections
    Implements IList

    ''' <summary>
    ''' Untyped backing store: Add accepts any object, so entries are Connection objects only when
    ''' they come from LoadDraderexCFfiles or from callers that add them.
    ''' </summary>
    Private arr As ArrayList = New ArrayList
    Public Connection As Connection



    Public Function Add(ByVal value As Object) As Integer Implements IList.Add
        Return Me.arr.Add(value)
    End Function

    Public Sub Clear() Implements IList.Clear
        arr.Clear()
    End Sub

    Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
        ' When the value is absent, the function falls through and returns Boolean's default,
        ' False.
        If arr.Contains(value) Then Return True
    End Function

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        arr.CopyTo(array, index)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return arr.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return arr.GetEnumerator
    End Function

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return arr.IsSynchronized
        End Get
    End Property
    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            Return arr.IsReadOnly
        End Get
    End Property

    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return arr.IsFixedSize
        End Get
    End Property
    Public Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return arr.Item(index)
        End Get
        Set(ByVal Value As Object)
            arr.Item(index) = Value
        End Set
    End Property

    Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
        arr.Remove(value)
    End Sub


    Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        Return arr.IndexOf(value)
    End Function

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        arr.RemoveAt(index)
    End Sub


    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        arr.Insert(index, value)
    End Sub

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return arr.SyncRoot
        End Get
    End Property

    Public Sub LoadDraderexCFfiles(userName As String)
        Try
            Dim oUtils As New cUtils
            Dim ApplicationDirectory As New DRADEREXApplicationDirectory
            Dim di As New System.IO.DirectoryInfo(ApplicationDirectory.Directory + "\Users\")
            ' GetFiles lists only the top level of Users, and a missing folder throws here, so
            ' nothing is added.
            Dim files() As System.IO.FileInfo = di.GetFiles()

            Dim i As Integer

            For i = 0 To files.Length - 1

                ' Extension matching is case-sensitive, and files of both extensions get the
                ' DraderexCNF connection type.
                If files(i).Extension = ".DraderexCF" Or files(i).Extension = ".DraderexCNF" Then


                    ' The name is everything before the first dot, so "sales.v2.DraderexCF" yields
                    ' "sales"; the extension check guarantees a dot exists, so IndexOf never
                    ' returns -1 here.
                    Dim connectionName As String = files(i).Name.Substring(0, files(i).Name.IndexOf("."))
                    Dim aConnection As New Connection
                    aConnection.ConnectionType = Connection.ConnectionTypes.DraderexCNF
                    ' Stores the full path, built the same way as the scanned folder, rather than
                    ' the bare file name.
                    aConnection.ConnectionFileName = ApplicationDirectory.Directory + "\Users\" + files(i).Name
                    aConnection.ConnectionName = connectionName
                    Add(aConnection)

                End If
            Next
        Catch ex As Exception
            ' Any failure is reported through Trace.Assert and swallowed; connections added before
            ' the failure stay in the list and the remaining files are skipped.
            System.Diagnostics.Trace.Assert(False, ex.Message, ex.StackTrace)
        End Try

    End Sub



End Class

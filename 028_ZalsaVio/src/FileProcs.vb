' Keeps a typed collection of FileProc objects in CollectionBase's InnerList, with lookups by file
' name, index and ID. Adding a FileProc whose ShellProc is set starts its ShellFile on a named
' background thread. The caller then blocks for up to 500 ms, polling every 50 ms, and returns
' early if ShellFileError turns true. NumberOfRunning skips entries flagged RemoveFromCollection,
' and RemoveClosedFileProcs purges them. Most members report exceptions through
' GarreFenDlg.ShowError instead of throwing.
Imports System
Imports System.Collections
Imports System.Diagnostics
Imports System.Threading

Imports Draderex.Utils
Imports ChartFX.WinForms
Imports C1.C1Excel
Imports C1.Win.C1Report
Imports C1.C1Report
Imports C1.Win.C1FlexGrid
Imports IMainInterface
Imports Ams.Core
Imports DevExpress.XtraTabbedMdi

Public Class FileProcs
    Inherits CollectionBase
    '---------------------------------------------------------------------------
    Public Sub New()

    End Sub

    '---------------------------------------------------------------------------
    Public Sub Add(ByVal fp As FileProc)
        Try

            ' The item is stored before any thread starts, so it stays in the collection even if
            ' shelling fails.
            InnerList.Add(fp)
            If fp.ShellProc Then
                Dim shelltd As New System.Threading.Thread(AddressOf fp.ShellFile)
                ' A background thread does not keep the process alive at exit.
                shelltd.IsBackground = True
                shelltd.Name = "Shell " & fp.FileName
                shelltd.Start()
                Dim sw As New Stopwatch
                sw.Start()
                ' The wait ends at 500 ms or when ShellFileError is true; an error seen at 120 ms
                ' ends it near 150 ms, and a clean launch always waits about 500 ms.
                Do While sw.ElapsedMilliseconds < 500 AndAlso Not fp.ShellFileError
                    Threading.Thread.Sleep(50)
                Loop
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FileProcs:Add.", ex)
        End Try

    End Sub

    '---------------------------------------------------------------------------
    Public Sub Remove(ByVal fp As FileProc)
        Try
            InnerList.Remove(fp)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FileProcs:Remove.", ex)
        End Try

    End Sub

    '---------------------------------------------------------------------------
    Public Sub Remove(ByVal FileName As String)
        Try
            For Each fp As FileProc In Me
                If fp.FileName = FileName Then
                    ' Exit Sub stops the For Each right after the list changes, since continuing
                    ' the enumeration would throw; only the first matching entry is removed.
                    InnerList.Remove(fp)
                    Exit Sub
                End If
            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FileProcs:Remove by FileName", ex)
        End Try

    End Sub

    '---------------------------------------------------------------------------
    Default Public ReadOnly Property Item(ByVal fileName As String) As FileProc
        Get
            Try
                For Each fp As FileProc In Me
                    ' The first entry with a matching name wins, and Nothing is returned when none
                    ' match.
                    If fp.FileName = fileName Then Return fp
                Next

            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in FileProcs:Item by filename", ex)
            End Try

            Return Nothing
        End Get

    End Property

    '---------------------------------------------------------------------------
    Default Public ReadOnly Property Item(ByVal index As Integer) As FileProc
        Get
            Dim fp As FileProc = Nothing
            Try
                ' An out-of-range index throws here, gets reported, and the getter returns
                ' Nothing.
                fp = CType(InnerList.Item(index), FileProc)

            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in FileProcs:Item by index", ex)
            End Try

            Return fp
        End Get

    End Property

    '---------------------------------------------------------------------------
    Public Function ItemByID(ByVal ID As Integer) As FileProc
        For Each fp As FileProc In InnerList
            ' This linear scan has no error handling, unlike the other lookups, and returns
            ' Nothing when no ID matches.
            If fp.ID = ID Then Return fp
        Next
        Return Nothing
    End Function

    '---------------------------------------------------------------------------
    ''' <summary>
    ''' NumberOfRunning() returns the number of processes running the same file as the file passed. Used by Shell processes.
    ''' </summary>
    ''' <returns>Integer</returns>
    Public Function NumberOfRunning(ByVal filename As String) As Integer
        Try
            Dim count As Integer
            For Each fp As FileProc In Me
                ' Three entries for one file with one of them flagged gives 2.
                If fp.FileName = filename And Not fp.RemoveFromCollection Then count += 1
            Next
            Return count
        Catch ex As Exception
            ' After a reported error the function reaches its end and returns the Integer default,
            ' 0.
            GarreFenDlg.ShowError("An error occurred in FileProcs:NumberOfRunning", ex)
        End Try

    End Function

    '---------------------------------------------------------------------------
    Public Sub RemoveClosedFileProcs()
        Try
            'Flush the collection of running processors.
            For i As Integer = Count - 1 To 0 Step -1
                Dim fp As FileProc = Me(i)
                If fp.RemoveFromCollection Then
                    ' The child form reference is dropped before the entry leaves the collection.
                    fp.UIChildForm = Nothing
                    Remove(fp)
                    fp = Nothing
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in RemoveClosedFileProcs.", ex)
        Finally
        End Try
    End Sub

End Class

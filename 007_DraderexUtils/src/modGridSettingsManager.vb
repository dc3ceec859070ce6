' Keeps per-user grid layouts (font size, frozen columns, auto-adjust flags, and column order and
' widths) in an in-memory cache keyed by menu option, screen, grid number and description. Changes
' are written to the MuClientGridSettings and MuClientGridColumns tables in the background. Saves
' and removals only replace a cache entry and restart a 30-second one-shot timer. When the timer
' elapses, FlushCacheToDb gathers the entries still marked pending and deletes or rewrites their
' rows. Loads answer from the cache first and otherwise read the database and cache the result.
' Init must run before any other call, because it creates the cache table that is also the lock
' object.
Imports Pervasive.Data.SqlClient
Imports System.Text
Imports System.Timers

Public Module modGridSettingsManager

    ''' <summary>
    ''' Maps MakeKey strings to GsCacheEntry objects and is also the lock guarding the cache and the
    ''' flush flags. Entries are replaced but never removed, so a flushed delete stays as an entry
    ''' with no Gs.
    ''' </summary>
    Private GsCache As Hashtable

    ''' <summary>
    ''' One-shot timer whose Elapsed runs FlushCacheToDb; no SynchronizingObject is set, so it fires
    ''' on a thread-pool thread.
    ''' </summary>
    Private WithEvents UpdtDbTimer As New Timers.Timer

    ''' <summary>
    ''' True while FlushCacheToDb is working; StartUpdateTimer then only sets
    ''' RestartTimerAfterUpdate and leaves the timer alone.
    ''' </summary>
    Private mDataBaseUpdateInProgress As Boolean
    Private RestartTimerAfterUpdate As Boolean
    ''' <summary>
    ''' Learned from the first row read or from the first save probe, and kept until Init resets it
    ''' to Unknown.
    ''' </summary>
    Private TableContainsAutoAdjustGrid As TableContainsAutoAdjustGridEnum = TableContainsAutoAdjustGridEnum.Unknown

    ''' <summary>
    ''' Replaces the whole cache, so any changes not yet flushed are dropped.
    ''' </summary>
    Public Sub Init()
        GsCache = New Hashtable
        TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.Unknown
    End Sub

    Public Sub SaveGridSettings(ByVal Gs As GridSettings)
        Try
            SyncLock GsCache
                ' A new entry starts with SaveIsPending = True, even if a flush already picked up
                ' the older entry for this key.
                GsCache.Item(Gs.Key) = New GsCacheEntry(Gs)
                StartUpdateTimer()
            End SyncLock

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SaveGridSettings.", ex)
        End Try
    End Sub

    Public Function LoadGridSettings(ByVal MenuOption As String, ByVal Screen As String, ByVal GridNumber As String, Optional ByVal Description As String = "") As GridSettings
        Try
            ' GridNumber arrives as text; a non-numeric value makes CInt throw, the Catch reports
            ' it, and the function returns Nothing.
            Dim GsKey As String = MakeKey(MenuOption, Screen, CInt(GridNumber), Description)

            '--- return cached versions if it exists -----
            Dim GsCacheEntry As GsCacheEntry
            SyncLock GsCache
                GsCacheEntry = DirectCast(GsCache(GsKey), GsCacheEntry)
            End SyncLock

            ' An entry whose Gs is Nothing marks a removed layout, so this returns Nothing without
            ' reading the database. A hit returns the cached object itself, so changes a caller
            ' makes to it are seen by later loads.
            If Not GsCacheEntry Is Nothing Then
                Return GsCacheEntry.Gs
            End If

            '--- Load from database -----
            Dim ScreenSearch As String

            If MenuOption.StartsWith("SYV100") Then
                '-- Allow settings saved as "SEARCH10" from the Missed Opportunity screen to be picked as the settings for other screens.
                ScreenSearch = "(Screen='SEARCH10' or Screen='" & cUtils.CleanSqlString(Screen) & "') "
            Else
                ScreenSearch = "Screen='" & cUtils.CleanSqlString(Screen) & "' "
            End If

            Dim RecId As String

            ' With the SYV100 prefix this can return both the screen's own row and a SEARCH10 row;
            ' Order by Screen fixes which one comes first.
            Dim Rows As DataTable = cUtils.AcntDB.GetDataTable("Select * from MuClientGridSettings Where UserID='" & cUtils.CleanSqlString(cUtils.Connection.UserID.ToUpper) & "' AND Description='" & cUtils.CleanSqlStringAndRemoveSemicolon(Description) & "' AND MenuOption='" & cUtils.CleanSqlString(MenuOption) & "' And " & ScreenSearch & " AND GridNumber=" & CInt(GridNumber) & " Order by Screen", False)

            ' An empty result is not cached, so every later call for this key queries the database
            ' again.
            If Rows Is Nothing OrElse Rows.Rows.Count = 0 Then Return Nothing

            Dim Gs As New GridSettings

            ' Each row overwrites the same Gs, except that a SEARCH10 row never replaces the
            ' screen's own row, and RecId ends as the kept row's id for the column query below.
            For Each row As DataRow In Rows.Rows
                ' Example: screen 'ORDERS' sorts before 'SEARCH10', so ORDERS loads first and the
                ' SEARCH10 row lands here, is queued for removal and skipped. This needs exactly
                ' two rows and a stored menu option of exactly SYV100.
                If Rows.Rows.Count = 2 AndAlso Gs.Screen IsNot Nothing AndAlso CStr(row("MenuOption")).Trim = "SYV100" AndAlso CStr(row("Screen")).Trim = "SEARCH10" Then
                    RemoveGridLayoutSettings("SYV100", "SEARCH10", CStr(CInt(row("GridNumber"))), CStr(row("Description")).Trim)
                    Continue For
                End If
                RecId = CStr(row("RecID")).Trim()
                Gs.RecId = RecId
                Gs.MenuOption = CStr(row("MenuOption")).Trim
                Gs.Screen = CStr(row("Screen")).Trim
                Gs.GridNumber = CInt(row("GridNumber"))
                Gs.Description = CStr(row("Description")).Trim
                Gs.FontSize = CSng(row("FontSize"))
                CheckIfAutoAdjustGridFieldExists(row)

                If TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.DoesContain Then
                    ' Any stored value other than "N" counts as True.
                    Gs.AutoAdjustGrid = If(row("AutoAdjustGrid") = "N", False, True)
                    Gs.AllowLongTextToBeTruncated = If(row("AllowTextToTruncate") = "N", False, True)
                Else
                    ' Without these columns, both flags default to True.
                    Gs.AutoAdjustGrid = True
                    Gs.AllowLongTextToBeTruncated = True
                End If

                Gs.FrozenColumns = CInt(row("FrozenCols"))

                '-- When both the SEARCH10 settings and the screen's own settings exist, remove the SEARCH10 ones.
                If Rows.Rows.Count = 2 AndAlso Gs.MenuOption = "SYV100" AndAlso Gs.Screen = "SEARCH10" Then
                    ' Example: for screen 'TRUCKS', SEARCH10 sorts first, is loaded and queued for
                    ' removal here, and then the TRUCKS row overwrites every field of Gs.
                    RemoveGridLayoutSettings(Gs.MenuOption, Gs.Screen, CStr(Gs.GridNumber), Gs.Description)
                End If
            Next

            ' RecId is the id of the last kept row. If the only row was SEARCH10, the cached Gs
            ' has Screen = SEARCH10 but is stored under the requested key.
            Rows = cUtils.AcntDB.GetDataTable("Select * from MuClientGridColumns Where RecId = '" & RecId & "' Order by UserColumnPosition", False)

            For Each row As DataRow In Rows.Rows
                ' Column names are upper-cased and added in UserColumnPosition order.
                Gs.ColInfo.AddColumn(CStr(row("ColumnName")).Trim.ToUpper, CInt(row("UserColumnPosition")), CInt(row("Width")))
            Next

            SyncLock GsCache
                ' The constructor leaves SaveIsPending = True, so the next flush rewrites these
                ' rows even though they were just read; caching alone does not start the timer.
                GsCache.Item(GsKey) = New GsCacheEntry(Gs)
            End SyncLock

            Return Gs
        Catch ex As Exception
            ' On error the function ends without a Return and yields Nothing.
            GarreFenDlg.ShowError("An error occurred in LoadGridSettings.", ex)
        Finally
        End Try
    End Function

    Public Function GetAllGridLayoutDescriptions(MenuOption As String, Screen As String, GridNumber As String) As List(Of String)
        Dim Descriptions As New List(Of String)

        Try
            ' Only named layouts are listed; the default layout with a blank description is left
            ' out.
            Dim Rows As DataTable = cUtils.AcntDB.GetDataTable("Select * from MuClientGridSettings Where UserID='" & cUtils.CleanSqlString(cUtils.Connection.UserID.ToUpper) & "' AND MenuOption='" & cUtils.CleanSqlString(MenuOption) & "' AND Screen='" & cUtils.CleanSqlString(Screen) & "' AND GridNumber=" & CInt(GridNumber) & " AND Description <> ''", False)
            If Not Rows Is Nothing Then
                For Each Row As DataRow In Rows.Rows
                    ' Called here only so the schema flag is learned from this result.
                    CheckIfAutoAdjustGridFieldExists(Row)
                    Dim Description = CStr(Row("Description"))
                    Descriptions.Add(Description)
                Next
            End If

            ' Description is left blank so the comparison ignores it, e.g. "SYV100^ORDERS^2^".
            Dim GsKeyToMatch As String = MakeKey(MenuOption, Screen, CInt(GridNumber), "")

            SyncLock GsCache
                For Each de As DictionaryEntry In GsCache
                    Dim GsCacheEntry = DirectCast(de.Value, GsCacheEntry)
                    '-- If Gs is Nothing, the entry marks a pending delete,
                    '---so the key is converted to the GridSettings structure to get the properties from it.
                    If GsCacheEntry.Gs IsNot Nothing Then
                        '-- A settings structure is stored in cache, so just check if it should be included in our results.
                        Dim GsKey As String = MakeKey(GsCacheEntry.Gs.MenuOption, GsCacheEntry.Gs.Screen, GsCacheEntry.Gs.GridNumber, "")
                        If GsKey = GsKeyToMatch Then
                            Dim ThisDescription = GsCacheEntry.Gs.Description
                            If ThisDescription.Length > 0 Then
                                If Not Descriptions.Contains(ThisDescription) Then
                                    Descriptions.Add(ThisDescription)
                                End If
                            End If
                        End If
                    Else
                        Dim Gs As GridSettings = MakeEmptyGsForKey(CStr(de.Key))
                        Dim GsKey As String = MakeKey(Gs.MenuOption, Gs.Screen, Gs.GridNumber, "")
                        ' Removal entries override the database rows read above, so a layout that
                        ' was removed but not yet flushed is no longer listed.
                        If GsKey = GsKeyToMatch Then
                            '-- This variation was deleted, so remove the description if it was already added.
                            If Gs.Description.Length > 0 Then
                                If Descriptions.Contains(Gs.Description) Then Descriptions.Remove(Gs.Description)
                            End If
                        End If
                    End If
                Next
            End SyncLock
            ' On any error the function returns Nothing rather than a partial list.
            Descriptions.Sort()
            Return Descriptions
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetAllGridLayoutDescriptions.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Called by users of the module and by LoadGridSettings to drop superseded SEARCH10 layouts.
    ''' The rows are deleted from the database only at the next flush.
    ''' </summary>
    Public Sub RemoveGridLayoutSettings(ByVal MenuOption As String, ByVal Screen As String, ByVal GridNumber As String, Optional ByVal Description As String = "")
        Try
            SyncLock GsCache
                Dim GsKey As String = MakeKey(MenuOption, Screen, CInt(GridNumber), Description)
                GsCache.Item(GsKey) = New GsCacheEntry(Nothing)      '-- Make sure there is no Gs for the Key
                StartUpdateTimer()
            End SyncLock
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in RemoveGridLayoutSettings.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Callers hold the GsCache lock. Each call restarts the full 30-second wait, so a burst of
    ''' saves is written once, 30 seconds after the last one.
    ''' </summary>
    Private Sub StartUpdateTimer()
        ' During a flush the timer is left alone; FlushCacheToDb re-enables it at the end when
        ' this flag is set.
        If mDataBaseUpdateInProgress Then
            RestartTimerAfterUpdate = True
            Exit Sub
        End If

        ' Switching the timer off and on again restarts the countdown from zero instead of keeping
        ' the remaining time.
        If UpdtDbTimer.Enabled Then UpdtDbTimer.Enabled = False
        UpdtDbTimer.AutoReset = False
        UpdtDbTimer.Interval = 30000
        UpdtDbTimer.Enabled = True
    End Sub


    Private Sub UpdtDbTimer_Elapsed(sender As Object, e As EventArgs) Handles UpdtDbTimer.Elapsed
        UpdtDbTimer.Enabled = False
        FlushCacheToDb()
    End Sub

    Public Sub FlushCacheToDb()
        Try
            ' A flush that is already running, or a missing Init, makes this a no-op; this check
            ' runs outside the lock.
            If mDataBaseUpdateInProgress OrElse GsCache Is Nothing Then Exit Sub

            mDataBaseUpdateInProgress = True

            Dim DbSaveList As Dictionary(Of String, GsCacheEntry)
            Dim de As DictionaryEntry
            Dim GsCacheEntry As GsCacheEntry

            ' Only the collection runs under the lock; the database work below runs unlocked, so
            ' saves and loads do not wait for it.
            SyncLock GsCache
                '---- Make a list of items marked for save in the background process -------
                Try
                    For Each de In GsCache
                        GsCacheEntry = DirectCast(de.Value, GsCacheEntry)
                        If GsCacheEntry.SaveIsPending Then
                            If DbSaveList Is Nothing Then DbSaveList = New Dictionary(Of String, GsCacheEntry)
                            DbSaveList.Add(CStr(de.Key), DirectCast(de.Value, GsCacheEntry))
                            ' Cleared before the database work, so a save arriving meanwhile
                            ' replaces the entry with a new pending one. If the write below fails,
                            ' these entries are not marked pending again.
                            GsCacheEntry.SaveIsPending = False
                        End If
                    Next

                Catch ex As Exception
                    GarreFenDlg.ShowError("An error occurred in FlushCacheToDb.", ex)
                End Try
            End SyncLock

            If Not DbSaveList Is Nothing Then
                '-------- Now make the changes to the database ---------------
                Try
                    ProcessPendingSaves(DbSaveList)
                Catch ex As Exception
                    GarreFenDlg.ShowError("An error occurred in FlushCacheToDb2.", ex)
                End Try
            End If

            ' ---------- restart update process if another save came in while processing is underway --------
            SyncLock GsCache
                ' The timer keeps AutoReset off and the 30-second interval, so enabling it
                ' schedules exactly one more flush.
                If RestartTimerAfterUpdate Then
                    UpdtDbTimer.Enabled = True
                    RestartTimerAfterUpdate = False
                End If
                mDataBaseUpdateInProgress = False
            End SyncLock

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FlushCacheToDb.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' True from the start to the end of a FlushCacheToDb pass.
    ''' </summary>
    Public ReadOnly Property DataBaseUpdateInProgress As Boolean
        Get
            Return mDataBaseUpdateInProgress
        End Get
    End Property

    Private Sub ProcessPendingSaves(ToDoList As Dictionary(Of String, GsCacheEntry))
        Dim Iter As KeyValuePair(Of String, GsCacheEntry)
        Dim GsCacheEntry As GsCacheEntry

        Try
            ' Each key is deleted or rewritten on its own. The called methods report their own
            ' errors, so one failed key does not stop the rest.
            For Each Iter In ToDoList
                GsCacheEntry = Iter.Value

                If GsCacheEntry.Gs Is Nothing Then
                    RemoveGridLayoutSettingsFromDb(Iter.Key)
                Else
                    SaveGridSettingsToDb(GsCacheEntry.Gs)
                End If
            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ProcessPendingSaves.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites a layout as a delete followed by an insert rather than an update.
    ''' </summary>
    Private Sub SaveGridSettingsToDb(ByVal Gs As GridSettings)
        Dim Rows As DataTable
        Dim RecId As String = ""

        Try
            Rows = cUtils.AcntDB.GetDataTable("Select * from MuClientGridSettings Where UserID='" & cUtils.CleanSqlString(cUtils.Connection.UserID.ToUpper) & "' AND Description='" & cUtils.CleanSqlStringAndRemoveSemicolon(Gs.Description) & "' AND MenuOption='" & cUtils.CleanSqlString(Gs.MenuOption) & "' AND Screen='" & cUtils.CleanSqlString(Gs.Screen) & "' AND GridNumber=" & Gs.GridNumber, False)

            Dim Sql As New StringBuilder
            If Not Rows Is Nothing Then
                For Each row As DataRow In Rows.Rows
                    CheckIfAutoAdjustGridFieldExists(row)
                    ' Reuses the existing RecId (the last one if several rows match), so the
                    ' layout keeps its id across saves; only a new layout gets a GUID.
                    RecId = row("RecID").ToString.TrimEnd
                    Sql.Append("Delete From MuClientGridSettings Where RecId= '" & RecId & "' ; ")
                    Sql.Append("Delete from MuClientGridColumns Where RecId = '" & RecId & "' ; ")
                Next
            End If

            If RecId.Length = 0 Then
                RecId = Guid.NewGuid.ToString
            End If

            ' Selecting the column succeeds only if it exists; any exception is taken to mean both
            ' optional columns are missing.
            If TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.Unknown Then
                '--- to avoid having to update current customers, let's find out if the table has an AutoAdjustGrid field, if not, then -- make sure it does before doing updates to this table 
                Try
                    cUtils.AcntDB.ExecuteNonQueryReturnException("Select AutoAdjustGrid from MuClientGridSettings Where RecId='x'")
                    TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.DoesContain
                Catch ex As Exception
                    TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.DoesNotContain
                End Try
            End If

            Sql.Append("Insert Into MuClientGridSettings(RecId, UserID, Description, MenuOption, Screen, GridNumber, FontSize, FrozenCols")
            If TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.DoesContain Then
                Sql.Append(", AutoAdjustGrid, AllowTextToTruncate)")
            Else
                '-- end this insert as we don't have the AutoAdjustGrid fields yet on current customers.
                Sql.Append(")")
            End If

            ' Invariant culture keeps the decimal point a '.', e.g. 8.25 rather than 8,25, which
            ' would add an extra value to the comma-separated list.
            Sql.Append("VALUES('" & RecId & "','" & cUtils.CleanSqlString(cUtils.Connection.UserID.ToUpper) & "','" & cUtils.CleanSqlStringAndRemoveSemicolon(Gs.Description) & "','" & cUtils.CleanSqlString(Gs.MenuOption) & "','" & cUtils.CleanSqlString(Gs.Screen) & "'," & Gs.GridNumber & "," & Gs.FontSize.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & Gs.FrozenColumns)

            If TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.DoesContain Then
                Sql.Append(",'" & If(Gs.AutoAdjustGrid, "Y", "N") & "'")
                Sql.Append(",'" & If(Gs.AllowLongTextToBeTruncated, "Y", "N") & "'")
            End If

            Sql.Append(") ; ")

            Dim SqlPart As String
            For Each ci As GridSettings.ColumnInfo In Gs.ColInfo
                SqlPart = "Insert into MuClientGridColumns(RecId, ColumnName, UserColumnPosition, Width)VALUES('" & RecId.TrimEnd & "','" & cUtils.CleanSqlString(ci.ColumnName) & "'," & ci.UserColumnPosition & "," & ci.Width & ") ; "
                ' Keeps each batch under 9900 characters. With 9800 queued and a 150-character
                ' insert, 9950 > 9900, so the queued batch runs first; the first batch also holds
                ' the deletes and the settings insert.
                If Sql.Length + SqlPart.Length > 9900 Then
                    cUtils.AcntDB.ExecuteNonQuery(Sql.ToString)
                    Sql.Clear()
                End If
                Sql.Append(SqlPart)
            Next

            ' Runs what remains; with no columns this is just the deletes and the settings insert.
            cUtils.AcntDB.ExecuteNonQuery(Sql.ToString)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SaveGridSettingsToDb.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unknown until CheckIfAutoAdjustGridFieldExists or the probe in SaveGridSettingsToDb decides;
    ''' the other two values choose the column lists for reads and inserts.
    ''' </summary>
    Enum TableContainsAutoAdjustGridEnum
        Unknown
        DoesNotContain
        DoesContain
    End Enum

    ''' <summary>
    ''' Key is a MakeKey string. Every matching settings row and its column rows are deleted, with
    ''' one statement pair per row.
    ''' </summary>
    Public Sub RemoveGridLayoutSettingsFromDb(ByVal Key As String)
        Dim Gs As GridSettings = MakeEmptyGsForKey(Key)
        Dim Rows As DataTable
        Dim RecId As String = ""

        Try
            Rows = cUtils.AcntDB.GetDataTable("Select * from MuClientGridSettings Where UserID='" & cUtils.CleanSqlString(cUtils.Connection.UserID.ToUpper) & "' AND Description='" & cUtils.CleanSqlStringAndRemoveSemicolon(Gs.Description) & "' AND MenuOption='" & cUtils.CleanSqlString(Gs.MenuOption) & "' AND Screen='" & cUtils.CleanSqlString(Gs.Screen) & "' AND GridNumber=" & Gs.GridNumber, False)

            If Not Rows Is Nothing Then
                For Each row As DataRow In Rows.Rows
                    CheckIfAutoAdjustGridFieldExists(row)
                    RecId = CStr(row("RecID"))
                    cUtils.AcntDB.ExecuteNonQuery("Delete From MuClientGridSettings Where RecId= '" & RecId & "' ; Delete from MuClientGridColumns Where RecId = '" & RecId & "'")
                Next
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in RemoveGridLayoutSettingsFromDb.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The queries use Select *, so the DataTable's columns mirror the table's; only the first call
    ''' decides.
    ''' </summary>
    Private Sub CheckIfAutoAdjustGridFieldExists(Row As DataRow)
        If TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.Unknown Then
            If Row.Table.Columns.Contains("AutoAdjustGrid") Then
                TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.DoesContain
            Else
                TableContainsAutoAdjustGrid = TableContainsAutoAdjustGridEnum.DoesNotContain
            End If
        End If
    End Sub

    Public Function MakeKey(ByVal MenuOption As String, ByVal Screen As String, ByVal GridNumber As Integer, ByVal Description As String) As String
        ' Example: MakeKey("SYV100", "ORDERS", 2, "Wide") gives "SYV100^ORDERS^2^Wide".
        Return MenuOption & "^" & Screen & "^" & GridNumber.ToString & "^" & Description
    End Function

    Public Function MakeEmptyGsForKey(Key As String) As GridSettings
        ' Reverses MakeKey using only the first four parts. A description containing ^ comes back
        ' cut at that character, and a key with fewer than four parts throws.
        Dim KeyParts() As String = Key.Split(CChar("^"))

        Return New GridSettings With {.MenuOption = KeyParts(0), .Screen = KeyParts(1), .GridNumber = CInt(KeyParts(2)), .Description = KeyParts(3)}
    End Function

    ''' <summary>
    ''' A cache value holds either a settings object to write, or Nothing to mark the key for
    ''' removal.
    ''' </summary>
    Public Class GsCacheEntry
        Public Sub New(GridSettings As GridSettings)
            Gs = GridSettings
        End Sub
        Public SaveIsPending As Boolean = True      '-- Indicates if the change is queued for background saving
        Public Gs As GridSettings
    End Class

    ''' <summary>
    ''' Holds one layout; the string setters trim their input, so assigning Nothing to them throws.
    ''' </summary>
    Public Class GridSettings
        Private mRecId As String
        Private mColumnInfo As New ColumnInfo
        Private mMenuOption As String
        Private mScreen As String
        Private mGridNumber As Integer
        Private mFontSize As Single
        Private mAutoAdjustGrid As Boolean
        Private mAllowLongTextToBeTruncated As Boolean
        Private mFrozenColumns As Integer
        Private mDescription As String = ""

        ''' <summary>
        ''' Recomputed from the current fields, so changing MenuOption, Screen, GridNumber or
        ''' Description changes the cache slot that a later SaveGridSettings uses.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Return MakeKey(mMenuOption, mScreen, mGridNumber, Description)
            End Get
        End Property

        Public Property RecId As String
            Get
                Return mRecId
            End Get
            Set(value As String)
                mRecId = value
            End Set
        End Property

        Public Property ColInfo As ColumnInfo
            Get
                Return mColumnInfo
            End Get
            Set(value As ColumnInfo)
                mColumnInfo = value
            End Set
        End Property

        Public Property MenuOption As String
            Get
                Return mMenuOption
            End Get
            Set(value As String)
                mMenuOption = value.Trim
            End Set
        End Property

        Public Property Screen As String
            Get
                Return mScreen
            End Get
            Set(value As String)
                mScreen = value.Trim
            End Set
        End Property

        Public Property GridNumber As Integer
            Get
                Return mGridNumber
            End Get
            Set(value As Integer)
                mGridNumber = value
            End Set
        End Property

        Public Property FontSize As Single
            Get
                Return mFontSize
            End Get
            Set(value As Single)
                mFontSize = value
            End Set
        End Property

        Public Property AutoAdjustGrid As Boolean
            Get
                Return mAutoAdjustGrid
            End Get
            Set(value As Boolean)
                mAutoAdjustGrid = value
            End Set
        End Property

        Public Property AllowLongTextToBeTruncated As Boolean
            Get
                Return mAllowLongTextToBeTruncated
            End Get
            Set(value As Boolean)
                mAllowLongTextToBeTruncated = value
            End Set
        End Property

        Public Property FrozenColumns As Integer
            Get
                Return mFrozenColumns
            End Get
            Set(value As Integer)
                mFrozenColumns = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return mDescription
            End Get
            Set(value As String)
                mDescription = value.Trim
            End Set
        End Property

        ''' <summary>
        ''' Serves both as the list of columns and as each column's record: AddColumn builds a new
        ''' ColumnInfo and appends it to this list.
        ''' </summary>
        Public Class ColumnInfo : Inherits ArrayList
            Public Function AddColumn(ColumnName As String, UserColumnPosition As Integer, ColumnWidth As Integer) As ColumnInfo
                Dim ci As New ColumnInfo
                With ci
                    .ColumnName = ColumnName
                    .UserColumnPosition = UserColumnPosition
                    .Width = ColumnWidth
                End With
                If Not Me.Contains(ci) Then Me.Add(ci)
            End Function

            Private mColumnName As String
            Private mUserColumnPosition As Integer
            Private mWidth As Integer

            Public Property ColumnName As String
                Get
                    Return mColumnName
                End Get
                Set(value As String)
                    mColumnName = value
                End Set
            End Property

            Public Property UserColumnPosition As Integer
                Get
                    Return mUserColumnPosition
                End Get
                Set(value As Integer)
                    mUserColumnPosition = value
                End Set
            End Property

            Public Property Width As Integer
                Get
                    Return mWidth
                End Get
                Set(value As Integer)
                    mWidth = value
                End Set
            End Property
        End Class
    End Class
End Module

' Loads and saves one user's display and retention settings as key/value rows in the
' MuClientSysSettings table, one row per setting, keyed by the upper-cased user ID. The
' two-argument constructor stores the connections, creates a fresh Settings object and fills it
' with defaults. GetUserSettings then overlays whatever rows the database holds, and
' SaveUserSettings writes everything back. The Settings object, the dirty flag and the connection
' info are Shared, so every instance of this class sees and replaces the same values. Every
' Settings property setter raises the shared dirty flag, and only a successful save or a load
' clears it.
Imports Draderex.Utils.Common
Public Class UserSettingsSavedInDatabaseOnServer
    '********************************************************************************
    'Purpose:   Handles System Settings variables.
    'Assumes:   
    'Effects:   
    '********************************************************************************

    Private oUtils As New cUtils
    Private appDir As New DRADEREXApplicationDirectory


    ''' <summary>
    ''' Replaces the shared Settings for every instance but sets no connections and runs no
    ''' defaults, so the font sizes stay 0 and the widths keep the 200/200/300 set by Settings.New.
    ''' A later SaveUserSettings only logs "Not Saved!", and GetUserSettings fails on the missing
    ''' database connection and reports through its Catch.
    ''' </summary>
    Sub New()
        mUserSettings = New Settings
    End Sub
    ''' <summary>
    ''' Sets only this instance's connection; the shared ConnInfo keeps whatever the two-argument
    ''' constructor last stored.
    ''' </summary>
    Public WriteOnly Property Conn() As Connection
        Set(ByVal value As Connection)
            oConn = value
        End Set
    End Property

    Private oConn As Connection
    ''' <summary>
    ''' Shared across instances, unlike oConn, so ConnInfo reflects the most recently constructed
    ''' instance.
    ''' </summary>
    Private Shared mConnInfo As Connection
    Private mPdbConn As DataPervasive
    ''' <summary>
    ''' Shared, so constructing any instance swaps the settings seen through UserSettings
    ''' everywhere.
    ''' </summary>
    Private Shared mUserSettings As Settings
    ''' <summary>
    ''' Raised by every Settings setter and cleared only by a completed save or by GetUserSettings,
    ''' so it stays True after construction until a load runs.
    ''' </summary>
    Private Shared mNeedToSave As Boolean

    Public Shared ReadOnly Property ConnInfo() As Connection
        Get
            Return mConnInfo
        End Get
    End Property
    Public Shared Property UserSettings() As Settings
        Get
            Return mUserSettings
        End Get
        Set(ByVal value As Settings)
            mUserSettings = value
        End Set
    End Property
    Public Shared Property NeedToSave() As Boolean
        Get
            Return mNeedToSave
        End Get
        Set(ByVal value As Boolean)
            mNeedToSave = value
        End Set
    End Property
    ''' <summary>
    ''' The expected order of use is this constructor, then GetUserSettings, then SaveUserSettings
    ''' when NeedToSave is True.
    ''' </summary>
    Public Sub New(ByVal conn As Connection, ByVal pdbConn As DataPervasive)
        Try
            oConn = conn
            mConnInfo = conn
            mPdbConn = pdbConn

            ' The Settings object must exist before SetupDefaults writes into it. Because
            ' SetupDefaults goes through the property setters, mNeedToSave is True when this
            ' constructor returns.
            mUserSettings = New Settings
            SetupDefaults()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.SystemSettings.New", ex)
        End Try
    End Sub

    '****************************************************************
    ' Description: Write persisted user settings to the database.
    '****************************************************************
    Public Sub SaveUserSettings()
        Try
            Dim quotedUserID As String, insertPrefix As String, insertSuffix As String
            Dim sb As Text.StringBuilder
            ' Saving needs the dirty flag, a database connection and a non-empty user ID. If any
            ' is missing, nothing is written and only a log message is produced.
            If mNeedToSave AndAlso Not mPdbConn Is Nothing AndAlso Not oConn Is Nothing AndAlso oConn.UserID.Length > 0 Then
                ' Single quotes are doubled for the SQL literal, and the ID is upper-cased to
                ' match the lookup in GetUserSettings; for example o'neil becomes O''NEIL.
                quotedUserID = oConn.UserID.ToUpper.Replace("'", "''")
                sb = New Text.StringBuilder

                ' Remove current rows
                ' Insert value for all settings
                insertPrefix = "Insert into MuClientSysSettings Values ('" & quotedUserID & "','"
                ' Each row is written as (user, key, value), which is the column order
                ' GetUserSettings reads back by position. For example: Insert into
                ' MuClientSysSettings Values ('O''NEIL','MenuTabWidth','200') ;
                insertSuffix = "') ; "
                ' The user's existing rows are deleted first in the same batch, so the table ends
                ' up with exactly the sixteen rows appended below and no stale keys.
                sb.Append("Delete from MuClientSysSettings where UserName = '" & quotedUserID & "' ; ")

                sb.Append(insertPrefix & "MenuTabWidth','" & mUserSettings.MenuTabWidth & insertSuffix)
                sb.Append(insertPrefix & "FavoritesTabWidth','" & mUserSettings.FavoritesTabWidth & insertSuffix)
                sb.Append(insertPrefix & "FilesTabWidth','" & mUserSettings.FilesTabWidth & insertSuffix)
                sb.Append(insertPrefix & "StartUpTab','" & mUserSettings.TabToShowOnStartup & insertSuffix)
                sb.Append(insertPrefix & "RetentionDaysInbox','" & mUserSettings.RetentionDaysInbox & insertSuffix)
                sb.Append(insertPrefix & "RetentionDaysDeleted','" & mUserSettings.RetentionDaysDeleted & insertSuffix)
                sb.Append(insertPrefix & "TreeViewFontSize','" & mUserSettings.TreeViewFontSize & insertSuffix)
                sb.Append(insertPrefix & "FavoritesFontSize','" & mUserSettings.FavoritesFontSize & insertSuffix)
                ' Boolean ToString yields True or False, which Convert.ToBoolean parses again on
                ' load.
                sb.Append(insertPrefix & "ShowUnderLineLetters','" & mUserSettings.ShowUnderLineLetters.ToString() & insertSuffix)
                sb.Append(insertPrefix & "DisableDocumentCache','" & mUserSettings.DisableDocumentCache.ToString() & insertSuffix)
                sb.Append(insertPrefix & "RecentItemsToShow','" & mUserSettings.RecentItemsToShow.ToString() & insertSuffix)
                sb.Append(insertPrefix & "RecentDeliveriesToShow','" & mUserSettings.RecentDeliveriesToShow.ToString() & insertSuffix)
                sb.Append(insertPrefix & "HistoryItemsToShow','" & mUserSettings.HistoryItemsToShow.ToString() & insertSuffix)
                sb.Append(insertPrefix & "SizeOfMenuToolbarStatusBar','" & mUserSettings.SizeOfMenuToolbarStatusBar.ToString() & insertSuffix)
                sb.Append(insertPrefix & "SizeOfStandardAutoSizeGridFont','" & mUserSettings.SizeOfStandardAutoSizeGridFont.ToString() & insertSuffix)
                sb.Append(insertPrefix & "UnlockGridAutoSize','" & mUserSettings.UnlockGridAutoSize.ToString() & insertSuffix)

                ' The delete and all sixteen inserts go to the database as one semicolon-separated
                ' command string.
                mPdbConn.ExecuteNonQuery(sb.ToString)
                ' Cleared only after the execute returns. If it throws, the Catch leaves the flag
                ' True, so a later call tries again.
                mNeedToSave = False
            Else
                GarreFenDlg.LogMessage("SystemSettings.SaveSysSettings - Not Saved!")
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("Error saving system settings.", ex)
        Finally
        End Try
    End Sub

    ''**************************************************************
    '' Purpose: Determine if there is any character that is chr(0)
    ''          in the fetched string.
    ''
    '' Inputs:  StringToCheck - pointer to the string
    ''
    '' Returns: '' if chr(0) is not present, string just before this
    ''      character if present. 
    ''
    ''**************************************************************
    Private Function GetValidString(ByVal StringToCheck As String) As String
        ' Starts empty, so a string whose first character is Chr(0) yields an empty result.
        Dim sLine As String = ""
        Dim ArrText As Char()
        Dim i As Integer
        Try
            If StringToCheck Is Nothing Then
                Return String.Empty
            End If
            ' To Char Array
            ArrText = StringToCheck.ToCharArray()

            ' Loop through the string
            For i = 0 To ArrText.Length - 1
                ' Characters are copied until the first Chr(0) and everything after it is dropped.
                ' For example "abc" & Chr(0) & "def" gives "abc", and a string with no Chr(0)
                ' comes back whole.
                If Asc(ArrText(i)) <> 0 Then
                    sLine = sLine & ArrText(i)
                Else
                    Exit For
                End If
            Next

            ' Return the string
            Return sLine
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetValidString.", ex)
        End Try

    End Function

    '****************************************************************
    ' Description: Gets the value (if any) from the database and loads
    '   into mUserSetting.
    '****************************************************************
    Public Sub GetUserSettings()

        Try
            Dim dt As DataTable
            Dim s As String
            ' The user ID is upper-cased and quote-doubled exactly as in SaveUserSettings, so rows
            ' written there are found here.
            dt = mPdbConn.GetDataTable("Select * from MuClientSysSettings Where UserName = '" & oConn.UserID.ToUpper.Replace("'", "''") & "'", False)
            ' set defaults just in case
            mUserSettings.RecentDeliveriesToShow = 10
            mUserSettings.RecentItemsToShow = 10
            mUserSettings.HistoryItemsToShow = 10

            ' When no table comes back, the current values, from SetupDefaults plus the three
            ' counts above, stay in place.
            If Not dt Is Nothing Then
                ' there are returned values from the database. Assign values into mUserSetting variable
                For Each dRow As DataRow In dt.Rows
                    ' Rows are read by position: column 1 is the key and column 2 the value,
                    ' matching the insert order in SaveUserSettings. Trailing spaces are trimmed
                    ' from both, and a key matching no Case is ignored.
                    s = dRow(2).ToString.TrimEnd
                    Select Case dRow(1).ToString.TrimEnd
                        Case "MenuTabWidth"
                            ' The string is implicitly converted to Integer here with no local
                            ' Try. A non-numeric value throws to the outer Catch, which skips the
                            ' remaining rows and leaves mNeedToSave as it was.
                            mUserSettings.MenuTabWidth = s

                        Case "FavoritesTabWidth"
                            mUserSettings.FavoritesTabWidth = s

                        Case "FilesTabWidth"
                            mUserSettings.FilesTabWidth = s

                        Case "StartUpTab"
                            mUserSettings.TabToShowOnStartup = s

                        Case "RetentionDaysInbox"
                            Try
                                ' An unparsable or overflowing value falls back to 45, the same as
                                ' the SetupDefaults retention value.
                                mUserSettings.RetentionDaysInbox = Convert.ToInt32(s)
                            Catch ex As Exception
                                mUserSettings.RetentionDaysInbox = 45
                            End Try

                        Case "RetentionDaysDeleted"
                            Try
                                mUserSettings.RetentionDaysDeleted = Convert.ToInt32(s)
                            Catch ex As Exception
                                mUserSettings.RetentionDaysDeleted = 45
                            End Try

                        Case "TreeViewFontSize"
                            Try
                                mUserSettings.TreeViewFontSize = Convert.ToSingle(s)
                            Catch ex As Exception
                                ' The fallback is a fixed 8.25, not the size SetupDefaults took
                                ' from the menu font.
                                mUserSettings.TreeViewFontSize = 8.25
                            End Try

                        Case "FavoritesFontSize"
                            Try
                                mUserSettings.FavoritesFontSize = Convert.ToSingle(s)
                            Catch ex As Exception
                                mUserSettings.FavoritesFontSize = 8.25
                            End Try

                        Case "ShowUnderLineLetters"
                            Try
                                ' Defaults in SetupDefaults to True, but an unparsable stored
                                ' value falls back to False here.
                                mUserSettings.ShowUnderLineLetters = Convert.ToBoolean(s)
                            Catch ex As Exception
                                mUserSettings.ShowUnderLineLetters = False
                            End Try

                        Case "DisableDocumentCache"
                            Try
                                mUserSettings.DisableDocumentCache = Convert.ToBoolean(s)
                            Catch ex As Exception
                                mUserSettings.DisableDocumentCache = False
                            End Try

                        Case "RecentItemsToShow"
                            Try
                                mUserSettings.RecentItemsToShow = Convert.ToInt32(s)
                            Catch ex As Exception
                                mUserSettings.RecentItemsToShow = 10
                            End Try

                        Case "RecentDeliveriesToShow"
                            Try
                                mUserSettings.RecentDeliveriesToShow = Convert.ToInt32(s)
                            Catch ex As Exception
                                mUserSettings.RecentDeliveriesToShow = 10
                            End Try

                        Case "HistoryItemsToShow"
                            Try
                                mUserSettings.HistoryItemsToShow = Convert.ToInt32(s)
                            Catch ex As Exception
                                mUserSettings.HistoryItemsToShow = 10
                            End Try

                        Case "SizeOfMenuToolbarStatusBar"
                            Try
                                ' With no fallback value, a bad entry leaves whatever the property
                                ' already held, which is 0 unless set earlier.
                                mUserSettings.SizeOfMenuToolbarStatusBar = Convert.ToSingle(s)
                            Catch ex As Exception
                                ' Use the defaults already in the setting
                            End Try

                        Case "SizeOfStandardAutoSizeGridFont"
                            Try
                                mUserSettings.SizeOfStandardAutoSizeGridFont = Convert.ToSingle(s)
                            Catch ex As Exception
                                ' Use the defaults already in the setting
                            End Try

                        Case "UnlockGridAutoSize"
                            Try
                                mUserSettings.UnlockGridAutoSize = Convert.ToBoolean(s)
                            Catch ex As Exception
                                ' Use the defaults already in the setting
                            End Try

                    End Select
                Next
            End If
            ' The setters above raised the flag, so it is cleared to mark the loaded values as
            ' matching the database. This also runs when no table came back.
            mNeedToSave = False
        Catch ex As Exception
            GarreFenDlg.ShowError("Error getting system settings.", ex)
        End Try
    End Sub

    '****************************************************************
    ' Description: This are setup when there is no user settings in the database
    '****************************************************************
    Private Sub SetupDefaults()

        Try
            ' Defaults depend on cUtils.MenuFontIndex; only an index greater than 0 takes sizes
            ' from FontInfoList.
            Dim nwInfo As NetworkInformation = NetworkInformation.LocalComputer
            Dim charwidth As Integer
            With mUserSettings
                .TabToShowOnStartup = 0
                .RetentionDaysInbox = 45
                .RetentionDaysDeleted = 45
                .ShowUnderLineLetters = True

                ' Widths scale with the font's character width. For example a width of 7 gives
                ' menu and favorites tabs of 210 and a files tab of 700.
                If cUtils.MenuFontIndex > 0 Then
                    .TreeViewFontSize = FontInfoList(cUtils.MenuFontIndex).RegFontNL.Size
                    .FavoritesFontSize = .TreeViewFontSize
                    'Create an average charwidth in pixels for converting the fontSize to a tab width
                    charwidth = FontInfoList(cUtils.MenuFontIndex).CharSizeL.Width
                    .MenuTabWidth = charwidth * 30
                    .FavoritesTabWidth = charwidth * 30
                    .FilesTabWidth = charwidth * 100
                Else
                    .MenuTabWidth = 400
                    .FavoritesTabWidth = 400
                    .FilesTabWidth = 600
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("Error setting defaults", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Holds the values of one user's settings. Every public setter also sets the outer class's
    ''' shared mNeedToSave, because a nested class can reach its container's private shared fields.
    ''' </summary>
    Public Class Settings
        ''' <summary>
        ''' The DataSet gets its single SysSettings table in the constructor below, which builds six
        ''' typed columns.
        ''' </summary>
        Private mDs As DataSet = New DataSet
        Private mMenuTabWidth As Integer
        Private mFavoritesTabWidth As Integer
        Private mFilesTabWidth As Integer
        Private mTabToShowOnStartup As Integer
        Private mRetentionDaysInbox As Integer
        Private mRetentionDaysDeleted As Integer
        Private mSessionName As String = ""

        Private mTreeViewFontSize As Single
        Private mFavoritesFontSize As Single

        Private mShowUnderLineLetters As Boolean
        Private mDisableDocumentCache As Boolean

        Private mRecentItemsToShow As Integer
        Private mRecentDeliveriesToShow As Integer
        Private mHistoryItemsToShow As Integer
        Private mSizeOfMenuToolbarStatusBar As Single
        Private mSizeOfStandardAutoSizeGridFont As Single
        Private mUnlockGridAutoSize As Boolean

        Property DS() As DataSet
            Get
                Return mDs
            End Get
            Set(ByVal Value As DataSet)
                mDs = Value
            End Set
        End Property

        '****************************************************************
        '  Description: Creates a new instance
        '****************************************************************
        Sub New()
            Try
                ' These are written to the fields directly rather than through the properties, so
                ' creating a Settings does not mark it dirty.
                mMenuTabWidth = 200
                mFavoritesTabWidth = 200
                mFilesTabWidth = 300

                ' Create a new DataSet table in the DataSet
                Dim table As New DataTable("SysSettings")
                Dim col As DataColumn

                ' Create the columns (fields)
                table.MinimumCapacity = 100

                ' Makes string comparisons within this table ignore case.
                table.CaseSensitive = False

                col = New DataColumn("MenuTabWidth")
                col.DataType = System.Type.GetType("System.String")
                table.Columns.Add(col)
                col = New DataColumn("FavoritesTabWidth")
                col.DataType = System.Type.GetType("System.String")
                table.Columns.Add(col)
                col = New DataColumn("FilesTabWidth")
                col.DataType = System.Type.GetType("System.String")
                table.Columns.Add(col)
                ' Named TabToShow, not the TabToShowOnStartup key used by SaveUserSettings and
                ' GetUserSettings.
                col = New DataColumn("TabToShow")
                col.DataType = System.Type.GetType("System.Int32")
                table.Columns.Add(col)
                col = New DataColumn("RetentionDaysInbox")
                col.DataType = System.Type.GetType("System.Int32")
                table.Columns.Add(col)
                col = New DataColumn("RetentionDaysDeleted")
                col.DataType = System.Type.GetType("System.Int32")
                table.Columns.Add(col)
                DS.Tables.Add(table)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in Utils.Settings.New", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Assigning a value, even an unchanged one, marks the settings as needing a save.
        ''' </summary>
        Public Property MenuTabWidth() As Integer
            Get
                Return mMenuTabWidth
            End Get
            Set(ByVal Value As Integer)
                mMenuTabWidth = Value
                mNeedToSave = True
            End Set
        End Property

        Public Property FavoritesTabWidth() As Integer
            Get
                Return mFavoritesTabWidth
            End Get
            Set(ByVal Value As Integer)
                mFavoritesTabWidth = Value
                mNeedToSave = True
            End Set
        End Property

        Public Property FilesTabWidth() As Integer
            Get
                Return mFilesTabWidth
            End Get
            Set(ByVal Value As Integer)
                mFilesTabWidth = Value
                mNeedToSave = True
            End Set
        End Property

        Public Property TabToShowOnStartup() As Integer
            Get
                Return mTabToShowOnStartup
            End Get
            Set(ByVal Value As Integer)
                mTabToShowOnStartup = Value
                mNeedToSave = True
            End Set
        End Property

        Public Property RetentionDaysInbox() As Integer
            Get
                Return mRetentionDaysInbox
            End Get
            Set(ByVal Value As Integer)
                mRetentionDaysInbox = Value
                mNeedToSave = True
            End Set
        End Property
        Public Property RetentionDaysDeleted() As Integer
            Get
                Return mRetentionDaysDeleted
            End Get
            Set(ByVal Value As Integer)
                mRetentionDaysDeleted = Value
                mNeedToSave = True
            End Set
        End Property

        ''' <summary>
        ''' Marks the settings dirty like the others, but it is not among the keys SaveUserSettings
        ''' writes or GetUserSettings reads, so it is not persisted.
        ''' </summary>
        Public Property SessionName() As String
            Get
                Return mSessionName
            End Get
            Set(ByVal Value As String)
                mSessionName = Value
                mNeedToSave = True
            End Set
        End Property

        Public Property TreeViewFontSize() As Single
            Get
                Return mTreeViewFontSize
            End Get
            Set(ByVal value As Single)
                mTreeViewFontSize = value
                mNeedToSave = True
            End Set
        End Property
        Public Property FavoritesFontSize() As Single
            Get
                Return mFavoritesFontSize
            End Get
            Set(ByVal value As Single)
                mFavoritesFontSize = value
                mNeedToSave = True
            End Set
        End Property

        Public Property ShowUnderLineLetters() As Boolean
            Get
                Return mShowUnderLineLetters
            End Get
            Set(ByVal value As Boolean)
                mShowUnderLineLetters = value
                mNeedToSave = True
            End Set
        End Property

        Public Property DisableDocumentCache() As Boolean
            Get
                Return mDisableDocumentCache
            End Get
            Set(ByVal value As Boolean)
                mDisableDocumentCache = value
                mNeedToSave = True
            End Set
        End Property

        Public Property RecentItemsToShow() As Integer
            Get
                Return mRecentItemsToShow
            End Get
            Set(ByVal value As Integer)
                mRecentItemsToShow = value
                mNeedToSave = True
            End Set
        End Property

        Public Property RecentDeliveriesToShow() As Integer
            Get
                Return mRecentDeliveriesToShow
            End Get
            Set(ByVal value As Integer)
                mRecentDeliveriesToShow = value
                mNeedToSave = True
            End Set
        End Property

        Public Property HistoryItemsToShow() As Integer
            Get
                Return mHistoryItemsToShow
            End Get
            Set(ByVal value As Integer)
                mHistoryItemsToShow = value
                mNeedToSave = True
            End Set
        End Property

        ''' <summary>
        ''' This value and the next two have no fallback in GetUserSettings. A bad stored value
        ''' leaves whatever they already held.
        ''' </summary>
        Public Property SizeOfMenuToolbarStatusBar() As Single
            Get
                Return mSizeOfMenuToolbarStatusBar
            End Get
            Set(ByVal value As Single)
                mSizeOfMenuToolbarStatusBar = value
                mNeedToSave = True
            End Set
        End Property

        Public Property SizeOfStandardAutoSizeGridFont() As Single
            Get
                Return mSizeOfStandardAutoSizeGridFont
            End Get
            Set(ByVal value As Single)
                mSizeOfStandardAutoSizeGridFont = value
                mNeedToSave = True
            End Set
        End Property

        ''' <summary>
        ''' Stored as True or False through ToString, and parsed back with Convert.ToBoolean on
        ''' load.
        ''' </summary>
        Public Property UnlockGridAutoSize() As Boolean
            Get
                Return mUnlockGridAutoSize
            End Get
            Set(ByVal value As Boolean)
                mUnlockGridAutoSize = value
                mNeedToSave = True
            End Set
        End Property

    End Class

End Class

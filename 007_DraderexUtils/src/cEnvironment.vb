' Keeps one user's application settings and colour scheme, and saves them in an XML-backed DataSet
' and in small text scheme files. The constructor builds the SystemSettings, MainAppSettings,
' UserSchemes, UserSchemesDetail and UserSchemeFiles tables with default rows and copies those
' defaults into the private fields. GetAppSettings then records company, user and server and
' builds the folder tree. It merges the user's Schemes.xml over the defaults, copies
' MainAppSettings row 0 into the fields, loads colours from a scheme file into the inherited
' colour properties, and raises UpdateMainAppSettings. WriteMainAppSettings goes the other way: it
' copies the fields back into row 0 and writes the whole DataSet with its schema. Colours are kept
' in tables and files as Win32 integers through ColorTranslator.
Option Explicit On

Imports System.Drawing.ColorTranslator
Imports System.IO
Imports Draderex.Utils.GarreFenDlg

''' <summary>
''' Settings object for one user session. It fills the scheme colour properties it inherits from
''' scheme files, mirrors every other setting between private fields and DataSet tables, and
''' supports shallow cloning and disposal of its DataSet.
''' </summary>
<CLSCompliant(True)> Public Class cEnvironment
  Inherits cSchemeDetail
  Implements IDisposable
  Implements ICloneable

  Private mTimerWriteAttemptsCount As Integer

  ''' <summary>
  ''' Raised by UpdateMainAppChanges, which GetAppSettings calls as its last step once the fields
  ''' and scheme colours are loaded; handlers get this instance so they can read the new values.
  ''' UpdateModuleSettings, UpdateRetentionRules and UpdateShowUnderLineLetters are raised the same
  ''' way by their own public Update methods, which this class itself never calls.
  ''' </summary>
  Public Event UpdateMainAppSettings(ByVal oEnv As cEnvironment)
  Public Event UpdateModuleSettings(ByVal oEnv As cEnvironment)
  Public Event InsertChanged(ByVal insOn As Boolean)
  Public Event UpdateRetentionRules(ByVal oEnv As cEnvironment)
  Public Event UpdateShowUnderLineLetters(ByVal oEnv As cEnvironment)

  ''' <summary>
  ''' Supplies the root folder under which CreateDraderexDirectories builds the Users tree.
  ''' CreateMainAppSettings also reads it, so the constructor creates it before building the
  ''' DataSet.
  ''' </summary>
  Private appPath As DRADEREXApplicationDirectory
  ''' <summary>
  ''' Process-wide slot behind currentEnvironmentSettings; this class only stores and returns it and
  ''' never fills it itself.
  ''' </summary>
  Private Shared mCurrentEnvironmentSettings As cEnvironment
  ''' <summary>
  ''' Holds every settings table and is what WriteMainAppSettings serialises to Schemes.xml; a clone
  ''' made by Clone shares this same DataSet.
  ''' </summary>
  Private mDS As DataSet
  Private mSchemeFile As String
  Private mDefaultScheme As Boolean
  Private mSchemeName As String
  ''' <summary>
  ''' Path of &lt;root&gt;\Users\&lt;user&gt;\Schemes.xml. It stays Nothing until
  ''' CreateDraderexDirectories runs, and WriteMainAppSettings does nothing while it is Nothing.
  ''' </summary>
  Private mSchemesXmlFile As String
  ''' <summary>
  ''' GetAppSettings declares a local with this same name, so the stream it opens and closes is that
  ''' local and not this field.
  ''' </summary>
  Private mSchemesXmlStream As FileStream

  Private mTreeViewWidth As Double
  Private mActiveForeColor As Color
  Private mActiveBackColor As Color
  Private mLoadedForeColor As Color
  Private mLoadedBackColor As Color
  Private mTreeForeColor As Color
  Private mTreeBackColor As Color

  Private mShowMenuTree As Boolean
  Private mShowToolBar As Boolean
  Private mShowStatusBar As Boolean
  Private mShowFavorites As Boolean
  Private mShowHelp As Boolean
  Private mUseSelectWizard As Boolean
  Private mHelpWindowHeight As Double
  Private mShowTime As Boolean
  Private mShowDate As Boolean
  Private mSelectOn As Boolean
  Private mArrowTab As Boolean
  Private mAutoTab As Boolean
  ''' <summary>
  ''' InsertStartUpMode is the persisted value; InsertMode is the live value and is never written to
  ''' Schemes.xml. Setting InsertStartUpMode through its property also resets InsertMode.
  ''' </summary>
  Private mInsertStartUpMode As Boolean
  Private mInsertMode As Boolean

  Private mServerName As String
  Private mCompanyName As String
  Private mUserName As String
  Private mChildFormWidth As Integer
  Private mChildFormHeight As Integer
  Private mScreenResHeight As Integer
  Private mScreenResWidth As Integer
  Private mAllowBeeping As Boolean

  ''' <summary>
  ''' Shared by all instances. Every trace LogMessage call in this class is gated on it, and the
  ''' TraceEnabled instance property reads and writes this same value.
  ''' </summary>
  Public Shared gTraceEnabled As Boolean

  ''' <summary>
  ''' CreateMainAppSettings sets these to 0.1 for left and top and 0.8 for width and height, so the
  ''' values are fractions rather than numbers from 0 to 100.
  ''' </summary>
  Private mMdiWindowLeftPercent As Double
  Private mMdiWindowTopPercent As Double
  Private mMdiWindowWidthPercent As Double
  Private mMdiWindowHeightPercent As Double
  Private mMdiWindowState As FormWindowState

  ''' <summary>
  ''' These four sizes get no value before CreateMainAppSettings stores them, so a new DataSet holds
  ''' 0 for each until Schemes.xml supplies another value.
  ''' </summary>
  Private mSizeOfMenuToolbarStatusBar As Single
  Private mSizeOfStandardAutoSizeGridFont As Single
  Private mTreeViewFontSize As Single
  Private mFavoritesFontSize As Single
  Private mAutoFullScreenWasForcedOn As Boolean
  Private mStartInAutoFullScreenMode As Boolean
  Private mDataSourcePath As String
  Private mInboxPath As String
  Private mUsersPath As String


  Private mResources As Resources

  Private mMapPlusKeyToTabKey As Boolean

  Private mRetentionRulesInbox As Integer
  Private mRetentionRulesDeleted As Integer

  Private mShowUnderLineLetters As Boolean

  Private mDisableDocumentCache As Boolean

  Private mRecentItemsToShow As Integer
  Private mRecentDeliveriesToShow As Integer
  Private mHistoryItemsToShow As Integer
  ''' <summary>
  ''' Set here and not in CreateMainAppSettings. No table column holds them, so every new instance
  ''' starts at 5 and 100.
  ''' </summary>
  Private mMinimumItemsToShow As Integer = 5
  Private mMaximumItemsToShow As Integer = 100
  Private mShowKeyboardIcon As Boolean = True
  Private mShowKeyboardOnFieldTouch As Boolean = True


  ''' <summary>
  ''' Shared property with no locking; whichever instance was last assigned is returned to all
  ''' callers.
  ''' </summary>
  Public Shared Property currentEnvironmentSettings() As cEnvironment
    Get
      Return mCurrentEnvironmentSettings
    End Get
    Set(ByVal value As cEnvironment)
      mCurrentEnvironmentSettings = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the live DataSet and not a copy, so callers that edit its tables change what
  ''' WriteMainAppSettings will save.
  ''' </summary>
  Public ReadOnly Property DS() As DataSet
    Get
      Return mDS
    End Get
  End Property
  Public Property SchemeFile() As String
    Get
      Return Me.mSchemeFile
    End Get
    Set(ByVal value As String)
      Me.mSchemeFile = value
    End Set
  End Property
  Public Property DefaultScheme() As Boolean
    Get
      Return Me.mDefaultScheme
    End Get
    Set(ByVal value As Boolean)
      Me.mDefaultScheme = value
    End Set
  End Property
  Public Property SchemeName() As String
    Get
      Return Me.mSchemeName
    End Get
    Set(ByVal value As String)
      Me.mSchemeName = value
    End Set
  End Property
  Public Property SchemesXmlFile() As String
    Get
      Return Me.mSchemesXmlFile
    End Get
    Set(ByVal value As String)
      Me.mSchemesXmlFile = value
    End Set
  End Property

  Public Property TreeViewWidth() As Double
    Get
      Return Me.mTreeViewWidth
    End Get
    Set(ByVal value As Double)
      Me.mTreeViewWidth = value
    End Set
  End Property

  Public Property ActiveForeColor() As Color
    Get
      Return Me.mActiveForeColor
    End Get
    Set(ByVal value As Color)
      Me.mActiveForeColor = value
    End Set
  End Property
  Public Property ActiveBackColor() As Color
    Get
      Return Me.mActiveBackColor
    End Get
    Set(ByVal value As Color)
      Me.mActiveBackColor = value
    End Set
  End Property
  Public Property LoadedForeColor() As Color
    Get
      Return Me.mLoadedForeColor
    End Get
    Set(ByVal value As Color)
      Me.mLoadedForeColor = value
    End Set
  End Property
  Public Property LoadedBackColor() As Color
    Get
      Return Me.mLoadedBackColor
    End Get
    Set(ByVal value As Color)
      Me.mLoadedBackColor = value
    End Set
  End Property
  Public Property TreeForeColor() As Color
    Get
      Return Me.mTreeForeColor
    End Get
    Set(ByVal value As Color)
      Me.mTreeForeColor = value
    End Set
  End Property
  Public Property TreeBackColor() As Color
    Get
      Return Me.mTreeBackColor
    End Get
    Set(ByVal value As Color)
      Me.mTreeBackColor = value
    End Set
  End Property

  Public Property ShowMenuTree() As Boolean
    Get
      Return Me.mShowMenuTree
    End Get
    Set(ByVal value As Boolean)
      mShowMenuTree = value
    End Set
  End Property

  Public Property ShowToolbar() As Boolean
    Get
      Return Me.mShowToolBar
    End Get
    Set(ByVal value As Boolean)
      mShowToolBar = value
    End Set
  End Property

  Public Property ShowStatusBar() As Boolean
    Get
      Return Me.mShowStatusBar
    End Get
    Set(ByVal value As Boolean)
      mShowStatusBar = value
    End Set
  End Property

  Public Property ShowFavorites() As Boolean
    Get
      Return Me.mShowFavorites
    End Get
    Set(ByVal value As Boolean)
      mShowFavorites = value
    End Set
  End Property
  Public Property ShowHelp() As Boolean
    Get
      Return Me.mShowHelp
    End Get
    Set(ByVal value As Boolean)
      mShowHelp = value
    End Set
  End Property

  Public Property UseSelectWizard() As Boolean
    Get
      Return mUseSelectWizard
    End Get
    Set(ByVal value As Boolean)
      mUseSelectWizard = value
    End Set
  End Property

  Public Property HelpWindowHeight() As Double
    Get
      Return Me.mHelpWindowHeight
    End Get
    Set(ByVal value As Double)
      mHelpWindowHeight = value
    End Set
  End Property
  Public Property ShowTime() As Boolean
    Get
      Return Me.mShowTime
    End Get
    Set(ByVal value As Boolean)
      mShowTime = value
    End Set
  End Property
  Public Property ShowDate() As Boolean
    Get
      Return Me.mShowDate
    End Get
    Set(ByVal value As Boolean)
      mShowDate = value
    End Set
  End Property
  Public Property SelectOn() As Boolean
    Get
      Return Me.mSelectOn
    End Get
    Set(ByVal value As Boolean)
      mSelectOn = value
    End Set
  End Property
  Public Property ArrowTab() As Boolean
    Get
      Return Me.mArrowTab
    End Get
    Set(ByVal value As Boolean)
      mArrowTab = value
    End Set
  End Property
  Public Property AutoTab() As Boolean
    Get
      Return Me.mAutoTab
    End Get
    Set(ByVal value As Boolean)
      mAutoTab = value
    End Set
  End Property

  Public Property InsertStartUpMode() As Boolean
    Get
      Return Me.mInsertStartUpMode
    End Get
    Set(ByVal value As Boolean)
      mInsertStartUpMode = value
      ' Keeps the live mode in step with the start-up mode, so assigning the start-up value also
      ' switches insert mode at once. GetAppSettings writes the field directly and so skips this
      ' step.
      mInsertMode = mInsertStartUpMode
    End Set
  End Property
  Public Property InsertMode() As Boolean
    Get
      Return Me.mInsertMode
    End Get
    Set(ByVal value As Boolean)
      mInsertMode = value
    End Set
  End Property

  Public Property ServerName() As String
    Get
      Return mServerName
    End Get
    Set(ByVal value As String)
      mServerName = value
    End Set
  End Property
  Public Property CompanyName() As String
    Get
      Return mCompanyName
    End Get
    Set(ByVal value As String)
      mCompanyName = value
    End Set
  End Property
  Public Property UserName() As String
    Get
      Return mUserName
    End Get
    Set(ByVal value As String)
      mUserName = value
    End Set
  End Property
  Public Property ChildFormWidth() As Integer
    Get
      Return mChildFormWidth
    End Get
    Set(ByVal value As Integer)
      mChildFormWidth = value
    End Set
  End Property
  Public Property ChildFormHeight() As Integer
    Get
      Return mChildFormHeight
    End Get
    Set(ByVal value As Integer)
      mChildFormHeight = value
    End Set
  End Property

  Public WriteOnly Property ScreenResHeight() As Integer
    Set(ByVal value As Integer)
      mScreenResHeight = value
    End Set
  End Property
  Public WriteOnly Property ScreenResWidth() As Integer
    Set(ByVal value As Integer)
      mScreenResWidth = value
    End Set
  End Property

  Public Property AllowBeeping() As Boolean
    Get
      Return mAllowBeeping
    End Get
    Set(ByVal value As Boolean)
      mAllowBeeping = value
    End Set
  End Property
  ''' <summary>
  ''' Instance property over a Shared field: setting it on one instance turns tracing on or off for
  ''' every instance.
  ''' </summary>
  Public Property TraceEnabled() As Boolean
    Get
      Return gTraceEnabled
    End Get
    Set(ByVal value As Boolean)
      gTraceEnabled = value
    End Set
  End Property

  Public Property MdiWindowLeftPercent() As Double
    Get
      Return Me.mMdiWindowLeftPercent
    End Get
    Set(ByVal value As Double)
      Me.mMdiWindowLeftPercent = value
    End Set
  End Property

  Public Property MdiWindowTopPercent() As Double
    Get
      Return Me.mMdiWindowTopPercent
    End Get
    Set(ByVal value As Double)
      Me.mMdiWindowTopPercent = value
    End Set
  End Property

  Public Property MdiWindowWidthPercent() As Double
    Get
      Return Me.mMdiWindowWidthPercent
    End Get
    Set(ByVal value As Double)
      Me.mMdiWindowWidthPercent = value
    End Set
  End Property

  Public Property MdiWindowHeightPercent() As Double
    Get
      Return Me.mMdiWindowHeightPercent
    End Get
    Set(ByVal value As Double)
      Me.mMdiWindowHeightPercent = value
    End Set
  End Property

  Public Property MdiWindowState() As FormWindowState
    Get
      Return Me.mMdiWindowState
    End Get
    Set(ByVal value As FormWindowState)
      Me.mMdiWindowState = value
    End Set
  End Property

  Public Property SizeOfMenuToolbarStatusBar() As Single
    Get
      Return Me.mSizeOfMenuToolbarStatusBar
    End Get
    Set(ByVal value As Single)
      Me.mSizeOfMenuToolbarStatusBar = value
    End Set
  End Property

  Public Property SizeOfStandardAutoSizeGridFont() As Single
    Get
      Return Me.mSizeOfStandardAutoSizeGridFont
    End Get
    Set(ByVal value As Single)
      mSizeOfStandardAutoSizeGridFont = value
    End Set
  End Property

  Public Property TreeViewFontSize() As Single
    Get
      Return Me.mTreeViewFontSize
    End Get
    Set(ByVal value As Single)
      mTreeViewFontSize = value
    End Set
  End Property

  Public Property FavoritesFontSize() As Single
    Get
      Return Me.mFavoritesFontSize
    End Get
    Set(ByVal value As Single)
      mFavoritesFontSize = value
    End Set
  End Property

  Public Property AutoFullScreenWasForcedOn() As Boolean
    Get
      Return Me.mAutoFullScreenWasForcedOn
    End Get
    Set(ByVal value As Boolean)
      mAutoFullScreenWasForcedOn = value
    End Set
  End Property

  Public Property StartInAutoFullScreenMode() As Boolean
    Get
      Return Me.mStartInAutoFullScreenMode
    End Get
    Set(ByVal value As Boolean)
      mStartInAutoFullScreenMode = value
    End Set
  End Property

  Public Property DataSourcePath() As String
    Get
      Return Me.mDataSourcePath
    End Get
    Set(ByVal value As String)
      Me.mDataSourcePath = value
    End Set
  End Property

  Public Property InboxPath() As String
    Get
      Return Me.mInboxPath
    End Get
    Set(ByVal value As String)
      Me.mInboxPath = value
    End Set
  End Property

  Public Property UsersPath() As String
    Get
      Return mUsersPath
    End Get
    Set(ByVal value As String)
      mUsersPath = value
    End Set
  End Property

  Public Property Resources() As Resources
    Get
      Return mResources
    End Get
    Set(ByVal value As Resources)
      mResources = value
    End Set
  End Property

  Public Property MapPlusKeyToTabKey() As Boolean
    Get
      Return mMapPlusKeyToTabKey
    End Get
    Set(ByVal value As Boolean)
      mMapPlusKeyToTabKey = value
    End Set
  End Property
  Public Property RetentionRulesInbox() As Integer
    Get
      Return mRetentionRulesInbox
    End Get
    Set(ByVal value As Integer)
      mRetentionRulesInbox = value
    End Set
  End Property

  Public Property RetentionRulesDeleted() As Integer
    Get
      Return mRetentionRulesDeleted
    End Get
    Set(ByVal value As Integer)
      mRetentionRulesDeleted = value
    End Set
  End Property
  Public Property ShowUnderLineLetters() As Boolean
    Get
      Return mShowUnderLineLetters
    End Get
    Set(ByVal value As Boolean)
      mShowUnderLineLetters = value
    End Set
  End Property

  Public Property DisableDocumentCache() As Boolean
    Get
      Return mDisableDocumentCache
    End Get
    Set(ByVal value As Boolean)
      Me.mDisableDocumentCache = value
    End Set
  End Property
  Public Property RecentItemsToShow() As Integer
    Get
      Return Me.mRecentItemsToShow
    End Get
    Set(ByVal value As Integer)
      Me.mRecentItemsToShow = value
    End Set
  End Property

  Public Property RecentDeliveriesToShow() As Integer
    Get
      Return Me.mRecentDeliveriesToShow
    End Get
    Set(ByVal value As Integer)
      Me.mRecentDeliveriesToShow = value
    End Set
  End Property
  Public Property HistoryItemsToShow() As Integer
    Get
      Return Me.mHistoryItemsToShow
    End Get
    Set(ByVal value As Integer)
      Me.mHistoryItemsToShow = value
    End Set
  End Property
  Public Property MinimumItemsToShow() As Integer
    Get
      Return mMinimumItemsToShow
    End Get
    Set(ByVal value As Integer)
      mMinimumItemsToShow = value
    End Set
  End Property
  Public Property MaximumItemsToShow() As Integer
    Get
      Return mMaximumItemsToShow
    End Get
    Set(ByVal value As Integer)
      mMaximumItemsToShow = value
    End Set
  End Property
  ''' <summary>
  ''' Show on-Screen keyboard icon in status bar
  ''' </summary>
  Public Property ShowKeyboardIcon() As Boolean
    Get
      Return mShowKeyboardIcon
    End Get
    Set(ByVal value As Boolean)
      mShowKeyboardIcon = value
    End Set
  End Property
  ''' <summary>
  ''' Show On-screen keyboard on touch of text box
  ''' </summary>
  Public Property ShowKeyboardOnFieldTouch() As Boolean
    Get
      Return mShowKeyboardOnFieldTouch
    End Get
    Set(value As Boolean)
      mShowKeyboardOnFieldTouch = value
    End Set
  End Property
  ''' <summary>
  ''' appPath must exist before CreateDataSet, because CreateMainAppSettings builds the default
  ''' DataSourcePath from appPath.Directory. Company, user and server are still Nothing here;
  ''' GetAppSettings supplies them later.
  ''' </summary>
  Public Sub New()
    mDS = New DataSet
    appPath = New DRADEREXApplicationDirectory
    CreateDataSet()
  End Sub
  ''' <summary>
  ''' GetAppSettings calls this at its end. Callers can also call it after changing properties so
  ''' listeners re-read this instance.
  ''' </summary>
  Public Sub UpdateMainAppChanges()
    RaiseEvent UpdateMainAppSettings(Me)
  End Sub
  Public Sub UpdateModuleChanges()
    RaiseEvent UpdateModuleSettings(Me)
  End Sub
  Public Sub UpdateDeliveryRetentionRules()
    RaiseEvent UpdateRetentionRules(Me)
  End Sub
  Public Sub UpdateShowUnderLineKeys()
    RaiseEvent UpdateShowUnderLineLetters(Me)
  End Sub
  ''' <summary>
  ''' Order matters: the three builders must create the tables before the relation links
  ''' UserSchemes.SchemeID to UserSchemesDetail.SchemeID. An exception is shown to the user and not
  ''' rethrown, so the constructor still completes with whatever tables were built.
  ''' </summary>
  Private Sub CreateDataSet()

    Try
      CreateSystemSettings()
      CreateMainAppSettings()
      CreateDraderexDefaultUserScheme()

      ' A relation added without a name is named Relation1, Relation2 and so on, so this test
      ' stops a second identical relation from being added to a DataSet that already has one.
      If Not mDS.Relations.Contains("Relation1") Then
        mDS.Relations.Add(mDS.Tables("UserSchemes").Columns("SchemeID"), _
          mDS.Tables("UserSchemesDetail").Columns("SchemeID"))
        ' Nested makes WriteXml put each detail row inside its parent scheme element in
        ' Schemes.xml. Other methods reach this relation as Relations(0), so it must stay the
        ' first relation added.
        mDS.Relations(0).Nested = True
      End If

    Catch ex As Exception
      ShowError("An error occurred in Environment.cEnvironment.CreateDataSet.", ex)
    Finally

    End Try
  End Sub

  ''' <summary>
  ''' Must be called with the session's identity before the settings are used. It stores company,
  ''' user and server, builds the folders, merges Schemes.xml if present, copies MainAppSettings row
  ''' 0 into the fields, loads the scheme colours and raises UpdateMainAppSettings. Errors are
  ''' reported through LogMessage or ShowError and are never rethrown.
  ''' </summary>
  Public Sub GetAppSettings(ByVal companyName As String, ByVal userName As String, _
                            ByVal serverName As String)
    ' A local that hides the field of the same name; the Finally block closes this local.
    Dim mSchemesXmlStream As FileStream = Nothing
    Dim reader As TextReader = Nothing
    Dim xmlDS As DataSet = New DataSet
    Dim badSchemes As DataColumn() = New Data.DataColumn(15) {}

    Try

      If gTraceEnabled Then LogMessage("In cEnvironment:GetAppSettings")

      mCompanyName = companyName
      mUserName = userName
      mServerName = serverName

      ' CreateDraderexDirectories builds mSchemesXmlFile from mUserName, so the names must be
      ' assigned first and the directories created before the File.Exists test below. Otherwise
      ' the path is still Nothing or belongs to the previous user.
      CreateDraderexDirectories()

      ' When the user has no Schemes.xml yet, the defaults built by the constructor are used
      ' unchanged.
      If File.Exists(mSchemesXmlFile) Then
        Dim retries As Integer = 0
        ' Retries the open while another process holds the file. Each failure waits 200 ms and the
        ' tenth failure throws, so the method waits at most nine sleeps, about 1.8 seconds, before
        ' giving up. FileShare.Read lets other readers open the file at the same time.
        Do While reader Is Nothing
          Try
            mSchemesXmlStream = _
              New FileStream( _
              mSchemesXmlFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            reader = New StreamReader(mSchemesXmlStream)
          Catch ex As Exception
            retries = retries + 1
            If retries < 10 Then
              Threading.Thread.Sleep(200)
            Else
              Throw New Exception( _
              "Could not open StreamReader. " & _
              "The specific error is " & ex.ToString)
            End If
          End Try
        Loop

        Try
          ' ReadSchema rebuilds the saved tables and column types in a separate DataSet, and
          ' UpdateDataSet copies only the values across. The columns built by the constructor
          ' therefore stay in place even when the file's layout differs.
          xmlDS.ReadXml(reader, XmlReadMode.ReadSchema)
          UpdateDataSet(xmlDS)
        Catch ex As Xml.XmlException
          LogMessage( _
          "An XmlException occurred reading the xml file '" _
          & mSchemesXmlFile & "'. " & ex.Message)
        Catch ex As Exception
          LogMessage( _
          "An error occurred reading the xml file '" _
          & mSchemesXmlFile & "'. " & ex.Message)
        End Try
      End If

      'No longer use colors defined in Schemes.xml - Not needed anymore.
      'Data gets updated in Scheme.xml but application uses DRADEREXDefault.DraderexESF
      mDS.Tables("UserSchemesDetail").Rows(0)("colorBgForm") = &HC8C8C8
      mDS.Tables("UserSchemesDetail").Rows(0)("colorBgpanel") = &HF0F0F0
      mDS.Tables("UserSchemesDetail").Rows(0)("ColorBgKeyable") = &HD5E2C2

      ' Every column read here was created without a type, so the values are strings such as
      ' "True" or "722" and CInt, CDbl, CBool and CSng parse them. A DBNull value makes a
      ' conversion throw, which the outer handler reports. DataSourcePath is not read back,
      ' because CreateDraderexDirectories has already set it.
      With mDS.Tables("MainAppSettings")
        With .Rows(0)
          mChildFormWidth = CInt(.Item("ChildFormWidth"))
          mChildFormHeight = CInt(.Item("ChildFormHeight"))
          mTreeViewWidth = CDbl(.Item("TreeViewWidth"))
          ' FromWin32 turns the stored Win32 colour integer back into a Color;
          ' WriteMainAppSettings stores colours with ToWin32, so the two must stay paired.
          mTreeBackColor = FromWin32(CType(.Item("TreeBackColor"), Integer))
          mTreeForeColor = FromWin32(CType(.Item("TreeForeColor"), Integer))
          mActiveBackColor = FromWin32(CInt(.Item("TreeActiveBackColor")))
          mActiveForeColor = FromWin32(CInt(.Item("TreeActiveForeColor")))
          mLoadedBackColor = FromWin32(CType(.Item("TreeLoadedBackColor"), Integer))
          mLoadedForeColor = FromWin32(CType(.Item("TreeLoadedForeColor"), Integer))
          mShowStatusBar = CBool(.Item("ShowStatusBar"))
          mShowToolBar = CBool(.Item("ShowToolBar"))
          mShowMenuTree = CBool(.Item("ShowMenuTree"))
          mShowFavorites = CBool(.Item("ShowFavorites"))
          mUseSelectWizard = CBool(.Item("UseSelectWizard"))
          mShowHelp = CBool(.Item("ShowHelp"))
          mHelpWindowHeight = CDbl(.Item("HelpWindowHeight"))
          mShowTime = CBool(.Item("ShowTime"))
          mShowDate = CBool(.Item("ShowDate"))
          mArrowTab = CBool(.Item("ArrowTab"))
          mAutoTab = CBool(.Item("AutoTab"))
          mMapPlusKeyToTabKey = CBool(.Item("MapPlusKeyToTabKey"))
          ' Assigned to the field and not through the property, so InsertMode keeps its current
          ' value here.
          mInsertStartUpMode = CBool(.Item("InsertStartUpMode"))
          mSelectOn = CBool(.Item("SelectMode"))
          mAllowBeeping = CBool(.Item("AllowBeep"))
          mMdiWindowLeftPercent = CDbl(.Item("MdiWindowLeftPercent"))
          mMdiWindowTopPercent = CDbl(.Item("MdiWindowTopPercent"))
          mMdiWindowWidthPercent = CDbl(.Item("MdiWindowWidthPercent"))
          mMdiWindowHeightPercent = CDbl(.Item("MdiWindowHeightPercent"))
          mShowKeyboardIcon = CBool(.Item("ShowKeyboardIcon"))
          mShowKeyboardOnFieldTouch = CBool(.Item("ShowKeyboardOnFieldTouch"))
          mSizeOfMenuToolbarStatusBar = CSng(.Item("SizeOfMenuToolbarStatusBar"))
          mSizeOfStandardAutoSizeGridFont = CSng(.Item("SizeOfStandardAutoSizeGridFont"))
          mTreeViewFontSize = CSng(.Item("TreeViewFontSize"))
          mFavoritesFontSize = CSng(.Item("FavoritesFontSize"))
          mStartInAutoFullScreenMode = CBool(.Item("StartInAutoFullScreenMode"))
          mAutoFullScreenWasForcedOn = CBool(.Item("AutoFullScreenWasForcedOn"))
          ' The stored state is matched by name. Any text other than Normal, Minimized or
          ' Maximized leaves mMdiWindowState as it was, which after construction is Normal.
          Dim windowState As String = CStr(.Item("MdiWindowState"))
          Select Case windowState
            Case Is = "Normal"
              mMdiWindowState = FormWindowState.Normal
            Case Is = "Minimized"
              mMdiWindowState = FormWindowState.Minimized
            Case Is = "Maximized"
              mMdiWindowState = FormWindowState.Maximized
          End Select
        End With
      End With

      ' The default scheme file in the startup folder is written from the built-in scheme row when
      ' it is absent, so FindDefaultSchemeFile has a fallback to load.
      If Not File.Exists(Application.StartupPath & "\DraderexDefault.DraderexESF") Then CreateDraderexDefaultSchemeFile()
      ' Loads the colours into the inherited scheme properties before listeners are told, so
      ' handlers of UpdateMainAppSettings see the colours chosen for this company and user.
      FindDefaultSchemeFile()
      UpdateMainAppChanges()

      ' Only the merged values in mDS are kept; the staging DataSet is discarded.
      xmlDS.Dispose()
      xmlDS = Nothing

    Catch ex As Exception
      ' A sharing violation on Schemes.xml is only logged, so start-up goes on quietly with
      ' whatever was loaded so far; other errors are shown to the user.
      If ex.Message.StartsWith("The process cannot access the file") Then
        LogMessage("cEnvironment.GetAppSettings - couldn't access the Schemes.xml file. " & ex.Message)
      Else
        ShowError("An error occurred setting up the Environment settings.", ex)
      End If
    Finally
      ' Closing the reader also closes the stream under it; the second Close on the stream is then
      ' harmless.
      If reader IsNot Nothing Then reader.Close()
      If mSchemesXmlStream IsNot Nothing Then mSchemesXmlStream.Close()
      If gTraceEnabled Then LogMessage("Leave cEnvironment:GetAppSettings")
    End Try

  End Sub
  ''' <summary>
  ''' Writes a scheme file only for the first UserSchemes row whose Scheme is DraderexDefault, compared
  ''' without regard to case. The file is named after that row's Scheme value and placed in the
  ''' startup folder. When no row matches, nothing is written and no error is raised.
  ''' </summary>
  Private Sub CreateDraderexDefaultSchemeFile()
    Try
      For Each userSchemesRow As DataRow In mDS.Tables("UserSchemes").Rows
        If userSchemesRow IsNot Nothing _
        AndAlso userSchemesRow("Scheme").ToString.ToUpper = "DRADEREXDEFAULT" Then
          ' Relations(0) is the SchemeID relation from CreateDataSet. The first child row supplies
          ' the colours; a scheme with no detail rows makes the index throw, and the handler below
          ' shows that error.
          Dim tempChildRows As DataRow() = userSchemesRow.GetChildRows(mDS.Relations(0))
          Dim schemeDetailRow As DataRow = tempChildRows(0)

          ' A separate instance carries the colours into WriteEnvironmentSettingsFile. Its
          ' constructor builds its own DataSet, and its company and user values are not written to
          ' the file.
          Dim env As New cEnvironment
          With env
            .CompanyName = "DRADEREXDefault"
            .UserName = "DRADEREXDefault"
            .DefaultScheme = CBool(userSchemesRow.Item("DefaultScheme"))
            ' Column lookup by name ignores case, so ColorFGUnderLine finds the ColorFGUnderline
            ' column created in CreateDraderexDefaultUserScheme. CInt parses the colour stored
            ' there as a string.
            .ColorBgForm = FromWin32(CInt(schemeDetailRow.Item("ColorBgForm")))
            .ColorBgPanel = FromWin32(CInt(schemeDetailRow.Item("ColorBgPanel")))
            .ColorFGFieldHeadings = FromWin32(CInt(schemeDetailRow.Item("ColorFGFieldHeadings")))
            .ColorFGUnderLine = FromWin32(CInt(schemeDetailRow.Item("ColorFGUnderLine")))
            .ColorFGLines = FromWin32(CInt(schemeDetailRow.Item("ColorFGLines")))
            .ColorFgNonKeyable = FromWin32(CInt(schemeDetailRow.Item("ColorFGNonKeyable")))
            .ColorBgKeyable = FromWin32(CInt(schemeDetailRow.Item("ColorBgKeyable")))
            .ColorFgKeyable = FromWin32(CInt(schemeDetailRow.Item("ColorFgKeyable")))
            .ColorBgError = FromWin32(CInt(schemeDetailRow.Item("ColorBgError")))
            .ColorFgError = FromWin32(CInt(schemeDetailRow.Item("ColorFgError")))
            .ColorBgMessage = FromWin32(CInt(schemeDetailRow.Item("ColorBgMessage")))
            .ColorFgMessage = FromWin32(CInt(schemeDetailRow.Item("ColorFgMessage")))
            .ColorBgFKeys = FromWin32(CInt(schemeDetailRow.Item("ColorBgFKeys")))
            .ColorFgFKeys = FromWin32(CInt(schemeDetailRow.Item("ColorFgFkeys")))
            .ColorBGGrid = FromWin32(CInt(schemeDetailRow.Item("ColorBGGrid")))
            .ColorFGGridLines = FromWin32(CInt(schemeDetailRow.Item("ColorFGGridLines")))
            .ColorBGGRidFixed = FromWin32(CInt(schemeDetailRow.Item("ColorBGGridHeading")))
            .ColorFGGridFixed = FromWin32(CInt(schemeDetailRow.Item("ColorFGGridHeading")))
          End With
          ' For the built-in row the name is DraderexDefault, which gives
          ' <startup>\DraderexDefault.DraderexESF, the same file that GetAppSettings and
          ' LoadDefaultSchemeFile look for.
          WriteEnvironmentSettingsFile(Application.StartupPath & "\" & userSchemesRow.Item("Scheme") & ".DraderexESF",
          env.CompanyName, env.UserName, CBool(userSchemesRow.Item("DefaultScheme")), env)
          Exit For
        End If
      Next
    Catch ex As Exception
      ShowError("An error occurred in CreateDraderexDefaultSchemeFile.", ex)
    Finally

    End Try
  End Sub
  ''' <summary>
  ''' Writes a 19-line text file: a header line, then the 18 scheme colours of env as Win32
  ''' integers, one per line, in a fixed order. SchemeName is the full file path. Company, User and
  ''' DefaultScheme are accepted but not written. LoadDefaultSchemeFile reads the lines back by
  ''' position, so the two orders must change together.
  ''' </summary>
  Public Sub WriteEnvironmentSettingsFile(ByVal SchemeName As String, ByVal Company As String, ByVal User As String, _
                                          ByVal DefaultScheme As Boolean, ByVal env As cEnvironment)
    Dim fs As FileStream = Nothing
    Dim sw As StreamWriter = Nothing
    Try
      ' FileMode.Create replaces any existing file of that name; FileShare.Read lets others read
      ' it while it is being written.
      fs = New FileStream(SchemeName, FileMode.Create, FileAccess.Write, FileShare.Read)
      sw = New StreamWriter(fs)
      ' The header text is never checked on load; LoadDefaultSchemeFile just skips the first line.
      sw.WriteLine("DRADEREX Environment Settings file.")
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorBgForm))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorBgPanel))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFGFieldHeadings))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFGUnderLine))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFGLines))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFgNonKeyable))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorBgKeyable))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFgKeyable))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorBgError))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFgError))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorBgMessage))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFgMessage))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorBgFKeys))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFgFKeys))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorBGGrid))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFGGridLines))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorBGGRidFixed))
      sw.WriteLine(ColorTranslator.ToWin32(env.ColorFGGridFixed))
    Catch ex As Exception
      ' Errors are shown and not rethrown, so a caller cannot tell whether the file was written.
      ShowError("An error occurred in WriteEnvironmentSettingsFile.", ex)
    Finally
      If sw IsNot Nothing Then sw.Close()
      If fs IsNot Nothing Then fs.Close()
    End Try
  End Sub
  ''' <summary>
  ''' Lookup order is the current company and user's row, then the DRADEREXDefault row, then a
  ''' freshly created default file. Only the file-name part of the stored path is used, and it is
  ''' always resolved in the startup folder.
  ''' </summary>
  Private Sub FindDefaultSchemeFile()
    Dim drs As DataRow()
    Dim dt As DataTable
    Dim foundDefaultSchemeFileName As String

    Try
      dt = mDS.Tables("UserSchemeFiles")
      ' Single quotes are doubled because DataTable.Select takes an expression with quoted
      ' literals; a company named A'B becomes 'A''B'. Only the first matching row is used.
      drs = dt.Select("Company = '" & Replace(mCompanyName, "'", "''") & "' And UserName = '" & Replace(mUserName, "'", "''") & "'")
      If drs.Length > 0 Then
        foundDefaultSchemeFileName = CStr(drs(0).Item("SchemeFile"))
      Else
        drs = dt.Select("Company = 'DRADEREXDefault' And UserName = 'DRADEREXDefault'")
        If drs.Length > 0 Then
          foundDefaultSchemeFileName = CStr(drs(0).Item("SchemeFile"))
        Else
          ' Reached when neither the user's row nor the DRADEREXDefault row exists. The file name
          ' stays Nothing, so the branch below loads the default file just written.
          CreateDraderexDefaultSchemeFile()
        End If
      End If

      If foundDefaultSchemeFileName IsNot Nothing Then
        ' Path.GetFileName drops any folder stored in the row, so a path saved on another machine
        ' or install still resolves to the startup folder. If the first load returns False, the
        ' default scheme file is loaded instead.
        If Not LoadDefaultSchemeFile(Application.StartupPath & "\" & Path.GetFileName(foundDefaultSchemeFileName)) Then LoadDefaultSchemeFile(Application.StartupPath & "\DraderexDefault.DraderexESF")
      Else
        LoadDefaultSchemeFile(Application.StartupPath & "\DraderexDefault.DraderexESF")
      End If

    Catch ex As Exception
      ShowError("An error occurred in LoadDefaultSchemeFile.", ex)
    Finally

    End Try
  End Sub
  ''' <summary>
  ''' Reads a scheme file into the inherited colour properties and returns True only when all 18
  ''' colours were parsed. On any error it shows the error and returns False, the function's default
  ''' value. A missing file falls back to the default file, which is created first if it is missing
  ''' too. A file that cannot be parsed is renamed aside.
  ''' </summary>
  Friend Function LoadDefaultSchemeFile(ByVal SchemeFileName As String) As Boolean
    Dim fs As FileStream = Nothing
    Dim sr As StreamReader = Nothing
    Dim line As String

    Try
      Try
        fs = New FileStream(SchemeFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
      Catch exFnf As FileNotFoundException
        Try
          fs = New FileStream(Application.StartupPath & "\DraderexDefault.DraderexESF", FileMode.Open, FileAccess.Read, FileShare.Read)
          ' The requested file is gone, so its UserSchemeFiles row is dropped from the in-memory
          ' table; the change reaches disk only with the next WriteMainAppSettings. The default
          ' file is read instead, and the function can still return True.
          DeleteSchemeFileFromXml(UserName, CompanyName, SchemeFileName)
        Catch exFnf1 As FileNotFoundException
          ' Neither file exists, so the default file is written from the built-in scheme row and
          ' then opened. If that write failed, this open throws FileNotFoundException and the
          ' outer handler reports it.
          CreateDraderexDefaultSchemeFile()
          fs = New FileStream(Application.StartupPath & "\DraderexDefault.DraderexESF", FileMode.Open, FileAccess.Read, FileShare.Read)
        End Try
      End Try

      sr = New StreamReader(fs)
      Try
        ' The first line is the header and is skipped; the next 18 lines must follow the order
        ' WriteEnvironmentSettingsFile uses.
        line = sr.ReadLine
        ColorBgForm = FromWin32(CInt(sr.ReadLine))
        ColorBgPanel = FromWin32(CInt(sr.ReadLine))
        ColorFGFieldHeadings = FromWin32(CInt(sr.ReadLine))
        ColorFGUnderLine = FromWin32(CInt(sr.ReadLine))
        ColorFGLines = FromWin32(CInt(sr.ReadLine))
        ColorFgNonKeyable = FromWin32(CInt(sr.ReadLine))
        ColorBgKeyable = FromWin32(CInt(sr.ReadLine))
        ColorFgKeyable = FromWin32(CInt(sr.ReadLine))
        ColorBgError = FromWin32(CInt(sr.ReadLine))
        ColorFgError = FromWin32(CInt(sr.ReadLine))
        ColorBgMessage = FromWin32(CInt(sr.ReadLine))
        ColorFgMessage = FromWin32(CInt(sr.ReadLine))
        ColorBgFKeys = FromWin32(CInt(sr.ReadLine))
        ColorFgFKeys = FromWin32(CInt(sr.ReadLine))
        ColorBGGrid = FromWin32(CInt(sr.ReadLine))
        ColorFGGridLines = FromWin32(CInt(sr.ReadLine))
        ColorBGGRidFixed = FromWin32(CInt(sr.ReadLine))
        ColorFGGridFixed = FromWin32(CInt(sr.ReadLine))
      Catch ex As Exception
        ' Both handles are closed first because the delete below fails while this process still
        ' holds the file open. Setting them to Nothing stops the Finally block from closing them
        ' again.
        If sr IsNot Nothing Then
          sr.Close()
          sr = Nothing
        End If
        If fs IsNot Nothing Then
          fs.Close()
          fs = Nothing
        End If
        ' Removes the mapping so the next lookup no longer points at the bad file; the row matches
        ' only if it holds this exact path string.
        DeleteSchemeFileFromXml(mUserName, mCompanyName, SchemeFileName)
        File.Copy(SchemeFileName, SchemeFileName & "-corrupt", True)
        File.Delete(SchemeFileName)
        Throw New Exception("An error occurred reading the file. The file may be corrupt and has been renamed to '" & SchemeFileName & "-corrupt'.")
      End Try
      ' Reached only after all 18 colours were parsed; the Finally block still closes both
      ' handles.
      Return True
    Catch ex As FileNotFoundException
      ShowError("An error occurred in LoadDefaultSchemeFile. The Schem File '" & SchemeFileName & "' is missing.", ex)
    Catch ex As Exception
      ShowError("An error occurred in LoadDefaultSchemeFile. The Schem File '" & SchemeFileName & "' failed to load.", ex)
    Finally
      If sr IsNot Nothing Then sr.Close()
      If fs IsNot Nothing Then fs.Close()
    End Try

  End Function

  ''' <summary>
  ''' Removes at most one UserSchemeFiles row whose user, company and file all match exactly. An
  ''' empty or Nothing argument makes it do nothing. Only mDS changes; the file on disk stays as it
  ''' is until WriteMainAppSettings saves it.
  ''' </summary>
  Public Sub DeleteSchemeFileFromXml(ByVal UserName As String, ByVal Company As String, ByVal FileName As String)
    Dim drs As DataRow()
    Dim dt As DataTable

    Try
      If String.IsNullOrEmpty(UserName) Then Exit Sub
      If String.IsNullOrEmpty(Company) Then Exit Sub
      If String.IsNullOrEmpty(FileName) Then Exit Sub

      dt = mDS.Tables("UserSchemeFiles")
      drs = dt.Select(
        "UserName='" & Replace(UserName, "'", "''") & "' And Company = '" _
        & Replace(Company, "'", "''") & "' And SchemeFile = '" & Replace(FileName, "'", "''") & "'")
      ' When several rows match, only the first is removed.
      If drs.Length > 0 AndAlso drs(0) IsNot Nothing Then
        dt.Rows.Remove(drs(0))
      End If

    Catch ex As Exception
      ShowError("An error occurred in DeleteSchemeFileFromXml.", ex)
    Finally

    End Try
  End Sub

  ''' <summary>
  ''' Merges the tables read from Schemes.xml into mDS without replacing mDS's columns. In keyed
  ''' tables a row with the same primary key is overwritten column by column, and any other row is
  ''' appended. Single-row settings tables take the values of the XML's first row. Tables absent
  ''' from the XML keep their defaults.
  ''' </summary>
  Private Sub UpdateDataSet(ByVal xmlDS As DataSet)
    Dim thisDt As DataTable
    Dim xmlDt As DataTable
    Dim thisDataColumn As DataColumn
    Dim xmlDataColumn As DataColumn
    Dim thisRow As DataRow
    Dim xmlRow As DataRow

    Try
      For Each thisDt In mDS.Tables
        ' Tables(name) returns Nothing when the XML has no table of that name, and each branch
        ' tests for that before reading.
        xmlDt = xmlDS.Tables(thisDt.TableName)
        Select Case thisDt.TableName
          Case "UserSchemes"
            If Not xmlDt Is Nothing Then
              For Each xmlRow In xmlDt.Rows
                ' Example: the constructor created SchemeID 1. If the XML holds SchemeIDs 1 and 2,
                ' row 1 is overwritten in place and row 2 is appended, so the built-in scheme is
                ' replaced by the saved one and not duplicated.
                thisRow = thisDt.Rows.Find((xmlRow.Item("SchemeID")))
                If Not thisRow Is Nothing Then
                  Try
                    ' The whole column loop sits in one Try. A column missing from the XML row
                    ' throws, which stops the copy of the remaining columns of that row, and the
                    ' error is ignored.
                    For Each thisDataColumn In thisDt.Columns
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Next
                  Catch
                  End Try
                Else
                  thisRow = thisDt.NewRow
                  Try
                    For Each thisDataColumn In thisDt.Columns
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Next
                  Catch
                  End Try
                  ' The new row is added even when some columns were not copied, so it can hold
                  ' default or DBNull values in those columns.
                  thisDt.Rows.Add(thisRow)
                End If
              Next
            End If
          Case "UserSchemesDetail"
            If Not xmlDt Is Nothing Then
              For Each xmlRow In xmlDt.Rows
                thisRow = thisDt.Rows.Find((xmlRow.Item("SchemeDetailID")))
                If Not thisRow Is Nothing Then
                  Try
                    For Each thisDataColumn In thisDt.Columns
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Next
                  Catch
                  End Try
                Else
                  thisRow = thisDt.NewRow
                  Try
                    For Each thisDataColumn In thisDt.Columns
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Next
                  Catch
                  End Try
                  thisDt.Rows.Add(thisRow)
                End If
              Next
            End If
          Case "ToolBarButtons"
            If Not xmlDt Is Nothing Then
              For Each xmlRow In xmlDt.Rows
                Try
                  ' Find throws ArgumentException when the table has no primary key; here that
                  ' exception is caught and ignored.
                  thisRow = thisDt.Rows.Find((xmlRow.Item("RowID")))
                Catch exArg As ArgumentException
                End Try
                If Not thisRow Is Nothing Then
                  Try
                    For Each thisDataColumn In thisDt.Columns
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Next
                  Catch ex As Exception
                  End Try
                Else
                  thisRow = thisDt.NewRow
                  Try
                    For Each thisDataColumn In thisDt.Columns
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Next
                  Catch ex As Exception
                  End Try
                  thisDt.Rows.Add(thisRow)
                End If
              Next
            End If
          Case "UserSchemeFiles"
            If Not xmlDt Is Nothing Then
              For Each xmlRow In xmlDt.Rows
                ' The constructor's DRADEREXDefault row has RowID 1, so a saved row with RowID 1
                ' overwrites it.
                thisRow = thisDt.Rows.Find((xmlRow.Item("RowID")))
                If Not thisRow Is Nothing Then
                  Try
                    For Each thisDataColumn In thisDt.Columns
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Next
                  Catch
                  End Try
                Else
                  thisRow = thisDt.NewRow
                  Try
                    For Each thisDataColumn In thisDt.Columns
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Next
                  Catch
                  End Try
                  thisDt.Rows.Add(thisRow)
                End If
              Next
            End If
          Case Else
            If Not xmlDt Is Nothing Then
              If xmlDt.Rows.Count > 0 Then
                ' Covers the single-row tables such as SystemSettings and MainAppSettings. The
                ' first XML row is copied into every existing row, each column in its own Try, so
                ' a column the file lacks leaves only that one default in place. Example: a file
                ' without ShowKeyboardIcon keeps the constructor's True while the other columns
                ' take the saved values.
                xmlRow = xmlDt.Rows(0)
                For Each thisRow In thisDt.Rows
                  For Each thisDataColumn In thisDt.Columns
                    Try
                      thisRow.Item(thisDataColumn.ColumnName) = xmlRow(thisDataColumn.ColumnName)
                    Catch ex As Exception
                    End Try
                  Next
                Next
              End If
            End If
        End Select

        ' Marks the merged rows as unchanged, so the merge itself is not recorded as pending
        ' edits.
        thisDt.AcceptChanges()

      Next

    Catch ex As Exception
      ShowError("An error occurred in Environment.cEnvironment.UpdateDataSet.", ex)
    Finally

    End Try

  End Sub

  ''' <summary>
  ''' Copies the fields into MainAppSettings row 0 and writes the whole DataSet, schema included, to
  ''' Schemes.xml. Does nothing until CreateDraderexDirectories has set the file path. InsertMode is
  ''' not saved; only its start-up value is.
  ''' </summary>
  Public Sub WriteMainAppSettings()
    Dim fs As FileStream = Nothing
    Dim tr As TextWriter = Nothing

    Try
      If gTraceEnabled Then LogMessage("In cEnvironment:WriteMainAppSettings")

      If mSchemesXmlFile Is Nothing Then Exit Sub

      Dim dt As DataTable
      dt = mDS.Tables("MainAppSettings")

      If Not dt Is Nothing Then
        ' Assumes the constructor's row exists. It mirrors the reads in GetAppSettings column for
        ' column, with colours converted by ToWin32. DataSourcePath is also saved here, although
        ' GetAppSettings does not read it back.
        With dt.Rows(0)
          .Item("TreeViewWidth") = mTreeViewWidth
          .Item("ShowDate") = mShowDate
          .Item("ShowTime") = mShowTime
          .Item("ShowStatusBar") = mShowStatusBar
          .Item("ShowToolBar") = mShowToolBar
          .Item("ShowMenuTree") = mShowMenuTree
          .Item("ShowFavorites") = mShowFavorites
          .Item("ShowHelp") = mShowHelp
          .Item("UseSelectWizard") = mUseSelectWizard
          .Item("HelpWindowHeight") = mHelpWindowHeight
          .Item("TreeBackColor") = ToWin32(mTreeBackColor)
          .Item("TreeForeColor") = ToWin32(mTreeForeColor)
          .Item("TreeActiveForeColor") = ToWin32(mActiveForeColor)
          .Item("TreeActiveBackColor") = ToWin32(mActiveBackColor)
          .Item("TreeLoadedForeColor") = ToWin32(mLoadedForeColor)
          .Item("TreeLoadedBackColor") = ToWin32(mLoadedBackColor)
          .Item("ArrowTab") = mArrowTab
          .Item("AutoTab") = mAutoTab
          .Item("SelectMode") = mSelectOn
          .Item("InsertStartUpMode") = mInsertStartUpMode
          .Item("MapPlusKeyToTabKey") = mMapPlusKeyToTabKey
          .Item("AllowBeep") = mAllowBeeping
          .Item("ChildFormWidth") = mChildFormWidth
          .Item("ChildFormHeight") = mChildFormHeight
          .Item("MdiWindowLeftPercent") = mMdiWindowLeftPercent
          .Item("MdiWindowTopPercent") = mMdiWindowTopPercent
          .Item("MdiWindowWidthPercent") = mMdiWindowWidthPercent
          .Item("MdiWindowHeightPercent") = mMdiWindowHeightPercent
          ' The enum goes into an untyped string column; GetAppSettings expects one of the names
          ' Normal, Minimized or Maximized when it reads the value back.
          .Item("MdiWindowState") = mMdiWindowState
          .Item("DataSourcePath") = mDataSourcePath
          .Item("ShowKeyboardIcon") = mShowKeyboardIcon
          .Item("ShowKeyboardOnFieldTouch") = mShowKeyboardOnFieldTouch
          .Item("SizeOfMenuToolbarStatusBar") = mSizeOfMenuToolbarStatusBar
          .Item("SizeOfStandardAutoSizeGridFont") = mSizeOfStandardAutoSizeGridFont
          .Item("TreeViewFontSize") = mTreeViewFontSize
          .Item("FavoritesFontSize") = mFavoritesFontSize
          .Item("StartInAutoFullScreenMode") = mStartInAutoFullScreenMode
          .Item("AutoFullScreenWasForcedOn") = mAutoFullScreenWasForcedOn

        End With
      End If

      ' Same retry pattern as the read in GetAppSettings: up to ten attempts 200 ms apart, then an
      ' exception that is shown to the user. FileShare.None keeps readers out until the writer
      ' closes, and FileMode.Create truncates the old file.
      Dim retries As Integer = 0
      Do While tr Is Nothing
        Try
          fs = New FileStream(mSchemesXmlFile, FileMode.Create, FileAccess.Write, FileShare.None)
          tr = New StreamWriter(fs)
        Catch ex As Exception
          retries = retries + 1
          If retries < 10 Then
            Threading.Thread.Sleep(200)
          Else
            Throw New Exception("Could not open StreamWriter. " & vbNewLine & " The specific error was " & ex.ToString)
          End If
        End Try
      Loop

      ' WriteSchema stores the table and column definitions with the data, so GetAppSettings can
      ' read the file back with XmlReadMode.ReadSchema.
      mDS.WriteXml(tr, XmlWriteMode.WriteSchema)

    Catch ex As Exception
      ShowError("An error occurred in cEnvironment.WriteMainAppSettings.", ex)
    Finally
      If Not tr Is Nothing Then tr.Close()
      If Not fs Is Nothing Then fs.Close()
      If gTraceEnabled Then LogMessage("Leave cEnvironment:WriteMainAppSettings")
    End Try

  End Sub
  ''' <summary>
  ''' Adds the SystemSettings table when absent and appends one row with empty ModulePath and
  ''' ReportPath. RowID is an auto-increment key seeded at 1, so on a new DataSet that row gets
  ''' RowID 1.
  ''' </summary>
  Private Sub CreateSystemSettings()
    Dim cols(2) As DataColumn
    Dim row As DataRow
    Dim dt As DataTable

    Try
      If gTraceEnabled Then LogMessage("In cEnvironment:CreateSystemSettings")

      cols = New DataColumn(2) {}
      dt = New DataTable("SystemSettings")

      ' The new DataTable only carries the name until this test; if mDS already has the table,
      ' that existing table receives the row instead.
      If Not mDS.Tables.Contains(dt.TableName) Then
        cols(0) = New DataColumn("ModulePath")
        cols(1) = New DataColumn("ReportPath")
        cols(2) = New DataColumn("RowID")
        dt.Columns.AddRange(cols)
        mDS.Tables.Add(dt)
        cols = New DataColumn(1) {}
        cols(0) = mDS.Tables("SystemSettings").Columns("RowID")
        ' Making the untyped RowID auto-increment turns it into an Int32 column whose values start
        ' at 1.
        cols(0).AutoIncrement = True
        cols(0).AutoIncrementSeed = 1
        mDS.Tables("SystemSettings").PrimaryKey = cols
      Else
        dt = mDS.Tables(dt.TableName)
      End If

      row = dt.NewRow
      row.Item("ModulePath") = ""
      row.Item("ReportPath") = ""
      dt.Rows.Add(row)

    Catch ex As Exception
      ShowError("An error occurred in Environment.cEnvironment.CreateSystemSettings.", ex)
    Finally
      If gTraceEnabled Then LogMessage("Leave cEnvironment:CreateSystemSettings")
    End Try

  End Sub

  ''' <summary>
  ''' Adds the MainAppSettings table when absent, sets the default field values and appends one row
  ''' holding those defaults. GetAppSettings later reads this row back, after the merge from
  ''' Schemes.xml has overwritten it column by column.
  ''' </summary>
  Private Sub CreateMainAppSettings()
    Dim cols(40) As DataColumn
    Dim row As DataRow
    Dim dt As DataTable

    Try
      If gTraceEnabled Then LogMessage("In cEnvironment:CreateMainAppSettings")

      cols = New DataColumn(40) {}

      dt = New DataTable("MainAppSettings")

      If Not mDS.Tables.Contains(dt.TableName) Then
        cols(1) = New DataColumn("ShowDate")
        cols(2) = New DataColumn("ShowTime")
        cols(3) = New DataColumn("ShowStatusBar")
        cols(4) = New DataColumn("ShowToolbar")
        cols(5) = New DataColumn("TreeViewWidth")
        cols(6) = New DataColumn("TreeBackColor")
        cols(7) = New DataColumn("TreeForeColor")
        cols(8) = New DataColumn("TreeActiveForeColor")
        cols(9) = New DataColumn("TreeActiveBackColor")
        cols(10) = New DataColumn("TreeLoadedForeColor")
        cols(11) = New DataColumn("TreeLoadedBackColor")
        cols(12) = New DataColumn("ArrowTab")
        cols(13) = New DataColumn("AutoTab")
        cols(14) = New DataColumn("SelectMode")
        cols(15) = New DataColumn("InsertStartUpMode")
        cols(16) = New DataColumn("AllowBeep")
        cols(17) = New DataColumn("ChildFormWidth")
        cols(18) = New DataColumn("ChildFormHeight")
        cols(19) = New DataColumn("ShowMenuTree")
        cols(20) = New DataColumn("ShowHelp")
        cols(21) = New DataColumn("HelpWindowHeight")
        cols(22) = New DataColumn("MdiWindowLeftPercent")
        cols(23) = New DataColumn("MdiWindowTopPercent")
        cols(24) = New DataColumn("MdiWindowWidthPercent")
        cols(25) = New DataColumn("MdiWindowHeightPercent")
        cols(26) = New DataColumn("MdiWindowState")
        cols(27) = New DataColumn("DataSourcePath")
        cols(28) = New DataColumn("RowID")
        cols(29) = New DataColumn("ShowFavorites")
        cols(30) = New DataColumn("MapPlusKeyToTabKey")
        cols(31) = New DataColumn("ConvertedToSchemeFiles")
        ' This is the only typed column here; the others store strings. No method in this class
        ' gives it a value, so the default row holds DBNull there.
        cols(31).DataType = System.Type.GetType("System.Boolean")
        cols(32) = New DataColumn("UseSelectWizard")
        cols(33) = New DataColumn("ShowKeyboardIcon")
        cols(34) = New DataColumn("ShowKeyboardOnFieldTouch")
        cols(35) = New DataColumn("SizeOfMenuToolbarStatusBar")
        cols(36) = New DataColumn("SizeOfStandardAutoSizeGridFont")
        cols(37) = New DataColumn("TreeViewFontSize")
        cols(38) = New DataColumn("FavoritesFontSize")
        cols(39) = New DataColumn("StartInAutoFullScreenMode")
        cols(40) = New DataColumn("AutoFullScreenWasForcedOn")

        mDS.Tables.Add(dt)
        dt.Columns.AddRange(cols)
        cols = New DataColumn(1) {}
        cols(0) = mDS.Tables("MainAppSettings").Columns("RowID")
        cols(0).AutoIncrement = True
        cols(0).AutoIncrementSeed = 1
        mDS.Tables("MainAppSettings").PrimaryKey = cols
      Else
        dt = mDS.Tables(dt.TableName)
      End If

      ' Each default is set on the field first and then copied into the row, so it lives in both
      ' places; GetAppSettings later overwrites the fields from the merged row.
      row = dt.NewRow
      mArrowTab = True
      mAutoTab = True
      mSelectOn = False
      mInsertStartUpMode = False
      mAllowBeeping = False
      mMapPlusKeyToTabKey = True
      mUseSelectWizard = True
      mShowKeyboardIcon = True
      mShowKeyboardOnFieldTouch = True
      mStartInAutoFullScreenMode = False
      mAutoFullScreenWasForcedOn = False

      row.Item("ArrowTab") = mArrowTab
      row.Item("AutoTab") = mAutoTab
      row.Item("SelectMode") = mSelectOn
      row.Item("InsertStartUpMode") = mInsertStartUpMode
      row.Item("AllowBeep") = mAllowBeeping
      row.Item("MapPlusKeyToTabKey") = mMapPlusKeyToTabKey

      ' The default child form size is 722 by 585; with no Schemes.xml these are the values
      ' GetAppSettings copies back.
      mChildFormWidth = 722
      mChildFormHeight = 585
      row.Item("ChildFormWidth") = mChildFormWidth
      row.Item("ChildFormHeight") = mChildFormHeight

      ' TreeViewWidth defaults to 0.15. The colours are stored as Win32 integers through ToWin32,
      ' matching the FromWin32 calls in GetAppSettings.
      mTreeViewWidth = 0.15
      mTreeBackColor = Color.AliceBlue
      mTreeForeColor = Color.Black
      mActiveBackColor = Color.White
      mActiveForeColor = Color.Blue
      mLoadedBackColor = Color.AliceBlue
      mLoadedForeColor = Color.Black
      row.Item("TreeViewWidth") = mTreeViewWidth
      row.Item("TreeBackColor") = ToWin32(mTreeBackColor)
      row.Item("TreeForeColor") = ToWin32(mTreeForeColor)
      row.Item("TreeActiveBackColor") = ToWin32(mActiveBackColor)
      row.Item("TreeActiveForeColor") = ToWin32(mActiveForeColor)
      row.Item("TreeLoadedBackColor") = ToWin32(mLoadedBackColor)
      row.Item("TreeLoadedForeColor") = ToWin32(mLoadedForeColor)

      mShowStatusBar = True
      mShowToolBar = True
      mShowMenuTree = True
      mShowHelp = False
      mUseSelectWizard = True

      mHelpWindowHeight = 0.1
      mShowTime = True
      mShowDate = True
      mShowFavorites = True
      row.Item("ShowStatusBar") = mShowStatusBar
      row.Item("ShowToolBar") = mShowToolBar
      row.Item("ShowMenuTree") = mShowMenuTree
      row.Item("ShowHelp") = mShowHelp
      row.Item("ShowTime") = mShowTime
      row.Item("ShowDate") = mShowDate
      row.Item("HelpWindowHeight") = mHelpWindowHeight
      row.Item("ShowFavorites") = mShowFavorites
      row.Item("UseSelectWizard") = mUseSelectWizard
      row.Item("ShowKeyboardIcon") = mShowKeyboardIcon
      row.Item("ShowKeyboardOnFieldTouch") = mShowKeyboardOnFieldTouch

      row.Item("SizeOfMenuToolbarStatusBar") = mSizeOfMenuToolbarStatusBar
      row.Item("SizeOfStandardAutoSizeGridFont") = mSizeOfStandardAutoSizeGridFont
      row.Item("TreeViewFontSize") = mTreeViewFontSize
      row.Item("FavoritesFontSize") = mFavoritesFontSize
      row.Item("StartInAutoFullScreenMode") = mStartInAutoFullScreenMode
      row.Item("AutoFullScreenWasForcedOn") = mAutoFullScreenWasForcedOn

      ' Default window placement: 0.1 in from left and top, 0.8 of the width and height, in the
      ' Normal state.
      mMdiWindowLeftPercent = 0.1
      mMdiWindowTopPercent = 0.1
      mMdiWindowWidthPercent = 0.8
      mMdiWindowHeightPercent = 0.8
      mMdiWindowState = FormWindowState.Normal

      ' User and company are still Nothing when the constructor runs, so this default lacks both
      ' and also omits the server folder. CreateDraderexDirectories replaces it.
      mDataSourcePath = appPath.Directory & "\Users\" & mUserName & "\" & mCompanyName & "\DataSource"

      row.Item("MdiWindowLeftPercent") = mMdiWindowLeftPercent
      row.Item("MdiWindowTopPercent") = mMdiWindowTopPercent
      row.Item("MdiWindowWidthPercent") = mMdiWindowWidthPercent
      row.Item("MdiWindowHeightPercent") = mMdiWindowHeightPercent
      row.Item("MdiWindowState") = mMdiWindowState
      row.Item("DataSourcePath") = mDataSourcePath

      ' The row is appended, not replaced, so each call adds another row. GetAppSettings reads
      ' only row 0, and WriteMainAppSettings writes only row 0.
      dt.Rows.Add(row)

    Catch ex As Exception
      ShowError("An error occurred in Environment.cEnvironment.CreateMainAppSettings.", ex)
    Finally
      If gTraceEnabled Then LogMessage("Leave cEnvironment:CreateMainAppSettings")
    End Try

  End Sub

  ''' <summary>
  ''' Creates UserSchemes, UserSchemesDetail and UserSchemeFiles if they are absent. It then adds
  ''' the built-in default scheme, its colours, and a UserSchemeFiles row for the DRADEREXDefault
  ''' company and user that points at the default scheme file in the startup folder.
  ''' </summary>
  Private Sub CreateDraderexDefaultUserScheme()
    Dim cols(4) As DataColumn
    Dim row As DataRow
    Dim dt As DataTable
    Dim schemeNo As Integer

    Try
      If gTraceEnabled Then LogMessage("In cEnvironment:CreateDraderexDefaultUserScheme")

      cols = New DataColumn(4) {}
      If Not mDS.Tables.Contains("UserSchemes") Then
        dt = New DataTable("UserSchemes")
        cols(0) = New DataColumn("SchemeID")
        cols(1) = New DataColumn("UserName")
        cols(2) = New DataColumn("Scheme")
        cols(3) = New DataColumn("DefaultScheme")
        mDS.Tables.Add(dt)
        mDS.Tables("UserSchemes").Columns.AddRange(cols)
        cols = New DataColumn(1) {}
        cols(0) = mDS.Tables("UserSchemes").Columns("SchemeID")
        ' Making this untyped column auto-increment turns it into Int32, with values starting at
        ' 1.
        cols(0).AutoIncrement = True
        cols(0).AutoIncrementSeed = 1
        mDS.Tables("UserSchemes").PrimaryKey = cols
      End If
      If Not mDS.Tables.Contains("UserSchemesDetail") Then
        dt = New DataTable("UserSchemesDetail")
        mDS.Tables.Add(dt)
        cols = New DataColumn(20) {}
        cols(0) = New DataColumn("SchemeDetailID")
        ' Typed Integer so it matches the Int32 key of UserSchemes; a DataRelation needs both of
        ' its columns to have the same type.
        cols(1) = New DataColumn("SchemeID", GetType(Integer))
        cols(2) = New DataColumn("ColorBgForm")
        cols(3) = New DataColumn("ColorBgPanel")
        cols(4) = New DataColumn("ColorFGFieldHeadings")
        cols(5) = New DataColumn("ColorFGUnderline")
        cols(6) = New DataColumn("ColorBgKeyable")
        cols(7) = New DataColumn("ColorFgKeyable")
        cols(8) = New DataColumn("ColorBgError")
        cols(9) = New DataColumn("ColorFgError")
        cols(10) = New DataColumn("ColorFGNonKeyable")
        cols(11) = New DataColumn("ColorBgMessage")
        cols(12) = New DataColumn("ColorFgMessage")
        cols(13) = New DataColumn("ColorBgFKeys")
        cols(14) = New DataColumn("ColorFgFKeys")
        cols(15) = New DataColumn("ColorFGLines")
        cols(16) = New DataColumn("ColorBGGrid")
        cols(17) = New DataColumn("ColorFGGridLines")
        cols(18) = New DataColumn("ColorBGGridHeading")
        cols(19) = New DataColumn("ColorFGGridHeading")
        mDS.Tables("UserSchemesDetail").Columns.AddRange(cols)

        cols = New DataColumn(1) {}
        cols(0) = mDS.Tables("UserSchemesDetail").Columns("SchemeDetailID")
        cols(0).AutoIncrement = True
        cols(0).AutoIncrementSeed = 1
        mDS.Tables("UserSchemesDetail").PrimaryKey = cols
      End If

      If Not mDS.Tables.Contains("UserSchemesFiles") Then
        dt = New DataTable("UserSchemeFiles")
        cols = New DataColumn(4) {}
        cols(0) = New DataColumn("Company")
        cols(1) = New DataColumn("UserName")
        cols(2) = New DataColumn("SchemeFile")
        cols(3) = New DataColumn("RowID")
        mDS.Tables.Add(dt)
        mDS.Tables("UserSchemeFiles").Columns.AddRange(cols)

        cols = New DataColumn(1) {}
        cols(0) = mDS.Tables("UserSchemeFiles").Columns("RowID")
        cols(0).AutoIncrement = True
        cols(0).AutoIncrementSeed = 1
        mDS.Tables("UserSchemeFiles").PrimaryKey = cols
      End If

      row = mDS.Tables("UserSchemes").NewRow
      row.Item("UserName") = "DRADEREX"
      row.Item("Scheme") = "DraderexDefault"
      ' Stored as the string "1"; VB's CBool reads it as True where
      ' CreateDraderexDefaultSchemeFile converts it.
      row.Item("DefaultScheme") = "1"
      mDS.Tables("UserSchemes").Rows.Add(row)
      ' The auto-increment value is assigned when the row is created, so on a new table this is 1.
      ' The detail row below is linked to it through the relation.
      schemeNo = CInt(row.Item("SchemeID"))
      row = mDS.Tables("UserSchemesDetail").NewRow

      row.Item("SchemeID") = schemeNo
      ' These literals are Win32 colour integers, the form FromWin32 reads. GetAppSettings
      ' rewrites the first three on every load.
      row.Item("colorBgForm") = &HC8C8C8
      row.Item("colorBgpanel") = &HF0F0F0
      row.Item("colorFGFieldHeadings") = 8536320
      row.Item("colorFGUnderLine") = &H88
      row.Item("colorFGLines") = 10329344
      row.Item("ColorFgNonKeyable") = &H0
      row.Item("ColorBgKeyable") = &HD5E2C2
      row.Item("ColorFgKeyable") = &H0
      row.Item("ColorBgError") = &HA0B515
      row.Item("ColorFgError") = &HC1
      row.Item("ColorBgMessage") = &HC6F7FF
      row.Item("ColorFgMessage") = &H1AFF
      row.Item("ColorBgFKeys") = &HDFBEB5
      row.Item("ColorFgFKeys") = &H0
      row.Item("ColorBGGrid") = &HFFFFFF
      row.Item("ColorFGGridLines") = &H0
      row.Item("ColorBGGridHeading") = &HDFBEB5
      row.Item("ColorFGGridHeading") = &H0
      mDS.Tables("UserSchemesDetail").Rows.Add(row)

      row = mDS.Tables("UserSchemeFiles").NewRow
      row.Item("Company") = "DRADEREXDefault"
      row.Item("UserName") = "DRADEREXDefault"
      ' Stores the full startup-folder path; FindDefaultSchemeFile keeps only the file name when
      ' it resolves this value.
      row.Item("SchemeFile") = Application.StartupPath & "\DraderexDefault.DraderexESF"
      mDS.Tables("UserSchemeFiles").Rows.Add(row)
    Catch ex As Exception
      ShowError("An error occurred in Environment.cEnvironment.CreateDraderexDefaultUserScheme.", ex)
    Finally
      If gTraceEnabled Then LogMessage("Leave cEnvironment:CreateDraderexDefaultUserScheme")
    End Try

  End Sub
  Public Sub CreateDraderexDirectories()
    Try
      If gTraceEnabled Then LogMessage("In modMain:CreateDraderexDirectories")

      If Not CreateDirectory(appPath.Directory & "\Users") Then
        ShowError("Could not create directory " & appPath.Directory & "\Users", Nothing)
      End If

      ' The path is set whether or not the folder below can be created.
      mSchemesXmlFile = (appPath.Directory & "\Users\" & mUserName & "\Schemes.xml")

      If Not CreateDirectory(appPath.Directory & "\Users\" & mUserName) Then
        ShowError("Could not create directory " & mUserName, Nothing)
      End If

      ' An empty server name becomes Local, and the field keeps that value afterwards.
      If String.IsNullOrEmpty(mServerName) Then mServerName = "Local"
      ' Directory.CreateDirectory also makes every missing parent, so this one call builds the
      ' server and company levels.
      If Not CreateDirectory(appPath.Directory & "\Users\" & mUserName & "\" & mServerName & "\" & mCompanyName) Then
        ShowError("Could not create directory " & mUserName & "\" & mServerName & "\" & mCompanyName, Nothing)
      End If

      If Not CreateDirectory(appPath.Directory & "\Users\" & mUserName & "\" & mServerName & "\" & mCompanyName) Then
        ShowError("Could not create directory " & mUserName & "\" & mServerName & "\" & mCompanyName, Nothing)
      End If

      ' UsersPath is the user's own folder, the same folder that holds Schemes.xml.
      mUsersPath = appPath.Directory & "\Users\" & mUserName

      mDataSourcePath = appPath.Directory & "\Users\" & mUserName & "\" & mServerName & "\" & mCompanyName & "\DataSource"
      If Not CreateDirectory(mDataSourcePath) Then
        ShowError("Could not create directory " & mDataSourcePath, Nothing)
      End If

      mInboxPath = appPath.Directory & "\Users\" & mUserName & "\" & mServerName & "\" & mCompanyName & "\Inbox"
      If Not CreateDirectory(mInboxPath) Then
        ShowError("Could not create directory " & mInboxPath, Nothing)
      End If

    Catch ex As Exception
      ShowError("An error occurred in Environment.cEnvironment.CreateDraderexDirectories.", ex)
    Finally
      If gTraceEnabled Then LogMessage("Leave modMain:CreateDraderexDirectories")
    End Try

  End Sub

  ''' <summary>
  ''' Returns True when the folder already exists or was created. On an exception it shows the error
  ''' and reaches the end without a Return, so VB returns False.
  ''' </summary>
  Private Function CreateDirectory(ByVal sPath As String) As Boolean
    Try
    If gTraceEnabled Then LogMessage("In mdiMain:CreateDirectory")

      If Not Directory.Exists(sPath) Then
        Directory.CreateDirectory(sPath)
      End If
      Return (True)

    Catch ex As Exception
      ShowError("An error occurred in Environment.cEnvironment.CreateDraderexDirecty.", ex)
    Finally
      If gTraceEnabled Then LogMessage("Leave mdiMain:CreateDirectory")
    End Try
  End Function

#Region "IDisposable Support"
  ''' <summary>
  ''' Makes Dispose safe to repeat: a second call returns at once.
  ''' </summary>
  Private disposed As Boolean = False

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
  End Sub

  ''' <summary>
  ''' Only the DataSet is released, and only when disposing is True; with False nothing happens.
  ''' Afterwards DS returns Nothing.
  ''' </summary>
  Protected Sub Dispose(ByVal disposing As Boolean)
    If Me.disposed Then Return
    If disposing Then
      Try
        If mDS IsNot Nothing Then
          mDS.Dispose()
          mDS = Nothing
        End If
        If appPath IsNot Nothing Then appPath = Nothing
        Me.disposed = True
        GC.SuppressFinalize(Me)
      Catch ex As Exception
        ShowError("An error occurred in Environment.cEnvironment.Dispose.", ex)
      End Try
    End If
  End Sub
#End Region

  Public Overrides Function ToString() As String
    Return Me.SchemeName
  End Function
  ''' <summary>
  ''' Shallow copy. The clone shares mDS, appPath and Resources with this instance, and the event
  ''' handlers already attached are copied too. Disposing either object therefore disposes the
  ''' shared DataSet.
  ''' </summary>
  Public Function Clone() As Object Implements ICloneable.Clone
    Return Me.MemberwiseClone
  End Function

End Class

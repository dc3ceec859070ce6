' Keeps one user's environment: window, keyboard and tree settings live in fields, and the active
' colour scheme lives in the inherited cSchemeDetail colour properties. The constructor builds an
' in-memory DataSet of settings and scheme tables, each seeded with default rows. GetAppSettings
' then creates the user's folders, merges Schemes.xml into those tables, copies the
' MainAppSettings row into the fields, and loads a .DraderexESF scheme file. WriteMainAppSettings
' copies the fields back and rewrites Schemes.xml, so it is meant to follow GetAppSettings, which
' sets the XML path. Failures are reported through GarreFenDlg instead of being thrown to callers.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports Draderex.Utils

''' <summary>
''' Holds one user's environment. Display, keyboard and window settings live in fields and in
''' the MainAppSettings table of mDS. The current scheme colours come from a .DraderexESF file. mDS
''' is stored as Schemes.xml under the user's folder: GetAppSettings loads it and
''' WriteMainAppSettings saves it.
''' </summary>
<System.CLSCompliant(True)> Public Class cEnvironment
    Inherits cSchemeDetail
    Implements IDisposable
    Implements ICloneable

    ''' <summary>
    ''' Raised by UpdateMainAppChanges, which GetAppSettings calls once the settings and scheme
    ''' colours are loaded, so handlers can read every property from the instance they receive.
    ''' </summary>
    Public Event UpdateMainAppSettings(ByVal oEnv As cEnvironment)
    ''' <summary>
    ''' Raised only by UpdateModuleChanges; the handler gets this same instance, not a copy.
    ''' </summary>
    Public Event UpdateModuleSettings(ByVal oEnv As cEnvironment)
    Public Event InsertChanged(ByVal insOn As Boolean)
    ''' <summary>
    ''' Raised only by UpdateDeliveryRetentionRules; listeners read RetentionRulesInbox and
    ''' RetentionRulesDeleted from the instance passed in.
    ''' </summary>
    Public Event UpdateRetentionRules(ByVal oEnv As cEnvironment)
    ''' <summary>
    ''' Raised only by UpdateShowUnderLineKeys so listeners can read ShowUnderLineLetters.
    ''' </summary>
    Public Event UpdateShowUnderLineLetters(ByVal oEnv As cEnvironment)

    'Private Fields
    Private mTimerWriteAttemptsCount As Integer
    ''' <summary>
    ''' Dialog built anew by each ShowForm call; it is Nothing until the first call, and Dispose
    ''' closes and releases it.
    ''' </summary>
    Private frm As frmMain
    ''' <summary>
    ''' The settings store. It is built by CreateDataSet in the constructor, merged from Schemes.xml
    ''' by GetAppSettings and written back whole by WriteMainAppSettings. ShowForm hands the same
    ''' object to the dialog, so both share one set of tables.
    ''' </summary>
    Private mDS As DataSet
    ''' <summary>
    ''' Supplies the root folder under which CreateAmsDirectories builds the Users tree and
    ''' CreateMainAppSettings builds the first DataSourcePath.
    ''' </summary>
    Private appPath As AMSApplicationDirectory
    ''' <summary>
    ''' Full path of a .DraderexESF file; ConvertUserSchemesToSchemeFiles sets it on the temporary
    ''' instances it fills.
    ''' </summary>
    Private mSchemeFile As String
    ''' <summary>
    ''' False until a conversion pass completes or Schemes.xml supplies a Boolean True; while False,
    ''' GetAppSettings reruns ConvertUserSchemesToSchemeFiles.
    ''' </summary>
    Private mConvertedToSchemeFiles As Boolean
    Private mDefaultScheme As Boolean
    Private mSchemeName As String
    ''' <summary>
    ''' Path of Schemes.xml, set by CreateAmsDirectories to &lt;app
    ''' dir&gt;\Users\&lt;user&gt;\Schemes.xml, so one file serves every server and company of that
    ''' user. WriteMainAppSettings does nothing while it is Nothing.
    ''' </summary>
    Private mSchemesXmlFile As String
    Private mSchemesXmlStream As FileStream
    ''' <summary>
    ''' Defaults to 0.15 in CreateMainAppSettings and is persisted in the TreeViewWidth column.
    ''' </summary>
    Private mTreeViewWidth As Double
    ''' <summary>
    ''' The six tree colours are kept as Color here but stored in MainAppSettings as Win32 integers
    ''' through ColorTranslator; for example Color.Blue is stored as 16711680 and read back as the
    ''' same RGB colour.
    ''' </summary>
    Private mActiveForeColor As System.Drawing.Color
    Private mActiveBackColor As System.Drawing.Color
    Private mLoadedForeColor As System.Drawing.Color
    Private mLoadedBackColor As System.Drawing.Color
    Private mTreeForeColor As System.Drawing.Color
    Private mTreeBackColor As System.Drawing.Color
    Private mShowMenuTree As Boolean
    Private mShowToolBar As Boolean
    Private mShowStatusBar As Boolean
    Private mShowFavorites As Boolean
    Private mShowHelp As Boolean
    Private mUseSelectWizard As Boolean
    ''' <summary>
    ''' Defaults to 0.1 in CreateMainAppSettings.
    ''' </summary>
    Private mHelpWindowHeight As Double
    Private mShowTime As Boolean
    Private mShowDate As Boolean
    Private mSelectOn As Boolean
    Private mArrowTab As Boolean
    Private mAutoTab As Boolean
    ''' <summary>
    ''' The persisted start-up value; assigning it through InsertStartUpMode also resets the live
    ''' InsertMode.
    ''' </summary>
    Private mInsertStartUpMode As Boolean
    ''' <summary>
    ''' Live insert state, changed through InsertMode; WriteMainAppSettings does not store it, so
    ''' only InsertStartUpMode survives a restart.
    ''' </summary>
    Private mInsertMode As Boolean
    ''' <summary>
    ''' An empty or Nothing value is replaced by "Local" in CreateAmsDirectories and stays replaced.
    ''' </summary>
    Private mServerName As String
    Private mCompanyName As String
    Private mUserName As String
    Private mChildFormWidth As Integer
    Private mChildFormHeight As Integer
    Private mScreenResHeight As Integer
    Private mScreenResWidth As Integer
    Private mAllowBeeping As Boolean
    ''' <summary>
    ''' Shared, so one switch turns entry and exit logging on or off for every instance;
    ''' TraceEnabled reads and writes this same flag.
    ''' </summary>
    Public Shared gTraceEnabled As Boolean
    ''' <summary>
    ''' The four Mdi window values default to 0.1, 0.1, 0.8 and 0.8 and are stored and reloaded as
    ''' Doubles through the MainAppSettings row.
    ''' </summary>
    Private mMdiWindowLeftPercent As Double
    Private mMdiWindowTopPercent As Double
    Private mMdiWindowWidthPercent As Double
    Private mMdiWindowHeightPercent As Double
    ''' <summary>
    ''' Saved to the MainAppSettings row. When reloading, GetAppSettings accepts only the texts
    ''' "Normal", "Minimized" and "Maximized"; any other text leaves this field at its previous
    ''' value.
    ''' </summary>
    Private mMdiWindowState As System.Windows.Forms.FormWindowState
    ''' <summary>
    ''' Set first by CreateMainAppSettings and then recomputed by CreateAmsDirectories from the
    ''' user, server and company names; GetAppSettings does not read it back from the row.
    ''' </summary>
    Private mDataSourcePath As String
    Private mInboxPath As String
    Private mUsersPath As String
    Private mResources As Draderex.Utils.Resources
    Private mMapPlusKeyToTabKey As Boolean
    ''' <summary>
    ''' The two retention counts are only held in memory here; neither WriteMainAppSettings nor
    ''' GetAppSettings touches them.
    ''' </summary>
    Private mRetentionRulesInbox As Integer
    Private mRetentionRulesDeleted As Integer
    Private mShowUnderLineLetters As Boolean
    Private mDisableDocumentCache As Boolean

    Private mRecentItemsToShow As Integer
    Private mRecentDeliveriesToShow As Integer
    Private mHistoryItemsToShow As Integer
    ''' <summary>
    ''' Default bounds of 5 and 100 are held here and exposed through properties; no setter in this
    ''' class compares the three counts above against them.
    ''' </summary>
    Private mMinimumItemsToShow As Integer = 5
    Private mMaximumItemsToShow As Integer = 100


    ''' <summary>
    ''' Set once Dispose(True) finishes its cleanup, so later calls do nothing.
    ''' </summary>
    Private disposed As Boolean

    Property SchemeFile() As String
        Get
            SchemeFile = mSchemeFile
        End Get
        Set(ByVal value As String)
            mSchemeFile = value
        End Set
    End Property

    Property ConvertedToSchemeFiles() As Boolean
        Get
            ConvertedToSchemeFiles = mConvertedToSchemeFiles
        End Get
        Set(ByVal Value As Boolean)
            mConvertedToSchemeFiles = Value
        End Set
    End Property

    Property DefaultScheme() As Boolean
        Get
            DefaultScheme = mDefaultScheme
        End Get
        Set(ByVal Value As Boolean)
            mDefaultScheme = Value
        End Set
    End Property


    Property SchemeName() As String
        Get
            SchemeName = mSchemeName
        End Get
        Set(ByVal Value As String)
            mSchemeName = Value
        End Set
    End Property

    Property SchemesXmlFile() As String
        Get
            SchemesXmlFile = mSchemesXmlFile
        End Get
        Set(ByVal Value As String)
            mSchemesXmlFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the dialog from the most recent ShowForm, or Nothing before the first call and after
    ''' Dispose.
    ''' </summary>
    ReadOnly Property EnvForm() As Form
        Get
            EnvForm = frm
        End Get
    End Property

    Property TreeViewWidth() As Double
        Get
            TreeViewWidth = mTreeViewWidth
        End Get
        Set(ByVal Value As Double)
            mTreeViewWidth = Value
        End Set
    End Property

    Property ActiveForeColor() As System.Drawing.Color
        Get
            ActiveForeColor = mActiveForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mActiveForeColor = Value
        End Set
    End Property

    Property ActiveBackColor() As System.Drawing.Color
        Get
            ActiveBackColor = mActiveBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mActiveBackColor = Value
        End Set
    End Property

    Property LoadedForeColor() As System.Drawing.Color
        Get
            LoadedForeColor = mLoadedForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mLoadedForeColor = Value
        End Set
    End Property

    Property LoadedBackColor() As System.Drawing.Color
        Get
            LoadedBackColor = mLoadedBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mLoadedBackColor = Value
        End Set
    End Property

    Property TreeForeColor() As System.Drawing.Color
        Get
            TreeForeColor = mTreeForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mTreeForeColor = Value
        End Set
    End Property

    Property TreeBackColor() As System.Drawing.Color
        Get
            TreeBackColor = mTreeBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mTreeBackColor = Value
        End Set
    End Property

    Property ShowMenuTree() As Boolean
        Get
            ShowMenuTree = mShowMenuTree
        End Get
        Set(ByVal Value As Boolean)
            mShowMenuTree = Value
        End Set
    End Property

    Property ShowToolbar() As Boolean
        Get
            ShowToolbar = mShowToolBar
        End Get
        Set(ByVal Value As Boolean)
            mShowToolBar = Value
        End Set
    End Property

    Property ShowStatusBar() As Boolean
        Get
            ShowStatusBar = mShowStatusBar
        End Get
        Set(ByVal Value As Boolean)
            mShowStatusBar = Value
        End Set
    End Property

    Property ShowFavorites() As Boolean
        Get
            ShowFavorites = mShowFavorites
        End Get
        Set(ByVal Value As Boolean)
            mShowFavorites = Value
        End Set
    End Property

    Property ShowHelp() As Boolean
        Get
            ShowHelp = mShowHelp
        End Get
        Set(ByVal Value As Boolean)
            mShowHelp = Value
        End Set
    End Property

    Property UseSelectWizard() As Boolean
        Get
            UseSelectWizard = mUseSelectWizard
        End Get
        Set(ByVal Value As Boolean)
            mUseSelectWizard = Value
        End Set
    End Property

    Property HelpWindowHeight() As Double
        Get
            HelpWindowHeight = mHelpWindowHeight
        End Get
        Set(ByVal Value As Double)
            mHelpWindowHeight = Value
        End Set
    End Property

    Property ShowTime() As Boolean
        Get
            ShowTime = mShowTime
        End Get
        Set(ByVal Value As Boolean)
            mShowTime = Value
        End Set
    End Property

    Property ShowDate() As Boolean
        Get
            ShowDate = mShowDate
        End Get
        Set(ByVal Value As Boolean)
            mShowDate = Value
        End Set
    End Property

    Property SelectOn() As Boolean
        Get
            SelectOn = mSelectOn
        End Get
        Set(ByVal Value As Boolean)
            mSelectOn = Value
        End Set
    End Property

    Property ArrowTab() As Boolean
        Get
            ArrowTab = mArrowTab
        End Get
        Set(ByVal Value As Boolean)
            mArrowTab = Value
        End Set
    End Property

    Property AutoTab() As Boolean
        Get
            AutoTab = mAutoTab
        End Get
        Set(ByVal Value As Boolean)
            mAutoTab = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this also copies the value into InsertMode, so the live mode restarts from the
    ''' start-up setting.
    ''' </summary>
    Property InsertStartUpMode() As Boolean
        Get
            InsertStartUpMode = mInsertStartUpMode
        End Get
        Set(ByVal Value As Boolean)
            mInsertStartUpMode = Value
            ' Keeps the live mode in step with the new start-up value; an InsertMode change made
            ' earlier is discarded.
            mInsertMode = mInsertStartUpMode
        End Set
    End Property

    Property InsertMode() As Boolean
        Get
            InsertMode = mInsertMode
        End Get
        Set(ByVal Value As Boolean)
            mInsertMode = Value
        End Set
    End Property

    Property ServerName() As String
        Get
            ServerName = mServerName
        End Get
        Set(ByVal Value As String)
            mServerName = Value
        End Set
    End Property

    Property CompanyName() As String
        Get
            CompanyName = mCompanyName
        End Get
        Set(ByVal Value As String)
            mCompanyName = Value
        End Set
    End Property

    Property UserName() As String
        Get
            UserName = mUserName
        End Get
        Set(ByVal Value As String)
            mUserName = Value
        End Set
    End Property

    Property ChildFormWidth() As Integer
        Get
            ChildFormWidth = mChildFormWidth
        End Get
        Set(ByVal Value As Integer)
            mChildFormWidth = Value
        End Set
    End Property

    Property ChildFormHeight() As Integer
        Get
            ChildFormHeight = mChildFormHeight
        End Get
        Set(ByVal Value As Integer)
            mChildFormHeight = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores the value only; there is no getter.
    ''' </summary>
    WriteOnly Property ScreenResHeight() As Integer
        Set(ByVal Value As Integer)
            mScreenResHeight = Value
        End Set
    End Property
    WriteOnly Property ScreenResWidth() As Integer
        Set(ByVal Value As Integer)
            mScreenResWidth = Value
        End Set
    End Property
    Property AllowBeeping() As Boolean
        Get
            AllowBeeping = mAllowBeeping
        End Get
        Set(ByVal Value As Boolean)
            mAllowBeeping = Value
        End Set
    End Property

    ''' <summary>
    ''' Instance wrapper over the Shared gTraceEnabled, so setting it on any instance changes
    ''' tracing for all of them.
    ''' </summary>
    Property TraceEnabled() As Boolean
        Get
            TraceEnabled = gTraceEnabled
        End Get
        Set(ByVal Value As Boolean)
            gTraceEnabled = Value
        End Set
    End Property
    Property MdiWindowLeftPercent() As Double
        Get
            MdiWindowLeftPercent = mMdiWindowLeftPercent
        End Get
        Set(ByVal Value As Double)
            mMdiWindowLeftPercent = Value
        End Set
    End Property
    Property MdiWindowTopPercent() As Double
        Get
            MdiWindowTopPercent = mMdiWindowTopPercent
        End Get
        Set(ByVal Value As Double)
            mMdiWindowTopPercent = Value
        End Set
    End Property
    Property MdiWindowWidthPercent() As Double
        Get
            MdiWindowWidthPercent = mMdiWindowWidthPercent
        End Get
        Set(ByVal Value As Double)
            mMdiWindowWidthPercent = Value
        End Set
    End Property
    Property MdiWindowHeightPercent() As Double
        Get
            MdiWindowHeightPercent = mMdiWindowHeightPercent
        End Get
        Set(ByVal Value As Double)
            mMdiWindowHeightPercent = Value
        End Set
    End Property
    Property MdiWindowState() As System.Windows.Forms.FormWindowState
        Get
            MdiWindowState = mMdiWindowState
        End Get
        Set(ByVal Value As System.Windows.Forms.FormWindowState)
            mMdiWindowState = Value
        End Set
    End Property
    Property DataSourcePath() As String
        Get
            DataSourcePath = mDataSourcePath
        End Get
        Set(ByVal Value As String)
            mDataSourcePath = Value
        End Set
    End Property
    Property InboxPath() As String
        Get
            InboxPath = mInboxPath
        End Get
        Set(ByVal Value As String)
            mInboxPath = Value
        End Set
    End Property
    Property UsersPath() As String
        Get
            UsersPath = mUsersPath
        End Get
        Set(ByVal Value As String)
            mUsersPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds whatever Resources object the caller assigns; this class neither creates nor disposes
    ''' it.
    ''' </summary>
    Property Resources() As Draderex.Utils.Resources
        Get
            Resources = mResources
        End Get
        Set(ByVal Value As Draderex.Utils.Resources)
            mResources = Value
        End Set
    End Property

    Property MapPlusKeyToTabKey() As Boolean
        Get
            MapPlusKeyToTabKey = mMapPlusKeyToTabKey
        End Get
        Set(ByVal Value As Boolean)
            mMapPlusKeyToTabKey = Value
        End Set
    End Property
    Property RetentionRulesInbox() As Integer
        Get
            RetentionRulesInbox = mRetentionRulesInbox
        End Get
        Set(ByVal Value As Integer)
            mRetentionRulesInbox = Value
        End Set
    End Property
    Property RetentionRulesDeleted() As Integer
        Get
            RetentionRulesDeleted = mRetentionRulesDeleted
        End Get
        Set(ByVal Value As Integer)
            mRetentionRulesDeleted = Value
        End Set
    End Property

    Property ShowUnderLineLetters() As Boolean
        Get
            ShowUnderLineLetters = mShowUnderLineLetters
        End Get
        Set(ByVal Value As Boolean)
            mShowUnderLineLetters = Value
        End Set
    End Property

    Property DisableDocumentCache() As Boolean
        Get
            DisableDocumentCache = mDisableDocumentCache
        End Get
        Set(ByVal Value As Boolean)
            mDisableDocumentCache = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the value as given; MinimumItemsToShow and MaximumItemsToShow are separate values and
    ''' are not applied here.
    ''' </summary>
    Property RecentItemsToShow() As Integer
        Get
            RecentItemsToShow = mRecentItemsToShow
        End Get
        Set(value As Integer)
            mRecentItemsToShow = value
        End Set
    End Property

    Property RecentDeliveriesToShow() As Integer
        Get
            RecentDeliveriesToShow = mRecentDeliveriesToShow
        End Get
        Set(value As Integer)
            mRecentDeliveriesToShow = value
        End Set
    End Property

    Property HistoryItemsToShow() As Integer
        Get
            HistoryItemsToShow = mHistoryItemsToShow
        End Get
        Set(value As Integer)
            mHistoryItemsToShow = value
        End Set
    End Property

    Property MinimumItemsToShow() As Integer
        Get
            MinimumItemsToShow = mMinimumItemsToShow
        End Get
        Set(value As Integer)
            mMinimumItemsToShow = value
        End Set
    End Property

    Property MaximumItemsToShow() As Integer
        Get
            MaximumItemsToShow = mMaximumItemsToShow
        End Get
        Set(value As Integer)
            mMaximumItemsToShow = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves a fully seeded but unsaved environment: the fields hold the CreateMainAppSettings
    ''' defaults, and nothing is read from disk until GetAppSettings runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mDS = New DataSet()
        ' Must be created before CreateDataSet, because CreateMainAppSettings builds the default
        ' DataSourcePath from appPath.Directory.
        appPath = New AMSApplicationDirectory()
        CreateDataSet()
    End Sub

    ''' <summary>
    ''' Opens the settings dialog modally over pParent. It pre-checks three boxes from the fields
    ''' and gives the dialog this instance and the shared DataSet, so changes made through either
    ''' one land in this object's state. Errors are shown, not rethrown.
    ''' </summary>
    Public Sub ShowForm(ByVal pParent As Form, Optional ByVal TabToShow As Integer = 0)
        Try
            frm = New frmMain()
            frm.EnvParent = Me
            frm.chkShowCommandBar.Checked = mShowStatusBar
            frm.chkShowToolBar.Checked = mShowToolBar
            frm.chkUseSelectWizard.Checked = mUseSelectWizard
            ' The DataSet is passed by reference, not copied, so the dialog works on the same
            ' tables that WriteMainAppSettings later saves.
            frm.DS = mDS
            ' Selects the starting tab by index; index 3 also shows the retention-rules notice
            ' below before the dialog opens.
            frm.SSTab1.SelectedIndex = TabToShow
            If TabToShow = 3 Then
                Dim iMsgBox As Draderex.Utils.amsMessageBox = New Draderex.Utils.amsMessageBox()
                ' The parent window's handle is passed as a 32-bit integer so that the task-modal
                ' message box is owned by pParent.
                iMsgBox.MsgBox((pParent.Handle.ToInt32()), "Retention Rules have not yet been setup for your system. The Retention Rules dialog will now be shown so you can complete this step. Once Retention Rules have been setup for your system you will no longer see this message.", "Setup Retention Rules", draderexMessageBox.mbFlags.TASKMODAL)
            End If
            frm.StartPosition = FormStartPosition.CenterParent
            ' Blocks until the dialog closes; frm keeps the closed dialog until the next ShowForm
            ' or Dispose.
            frm.ShowDialog(pParent)
        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.ShowForm.", excep)
        End Try

    End Sub

    ''' <summary>
    ''' Raises the event synchronously, so every handler has finished before this returns.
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
    ''' Builds the tables in a fixed order; the relation can only be added after
    ''' CreateAmsDefaultUserScheme has created both scheme tables. A failure part way is shown and
    ''' leaves any tables already built in place.
    ''' </summary>
    Private Sub CreateDataSet()
        Try
            CreateSystemSettings()
            CreateMainAppSettings()
            CreateAmsDefaultUserScheme()
            ' A relation added without a name gets the generated name "Relation1", so this check
            ' stops a second relation from being created for the same columns.
            If Not (mDS.Relations.Contains("Relation1")) Then
                ' Creating the relation also adds a unique constraint on UserSchemes.SchemeID and
                ' a foreign key on the detail table, so a detail row whose SchemeID has no parent
                ' row is rejected on Add.
                mDS.Relations.Add(mDS.Tables("UserSchemes").Columns("SchemeID"), mDS.Tables("UserSchemesDetail").Columns("SchemeID"))
                ' Nesting makes WriteXml place each detail row inside its scheme's element; other
                ' methods fetch child rows through Relations(0), so this must remain the first
                ' relation.
                mDS.Relations(0).Nested = True
            End If

        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.CreateDataSet.", excep)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Loads one user's environment in order: store the names, build the folders and the XML path,
    ''' merge Schemes.xml if present, copy the settings row into the fields, make sure scheme files
    ''' exist, load the scheme colours and raise UpdateMainAppSettings. Any exception stops the
    ''' sequence at that point; the event is raised only when every step succeeds.
    ''' </summary>
    Public Sub GetAppSettings(ByVal companyName As String, ByVal userName As String, _
                              ByVal serverName As String)

        Dim iRow As DataRow
        Dim iColumn As DataColumn
        Dim pk(15) As DataColumn
        Dim xmlSchema As DataTable
        Dim mDSxml As New DataSet()
        Dim xmlFileReader As TextReader
        Dim fileStream As FileStream
        Dim strWindowState As String
        Dim xmlFileStream As FileStream


        Try
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("In cEnvironment:GetAppSettings")
            ' The names must be stored before CreateAmsDirectories, which builds every folder path
            ' and mSchemesXmlFile from them.
            mCompanyName = companyName
            mUserName = userName
            mServerName = serverName

            ' Also sets mSchemesXmlFile, so it must run before the File.Exists check below.
            CreateAmsDirectories()

            If (File.Exists(mSchemesXmlFile)) Then

                Try
                    ' Read-only access with ReadWrite sharing lets the file be opened even while
                    ' another handle has it open for writing.
                    fileStream = New FileStream(mSchemesXmlFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    xmlFileReader = New System.IO.StreamReader(fileStream)
                Catch ioExcept As System.IO.IOException
                    GarreFenDlg.ShowError(ioExcept.Message, ioExcept)
                Catch excep As Exception
                    GarreFenDlg.ShowError("An exception occurred creating or opening the SchemesXmlFile.", excep)
                End Try
                Try
                    ' The file is read into a separate DataSet with its embedded schema and then
                    ' merged, so tables, rows and columns the file lacks keep the defaults built
                    ' in the constructor.
                    mDSxml.ReadXml(xmlFileReader, XmlReadMode.ReadSchema)
                    UpdateDataSet(mDSxml)
                Catch xmlexcep As XmlException

                    ' A malformed file is only logged; the defaults in mDS stay in effect and
                    ' loading carries on.
                    GarreFenDlg.LogMessage("An XmlException occurred reading the xml file '" + mSchemesXmlFile + "'. " + xmlexcep.Message)
                Catch excep As Exception

                    GarreFenDlg.LogMessage("An error occurred reading the xml file '" + mSchemesXmlFile + "'. " + excep.Message)
                End Try
            End If
            ' Runs after the merge, so these three colours of the first detail row take the
            ' built-in values whatever Schemes.xml held.
            mDS.Tables("UserSchemesDetail").Rows(0).Item("colorBgForm") = RGB(&HC8, &HC8, &HC8)
            mDS.Tables("UserSchemesDetail").Rows(0).Item("colorBgpanel") = RGB(&HF0, &HF0, &HF0)
            mDS.Tables("UserSchemesDetail").Rows(0).Item("ColorBgKeyable") = RGB(&HC2, &HE2, &HD5)
            ' Populate the DS from the xml file.
            ' get main application settings
            With mDS.Tables("MainAppSettings")

                ' The first settings row: the constructor's default row, overwritten column by
                ' column from the file's first row when Schemes.xml has that table.
                iRow = .Rows(0)
                ' Most MainAppSettings columns are untyped and hold text, so with Option Strict
                ' Off each value is converted at run time; "722" becomes 722. A DBNull or
                ' non-numeric value throws, and the outer catch then skips scheme loading and the
                ' event.
                mChildFormWidth = iRow.Item("ChildFormWidth")
                mChildFormHeight = iRow.Item("ChildFormHeight")
                mTreeViewWidth = iRow.Item("TreeViewWidth")
                ' The stored Win32 integer is converted back to a Color; for example the text "0"
                ' yields black.
                mTreeBackColor = ColorTranslator.FromWin32(iRow.Item("TreeBackColor"))
                mTreeForeColor = ColorTranslator.FromWin32(iRow.Item("TreeForeColor"))
                mActiveBackColor = ColorTranslator.FromWin32(iRow.Item("TreeActiveBackColor"))
                mActiveForeColor = ColorTranslator.FromWin32(iRow.Item("TreeActiveForeColor"))
                mLoadedBackColor = ColorTranslator.FromWin32(iRow.Item("TreeLoadedBackColor"))
                mLoadedForeColor = ColorTranslator.FromWin32(iRow.Item("TreeLoadedForeColor"))
                mShowStatusBar = iRow.Item("ShowStatusBar")
                mShowToolBar = iRow.Item("ShowToolBar")
                mShowMenuTree = iRow.Item("ShowMenuTree")
                mShowFavorites = iRow.Item("ShowFavorites")
                mUseSelectWizard = iRow.Item("UseSelectWizard")
                mShowHelp = iRow.Item("ShowHelp")
                mHelpWindowHeight = iRow.Item("HelpWindowHeight")
                mShowTime = iRow.Item("ShowTime")
                mShowDate = iRow.Item("ShowDate")
                mArrowTab = iRow.Item("ArrowTab")
                mAutoTab = iRow.Item("AutoTab")
                mMapPlusKeyToTabKey = iRow.Item("MapPlusKeyToTabKey")
                mInsertStartUpMode = iRow.Item("InsertStartUpMode")
                mSelectOn = iRow.Item("SelectMode")
                mAllowBeeping = iRow.Item("AllowBeep")
                mMdiWindowLeftPercent = iRow.Item("MdiWindowLeftPercent")
                mMdiWindowTopPercent = iRow.Item("MdiWindowTopPercent")
                mMdiWindowWidthPercent = iRow.Item("MdiWindowWidthPercent")
                mMdiWindowHeightPercent = iRow.Item("MdiWindowHeightPercent")
                ' The state is stored as text, so it is matched by name below rather than
                ' converted.
                strWindowState = iRow.Item("MdiWindowState")
                Select Case strWindowState
                    Case "Normal"
                        mMdiWindowState = FormWindowState.Normal
                    Case "Minimized"
                        mMdiWindowState = FormWindowState.Minimized
                    Case "Maximized"
                        mMdiWindowState = FormWindowState.Maximized
                End Select
                ' The column is typed Boolean, and the constructor's row leaves it DBNull, so on a
                ' first run this test fails and the field stays False, which triggers the
                ' conversion below.
                If iRow.Item("ConvertedToSchemeFiles").GetType.ToString = "System.Boolean" Then
                    mConvertedToSchemeFiles = iRow.Item("ConvertedToSchemeFiles")
                End If

            End With
            ' Once conversion is recorded, only the shipped default scheme file needs checking
            ' before a scheme is chosen.
            If mConvertedToSchemeFiles = True Then
                'Create Ams default environment file.
                If Not (System.IO.File.Exists(System.Windows.Forms.Application.StartupPath + "\AmsDefault.DraderexESF")) Then
                    ' Only recreated when missing, so an existing AmsDefault.DraderexESF keeps its
                    ' contents.
                    CreateAmsDefaultSchemeFile()
                End If

                ' Picks the user's scheme file, or the AMSDefault one, and loads its colours into
                ' the inherited properties.
                FindDefaultSchemeFile()
            Else
                ' convert to esf files
                ConvertUserSchemesToSchemeFiles()
                ' set up the SchemeFile records. The converter sets mConvertedToSchemeFiles
                ' only when every scheme was written, so a failed conversion runs again.
                iRow.Item("ConvertedToSchemeFiles") = mConvertedToSchemeFiles
                ' The flag is stored only in memory here and marked unchanged; it reaches disk
                ' with the next WriteMainAppSettings call.
                mDS.Tables("MainAppSettings").AcceptChanges()
                ' Load the environment settings from the default SchemeFile.
                FindDefaultSchemeFile()

            End If
            ' Raise event to main app to update form to current settings.
            UpdateMainAppChanges()
            ' The temporary DataSet has already been merged into mDS, so it can be released.
            mDSxml.Dispose()
            mDSxml = Nothing
        Catch excep As Exception
            'System.IO.IOException & System.UnauthorizedAccessException
            If excep.Message.StartsWith("The process cannot access the file") Then
                ' Checks the English text of the framework's file-in-use message, so a lock on
                ' Schemes.xml is logged quietly while every other failure is shown to the user.
                GarreFenDlg.LogMessage($"cEnvironment.GetAppSettings - couldn't access the Schemes.xml file. {excep.Message}")
            Else
                GarreFenDlg.ShowError("An error occurred setting up the Environment settings.", excep)
            End If

        Finally
            ' Closes the reader and stream whether or not loading succeeded; both stay Nothing
            ' when Schemes.xml does not exist.
            If xmlFileReader IsNot Nothing Then xmlFileReader.Close()
            If fileStream IsNot Nothing Then fileStream.Close()
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("Leave cEnvironment:GetAppSettings")
        End Try

    End Sub
    ''' <summary>
    ''' Writes one .DraderexESF file per UserSchemes row into the startup folder, taking colours from
    ''' the row's first detail row. An existing file of the same scheme name is overwritten.
    ''' </summary>
    Friend Sub ConvertUserSchemesToSchemeFiles()
        ' Walks the rows in table order. A scheme with no detail row makes rows(0) throw, which
        ' ends the pass with mConvertedToSchemeFiles left False so the pass runs again on the next
        ' load.
        Dim iRow As DataRow
        Dim rows() As DataRow
        Dim iOrigRow As DataRow
        Dim env As cEnvironment
        Try
            ' get main application settings
            For Each iRow In mDS.Tables("UserSchemes").Rows
                If Not (iRow Is Nothing) Then
                    ' Uses the nested relation set up by CreateDataSet to reach this scheme's
                    ' detail rows; only the first one is used.
                    rows = iRow.GetChildRows(mDS.Relations(0))

                    iOrigRow = rows(0)
                    ' A throwaway instance that serves only to carry the colours to
                    ' WriteEnvironmentSettingsFile; its own constructor still builds a complete
                    ' default DataSet.
                    env = New cEnvironment
                    With env
                        ' The comparison ignores case, so "AmsDefault" and "AMSDEFAULT" both take
                        ' the shared AMSDefault company and user names.
                        If iRow.Item("Scheme").toUpper() = "AMSDEFAULT" Then
                            .CompanyName = "AMSDefault"
                            .UserName = "AMSDefault"
                        Else
                            .CompanyName = mCompanyName
                            .UserName = mUserName
                        End If
                        ' The file is named after the scheme; for example, scheme "Dark" gives
                        ' <startup folder>\Dark.DraderexESF. Windows file names ignore case, so
                        ' "AmsDefault" and "AMSDEFAULT" end up in the same file.
                        .SchemeFile = System.Windows.Forms.Application.StartupPath + "\" & iRow.Item("Scheme") & ".DraderexESF"
                        ' The text "1" stored by CreateAmsDefaultUserScheme converts to True under
                        ' Option Strict Off.
                        .DefaultScheme = iRow.Item("DefaultScheme")
                        ' Detail colours are stored as Win32 integers, the same form
                        ' WriteEnvironmentSettingsFile writes back out.
                        .ColorBgForm = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgForm"))
                        .ColorBgPanel = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgPanel"))
                        .ColorFGFieldHeadings = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGFieldHeadings"))
                        .ColorFGUnderLine = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGUnderLine"))
                        .ColorFGLines = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGLines"))
                        .ColorFgNonKeyable = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGNonKeyable"))
                        .ColorBgKeyable = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgKeyable"))
                        .ColorFgKeyable = ColorTranslator.FromWin32(iOrigRow.Item("ColorFgKeyable"))
                        .ColorBgError = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgError"))
                        .ColorFgError = ColorTranslator.FromWin32(iOrigRow.Item("ColorFgError"))
                        .ColorBgMessage = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgMessage"))
                        .ColorFgMessage = ColorTranslator.FromWin32(iOrigRow.Item("ColorFgMessage"))
                        .ColorBgFKeys = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgFKeys"))
                        .ColorFgFKeys = ColorTranslator.FromWin32(iOrigRow.Item("ColorFgFkeys"))
                        .ColorBGGrid = ColorTranslator.FromWin32(iOrigRow.Item("ColorBGGrid"))
                        .ColorFGGridLines = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGGridLines"))
                        .ColorBGGRidFixed = ColorTranslator.FromWin32(iOrigRow.Item("ColorBGGridHeading"))
                        .ColorFGGridFixed = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGGridHeading"))
                    End With
                    WriteEnvironmentSettingsFile(env.SchemeFile, env.CompanyName, env.UserName, _
                                                 iRow.Item("DefaultScheme"), env)

                End If

            Next
            ' Reached only when the loop finishes without an exception; GetAppSettings copies this
            ' flag into the settings row.
            mConvertedToSchemeFiles = True
        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in ConvertUserSchemesToSchemeFiles.", excep)
        Finally
        End Try


    End Sub
    ''' <summary>
    ''' Writes only the first UserSchemes row named AmsDefault (any case) to &lt;startup
    ''' folder&gt;\&lt;Scheme&gt;.DraderexESF. With the built-in row that file is AmsDefault.DraderexESF,
    ''' the path every fallback in this class opens. Without such a row nothing is written.
    ''' </summary>
    Private Sub CreateAmsDefaultSchemeFile()
        Dim iRow As DataRow
        Dim rows() As DataRow
        Dim iOrigRow As DataRow
        Dim env As cEnvironment
        Dim saveName As String
        Try
            For Each iRow In mDS.Tables("UserSchemes").Rows
                If Not (iRow Is Nothing) Then
                    ' ToString before ToUpper keeps the comparison working when Scheme holds a
                    ' non-string value.
                    If iRow.Item("Scheme").ToString.ToUpper = "AMSDEFAULT" Then
                        ' The default scheme's colours come from its first detail row through the
                        ' nested relation.
                        rows = iRow.GetChildRows(mDS.Relations(0))
                        iOrigRow = rows(0)
                        env = New cEnvironment
                        With env
                            .CompanyName = "AMSDefault"
                            .UserName = "AMSDefault"
                            .DefaultScheme = iRow.Item("DefaultScheme")
                            .ColorBgForm = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgForm"))
                            .ColorBgPanel = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgPanel"))
                            .ColorFGFieldHeadings = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGFieldHeadings"))
                            .ColorFGUnderLine = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGUnderLine"))
                            .ColorFGLines = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGLines"))
                            .ColorFgNonKeyable = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGNonKeyable"))
                            .ColorBgKeyable = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgKeyable"))
                            .ColorFgKeyable = ColorTranslator.FromWin32(iOrigRow.Item("ColorFgKeyable"))
                            .ColorBgError = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgError"))
                            .ColorFgError = ColorTranslator.FromWin32(iOrigRow.Item("ColorFgError"))
                            .ColorBgMessage = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgMessage"))
                            .ColorFgMessage = ColorTranslator.FromWin32(iOrigRow.Item("ColorFgMessage"))
                            .ColorBgFKeys = ColorTranslator.FromWin32(iOrigRow.Item("ColorBgFKeys"))
                            .ColorFgFKeys = ColorTranslator.FromWin32(iOrigRow.Item("ColorFgFkeys"))
                            .ColorBGGrid = ColorTranslator.FromWin32(iOrigRow.Item("ColorBGGrid"))
                            .ColorFGGridLines = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGGridLines"))
                            .ColorBGGRidFixed = ColorTranslator.FromWin32(iOrigRow.Item("ColorBGGridHeading"))
                            .ColorFGGridFixed = ColorTranslator.FromWin32(iOrigRow.Item("ColorFGGridHeading"))
                            ' The name comes from the row's Scheme value, so a row renamed to
                            ' "AMSDEFAULT" would write AMSDEFAULT.DraderexESF, which Windows
                            ' treats as the same file.
                            saveName = System.Windows.Forms.Application.StartupPath & "\" & iRow.Item("Scheme") & ".DraderexESF"
                        End With
                        WriteEnvironmentSettingsFile(saveName, env.CompanyName, env.UserName,
                                                     iRow.Item("DefaultScheme"), env)
                        ' Stops after the first matching row, so a second AmsDefault row is never
                        ' written.
                        Exit For
                    End If
                End If
            Next
        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in CreateAmsDefaultSchemeFile.", excep)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Writes a plain-text scheme file: one header line, then 18 colours as Win32 integers, one per
    ''' line, in the fixed order that LoadDefaultSchemeFile reads back. FileMode.Create replaces any
    ''' existing file. Only the path and env are used to build the content. Errors are shown here
    ''' and not passed to the caller.
    ''' </summary>
    Friend Sub WriteEnvironmentSettingsFile(ByVal SchemeName As String, ByVal Company As String, _
                                            ByVal User As String, ByVal DefaultScheme As Boolean, _
                                            ByVal env As cEnvironment)
        Dim stream As FileStream
        Dim writer As StreamWriter
        Try
            stream = New FileStream(SchemeName, FileMode.Create, FileAccess.Write, FileShare.Read)
            writer = New StreamWriter(stream)
            ' The header line is read and discarded by LoadDefaultSchemeFile; the colours begin on
            ' the second line.
            writer.WriteLine("VelbeDor Settings file.")
            ' Each colour becomes red + green*256 + blue*65536; for example pure red (255, 0, 0)
            ' is written as 255.
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorBgForm))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorBgPanel))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFGFieldHeadings))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFGUnderLine))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFGLines))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFgNonKeyable))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorBgKeyable))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFgKeyable))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorBgError))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFgError))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorBgMessage))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFgMessage))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorBgFKeys))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFgFKeys))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorBGGrid))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFGGridLines))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorBGGRidFixed))
            writer.WriteLine(ColorTranslator.ToWin32(env.ColorFGGridFixed))
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in WriteEnvironmentSettingsFile.", ex)
        Finally
            ' Closing the writer flushes the buffered lines; the stream is closed as well in case
            ' the writer was never created.
            If writer IsNot Nothing Then writer.Close()
            If stream IsNot Nothing Then stream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Doubles each single quote so that a value can sit inside a quoted DataTable.Select literal;
    ''' "Smith's Co" becomes "Smith''s Co". Nothing is returned unchanged, and concatenating it
    ''' yields an empty literal ''.
    ''' </summary>
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Picks the scheme file in this order: the row for the current company and user, then the
    ''' AMSDefault row, then a recreated AmsDefault.DraderexESF. When several rows fit, the first
    ''' match wins.
    ''' </summary>
    Private Sub FindDefaultSchemeFile()
        Dim rows() As DataRow
        Dim iSchemeFileTable As DataTable
        Dim defaultSchemeFileName As String
        Try

            iSchemeFileTable = mDS.Tables("UserSchemeFiles")
            ' Builds a filter such as Company = 'C1' And UserName = 'user1'; the escaping stops a
            ' quote in either name from breaking the expression.
            rows = iSchemeFileTable.Select("Company = '" + EscapeFilterValue(mCompanyName) + "' And UserName = '" + _
                                           EscapeFilterValue(mUserName) + "'")
            If rows.Length > 0 Then
                defaultSchemeFileName = rows(0).Item("SchemeFile")
            Else
                rows = iSchemeFileTable.Select("Company = 'AMSDefault' And UserName = 'AMSDefault'")
                If rows.Length > 0 Then
                    defaultSchemeFileName = rows(0).Item("SchemeFile")
                Else
                    ' No matching row at all: the default file is rewritten, and because
                    ' defaultSchemeFileName stays Nothing, the branch below loads
                    ' AmsDefault.DraderexESF.
                    CreateAmsDefaultSchemeFile()
                End If
            End If

            If Not (defaultSchemeFileName Is Nothing) Then
                ' Only the file name of the stored path is used, looked up in the startup
                ' folder, so a path saved from another install folder still resolves. A failed
                ' load falls back to AmsDefault.DraderexESF.
                If Not (LoadDefaultSchemeFile(System.Windows.Forms.Application.StartupPath & "\" & System.IO.Path.GetFileName(defaultSchemeFileName))) Then
                    LoadDefaultSchemeFile(System.Windows.Forms.Application.StartupPath + "\AmsDefault.DraderexESF")
                End If
            Else
                'could not find a default scheme file - load amsdefault.
                LoadDefaultSchemeFile(System.Windows.Forms.Application.StartupPath + "\AmsDefault.DraderexESF")
            End If


        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in LoadDefaultSchemeFile.", excep)

        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Reads the 18 colours of a scheme file into the inherited colour properties and returns True
    ''' only when every line was read. A missing file falls back to AmsDefault.DraderexESF,
    ''' recreating it if needed. A file that cannot be parsed is moved aside. All other failures are
    ''' shown and return False.
    ''' </summary>
    Friend Function LoadDefaultSchemeFile(ByVal SchemeFileName As String) As Boolean
        Dim eStream As FileStream
        Dim reader As StreamReader
        Dim headerLine As String
        Try
            Try
                ' Read access with read sharing allows several readers of the same scheme file at
                ' once.
                eStream = New FileStream(SchemeFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Catch fnf As System.IO.FileNotFoundException
                ' Get the first default file that has been set up.
                Try
                    eStream = New FileStream(System.Windows.Forms.Application.StartupPath +
                                           "\AmsDefault.DraderexESF",
                                           FileMode.Open, FileAccess.Read, FileShare.Read)
                    'the file that we thought was the default was missing, so we'd better delete that reference in the xml file, and make amsdefault the scheme file.
                    DeleteSchemeFileFromXml(UserName, CompanyName, SchemeFileName)
                Catch fnfamd As System.IO.FileNotFoundException
                    'ams default file is missing too - recreate it, and delete references to the missing user scheme file in the xml file, and refer to amsdefault.
                    CreateAmsDefaultSchemeFile()
                    ' When CreateAmsDefaultSchemeFile writes nothing because no AmsDefault row
                    ' exists, this open throws FileNotFoundException, which the outer handler
                    ' reports and the function returns False.
                    eStream = New FileStream(System.Windows.Forms.Application.StartupPath +
                                            "\AmsDefault.DraderexESF",
                                            FileMode.Open, FileAccess.Read, FileShare.Read)
                End Try
            End Try
            ' From here on eStream is whichever of the three attempts succeeded.
            reader = New StreamReader(eStream)

            Try
                ' The header is read only to move past it; its text is not checked.
                headerLine = reader.ReadLine
                ' A line that is not an integer makes CType throw, which the handler below treats
                ' as a corrupt file; a line missing at end of file comes back as Nothing, which VB
                ' converts to 0, giving black.
                ColorBgForm = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorBgPanel = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFGFieldHeadings = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFGUnderLine = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFGLines = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFgNonKeyable = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorBgKeyable = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFgKeyable = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorBgError = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFgError = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorBgMessage = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFgMessage = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorBgFKeys = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFgFKeys = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorBGGrid = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFGGridLines = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorBGGRidFixed = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
                ColorFGGridFixed = ColorTranslator.FromWin32(CType(reader.ReadLine, Integer))
            Catch readExcep As Exception
                ' Both handles must be closed before the file can be copied and deleted below.
                If reader IsNot Nothing Then
                    reader.Close()
                    reader = Nothing
                End If
                If eStream IsNot Nothing Then
                    eStream.Close()
                    eStream = Nothing
                End If
                ' Removes the reference using the current company and user, so the next
                ' FindDefaultSchemeFile falls back to AMSDefault.
                DeleteSchemeFileFromXml(mUserName, mCompanyName, SchemeFileName)
                ' Copying with overwrite replaces any earlier copy; for example, Blue.DraderexESF
                ' is copied to Blue.DraderexESF-corrupt. Once the original is deleted, a later load
                ' of a missing AmsDefault.DraderexESF recreates it.
                System.IO.File.Copy(SchemeFileName, SchemeFileName & "-corrupt", True)
                System.IO.File.Delete(SchemeFileName)
                ' Rethrowing sends control to the general handler below, so the user sees this
                ' message and the function returns False, which makes FindDefaultSchemeFile try
                ' AmsDefault.DraderexESF.
                Throw New Exception("An error occurred reading the file. The file may be corrupt and has been renamed to '" & SchemeFileName & "-corrupt'.")
            End Try

            ' Set only after every colour line has been read; every path that returns earlier
            ' leaves the Function default of False.
            LoadDefaultSchemeFile = True

        Catch excep As FileNotFoundException
            ' A missing folder raises DirectoryNotFoundException rather than this type, so it
            ' skips the fallback chain above and reaches the general handler.
            GarreFenDlg.ShowError($"An error occurred in LoadDefaultSchemeFile. The Schem File '{SchemeFileName}' is missing.", excep)
        Catch excep As Exception
            GarreFenDlg.ShowError($"An error occurred in LoadDefaultSchemeFile. The Schem File '{SchemeFileName}' failed to load.", excep)
        Finally
            ' The handler above sets reader and eStream to Nothing after closing them, so these
            ' lines close them only when they are still open.
            If reader IsNot Nothing Then reader.Close()
            If eStream IsNot Nothing Then eStream.Close()
        End Try

    End Function

    ''' <summary>
    ''' Removes the first UserSchemeFiles row matching all three values exactly; if any argument is
    ''' Nothing or empty, nothing is changed. The removal stays in memory until WriteMainAppSettings
    ''' rewrites Schemes.xml.
    ''' </summary>
    Friend Sub DeleteSchemeFileFromXml(ByVal UserName As String, ByVal Company As String, ByVal FileName As String)
        Dim rows() As DataRow
        Dim iSchemeFileTable As DataTable
        Try

            If UserName Is Nothing OrElse UserName.Length = 0 Then
                Return
            End If
            If Company Is Nothing OrElse Company.Length = 0 Then
                Return
            End If
            If FileName Is Nothing OrElse FileName.Length = 0 Then
                Return
            End If

            iSchemeFileTable = mDS.Tables("UserSchemeFiles")

            ' All three values are escaped and compared as exact text, so a SchemeFile stored with
            ' a different folder path does not match.
            rows = iSchemeFileTable.Select("UserName='" + EscapeFilterValue(UserName) +
                                           "' And Company = '" + EscapeFilterValue(Company) + "' And SchemeFile = '" +
                                           EscapeFilterValue(FileName) + "'")

            If rows.Length > 0 AndAlso rows(0) IsNot Nothing Then
                ' Rows.Remove drops the row outright instead of marking it deleted, so a later
                ' WriteXml leaves it out.
                iSchemeFileTable.Rows.Remove(rows(0))
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DeleteSchemeFileFromXml.", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Merges tables read from Schemes.xml into mDS. Keyed tables update rows whose key already
    ''' exists and add the others; every other table copies the file's first row onto each existing
    ''' row. Tables are handled in mDS order, so UserSchemes rows exist before detail rows that
    ''' refer to them are added.
    ''' </summary>
    Private Sub UpdateDataSet(ByVal xmlDS As DataSet)
        Dim iRow As DataRow
        Dim iColumn As DataColumn
        Try
            For Each iDataTable As DataTable In mDS.Tables
                ' Nothing when the file has no table of this name; each branch then leaves the
                ' defaults untouched.
                Dim xmlTable As DataTable = xmlDS.Tables(iDataTable.TableName)

                Select Case iDataTable.TableName
                    Case "UserSchemes"

                        If Not (xmlTable Is Nothing) Then
                            For Each xmlrow As DataRow In xmlTable.Rows
                                ' Finds the existing row by its single-column primary key. If the
                                ' file's table lacks SchemeID, this throws outside the inner Try
                                ' and the outer handler ends the whole merge.
                                iRow = iDataTable.Rows.Find(xmlrow.Item("SchemeID"))
                                If Not (iRow Is Nothing) Then
                                    Try
                                        ' One Try covers the whole column loop, so a column
                                        ' missing from the file stops copying for that row at that
                                        ' column; the remaining columns keep their earlier values.
                                        For Each iColumn In iDataTable.Columns
                                            iRow.Item(iColumn.ColumnName) = xmlrow.Item(iColumn.ColumnName)
                                        Next
                                    Catch excep As Exception
                                    End Try

                                Else
                                    iRow = iDataTable.NewRow
                                    Try
                                        For Each iColumn In iDataTable.Columns
                                            iRow.Item(iColumn.ColumnName) = xmlrow.Item(iColumn.ColumnName)
                                        Next
                                    Catch eException As Exception
                                    End Try
                                    ' The row is added even when the copy above stopped part way;
                                    ' a duplicate key or a detail row without a parent scheme
                                    ' throws here and ends the merge.
                                    iDataTable.Rows.Add(iRow)
                                End If
                            Next
                        End If
                    Case "UserSchemesDetail"
                        If Not (xmlTable Is Nothing) Then
                            For Each xmlrow As DataRow In xmlTable.Rows
                                ' Detail rows are matched by SchemeDetailID; their SchemeID must
                                ' already exist in UserSchemes because of the relation's foreign
                                ' key.
                                iRow = iDataTable.Rows.Find(xmlrow.Item("SchemeDetailID"))
                                If Not (iRow Is Nothing) Then
                                    Try
                                        For Each iColumn In iDataTable.Columns
                                            iRow.Item(iColumn.ColumnName) = xmlrow.Item(iColumn.ColumnName)
                                        Next
                                    Catch excep As Exception
                                    End Try

                                Else
                                    iRow = iDataTable.NewRow
                                    Try
                                        For Each iColumn In iDataTable.Columns
                                            iRow.Item(iColumn.ColumnName) = xmlrow.Item(iColumn.ColumnName)
                                        Next
                                    Catch excep As Exception
                                    End Try
                                    iDataTable.Rows.Add(iRow)
                                End If

                            Next
                        End If
                    ' CreateDataSet builds no ToolBarButtons table, so this case applies only if
                    ' one has been added to mDS elsewhere.
                    Case "ToolBarButtons"
                        If Not (xmlTable Is Nothing) Then
                            For Each xmlrow As DataRow In xmlTable.Rows
                                Try
                                    iRow = iDataTable.Rows.Find(xmlrow.Item("RowID"))
                                Catch excep As ArgumentException
                                End Try
                                If Not (iRow Is Nothing) Then
                                    Try
                                        For Each iColumn In iDataTable.Columns
                                            iRow.Item(iColumn.ColumnName) = xmlrow.Item(iColumn.ColumnName)
                                        Next
                                    Catch excep As Exception
                                    End Try

                                Else
                                    iRow = iDataTable.NewRow
                                    Try
                                        For Each iColumn In iDataTable.Columns
                                            iRow.Item(iColumn.ColumnName) = xmlrow.Item(iColumn.ColumnName)
                                        Next
                                    Catch excep As Exception
                                    End Try
                                    iDataTable.Rows.Add(iRow)
                                End If
                            Next
                        End If
                    Case "UserSchemeFiles"
                        If Not (xmlTable Is Nothing) Then
                            For Each xmlrow As DataRow In xmlTable.Rows
                                ' UserSchemeFiles rows are matched by RowID, so a file row with a
                                ' new RowID is added alongside the built-in AMSDefault row instead
                                ' of replacing it.
                                iRow = iDataTable.Rows.Find(xmlrow.Item("RowID"))
                                If Not (iRow Is Nothing) Then
                                    Try
                                        For Each iColumn In iDataTable.Columns
                                            iRow.Item(iColumn.ColumnName) = xmlrow.Item(iColumn.ColumnName)
                                        Next
                                    Catch excep As Exception
                                    End Try

                                Else
                                    iRow = iDataTable.NewRow
                                    Try
                                        For Each iColumn In iDataTable.Columns
                                            iRow.Item(iColumn.ColumnName) = xmlrow.Item(iColumn.ColumnName)
                                        Next
                                    Catch excep As Exception
                                    End Try
                                    iDataTable.Rows.Add(iRow)
                                End If
                            Next

                        End If
                    ' Single-row tables such as MainAppSettings and SystemSettings: the file's
                    ' first row is copied onto every existing row, one column at a time, so a
                    ' single failing column does not block the rest.
                    Case Else
                        If Not (xmlTable Is Nothing) Then
                            If xmlTable.Rows.Count > 0 Then
                                iRow = xmlTable.Rows.Item(0)
                                For Each iExistingRow As DataRow In iDataTable.Rows
                                    For Each iColumn In iDataTable.Columns
                                        Try
                                            iExistingRow.Item(iColumn.ColumnName) = iRow.Item(iColumn.ColumnName)
                                        Catch excep As Exception
                                        End Try
                                    Next

                                Next
                            End If
                        End If

                End Select
                ' Marks the merged rows unchanged so the table no longer shows them as pending
                ' edits.
                iDataTable.AcceptChanges()
            Next
        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.UpdateDataSet.", excep)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Copies the fields into the first MainAppSettings row and then replaces Schemes.xml with the
    ''' whole DataSet and its schema, so scheme rows, scheme-file rows and the stored conversion
    ''' flag are saved too. Lock failures are logged; other errors are shown.
    ''' </summary>
    Public Sub WriteMainAppSettings()
        Dim iRow As DataRow
        Dim fileStream As FileStream
        Dim xmlFileWriter As TextWriter
        Dim iSettingsTable As DataTable
        Try
            If gTraceEnabled Then GarreFenDlg.LogMessage($"In {NameOf(cEnvironment)}:{NameOf(WriteMainAppSettings)}")

            'Make sure that the SchemesXmlFile has been specified.
            'If it has not then exit immediately.
            If mSchemesXmlFile Is Nothing Then Exit Sub

            iSettingsTable = mDS.Tables("MainAppSettings")

            If Not (iSettingsTable Is Nothing) Then
                iRow = iSettingsTable.Rows(0)
                iRow.Item("TreeViewWidth") = mTreeViewWidth
                iRow.Item("ShowDate") = mShowDate
                iRow.Item("ShowTime") = mShowTime
                iRow.Item("ShowStatusBar") = mShowStatusBar
                iRow.Item("ShowToolBar") = mShowToolBar
                iRow.Item("ShowMenuTree") = mShowMenuTree
                iRow.Item("ShowFavorites") = mShowFavorites
                iRow.Item("ShowHelp") = mShowHelp
                iRow.Item("UseSelectWizard") = mUseSelectWizard
                iRow.Item("HelpWindowHeight") = mHelpWindowHeight
                ' Colours go back as Win32 integers, the form GetAppSettings converts with
                ' FromWin32.
                iRow.Item("TreeBackColor") = ColorTranslator.ToWin32(mTreeBackColor)
                iRow.Item("TreeForeColor") = ColorTranslator.ToWin32(mTreeForeColor)
                iRow.Item("TreeActiveForeColor") = ColorTranslator.ToWin32(mActiveForeColor)
                iRow.Item("TreeActiveBackColor") = ColorTranslator.ToWin32(mActiveBackColor)
                iRow.Item("TreeLoadedForeColor") = ColorTranslator.ToWin32(mLoadedForeColor)
                iRow.Item("TreeLoadedBackColor") = ColorTranslator.ToWin32(mLoadedBackColor)
                iRow.Item("ArrowTab") = mArrowTab
                iRow.Item("AutoTab") = mAutoTab
                iRow.Item("SelectMode") = mSelectOn
                iRow.Item("InsertStartUpMode") = mInsertStartUpMode
                iRow.Item("MapPlusKeyToTabKey") = mMapPlusKeyToTabKey
                iRow.Item("AllowBeep") = mAllowBeeping
                iRow.Item("ChildFormWidth") = mChildFormWidth
                iRow.Item("ChildFormHeight") = mChildFormHeight
                iRow.Item("MdiWindowLeftPercent") = mMdiWindowLeftPercent
                iRow.Item("MdiWindowTopPercent") = mMdiWindowTopPercent
                iRow.Item("MdiWindowWidthPercent") = mMdiWindowWidthPercent
                iRow.Item("MdiWindowHeightPercent") = mMdiWindowHeightPercent
                iRow.Item("MdiWindowState") = mMdiWindowState
                iRow.Item("DataSourcePath") = mDataSourcePath
            End If

            Try
                ' FileMode.Create truncates an existing Schemes.xml, so the file holds only what
                ' the WriteXml call below produces.
                fileStream = New FileStream(mSchemesXmlFile, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                xmlFileWriter = New StreamWriter(fileStream)
            Catch ioExcep As IOException
                GarreFenDlg.ShowError(ioExcep.Message, ioExcep)
            Catch excep As Exception
                GarreFenDlg.ShowError("An exception occurred creating or opening the SchemesXmlFile.", excep)
            End Try

            ' Writing the schema lets GetAppSettings read it back with ReadSchema and recover the
            ' column types, including the Boolean ConvertedToSchemeFiles column.
            mDS.WriteXml(xmlFileWriter, XmlWriteMode.WriteSchema)

        Catch excep As Exception
            'System.IO.IOException & System.UnauthorizedAccessException
            If excep.Message.StartsWith("The process cannot access the file") Then
                ' Matches the English text of the framework's file-in-use message, as
                ' GetAppSettings does, so a locked file is only logged.
                GarreFenDlg.LogMessage($"cEnvironment.WriteMainAppSettings - couldn't access the Schemes.xml file. {excep.Message}")
            Else
                GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.WriteMainAppSettings.", excep)
            End If


        Finally
            ' Closing the writer flushes the XML; the stream is closed too in case the writer was
            ' never created.
            If xmlFileWriter IsNot Nothing Then xmlFileWriter.Close()
            If fileStream IsNot Nothing Then fileStream.Close()
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("Leave cEnvironment:WriteMainAppSettings")

        End Try

    End Sub

    ''' <summary>
    ''' Ensures the SystemSettings table exists and adds one row with blank ModulePath and
    ''' ReportPath; each call adds another row.
    ''' </summary>
    Private Sub CreateSystemSettings()
        Dim ioColumns(2) As DataColumn
        Dim iRow As DataRow
        Dim iTable As DataTable
        Try
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("In cEnvironment:CreateSystemSettings")

            iTable = New DataTable("SystemSettings")

            If Not mDS.Tables.Contains(iTable.TableName) Then
                ioColumns(0) = New DataColumn("ModulePath")
                ioColumns(1) = New DataColumn("ReportPath")
                ioColumns(2) = New DataColumn("RowID")
                ' All three columns are untyped, so they hold text until RowID is made
                ' auto-increment below.
                iTable.Columns.AddRange(ioColumns)
                mDS.Tables.Add(iTable)
                ' A two-slot array with only the first slot filled, so the primary key is RowID
                ' alone.
                ioColumns = New DataColumn(1) {}
                ioColumns(0) = mDS.Tables("SystemSettings").Columns("RowID")
                ' Turning on AutoIncrement switches the untyped RowID column to Int32, and the
                ' seed of 1 gives the first row RowID 1.
                ioColumns(0).AutoIncrement = True
                ioColumns(0).AutoIncrementSeed = 1
                mDS.Tables("SystemSettings").PrimaryKey = ioColumns
            Else
                ' Reuses the table already in mDS; the new DataTable built above is then
                ' discarded.
                iTable = mDS.Tables(iTable.TableName)
            End If

            ' Add a blank row.
            iRow = iTable.NewRow()
            iRow.Item("ModulePath") = ""
            iRow.Item("ReportPath") = ""
            iTable.Rows.Add(iRow)

        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.CreateSystemSettings.", excep)
        Finally
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("Leave cEnvironment:CreateSystemSettings")
        End Try

    End Sub

    ''' <summary>
    ''' Ensures the MainAppSettings table exists and adds one row of defaults. It sets the matching
    ''' fields at the same time, so fields and row agree before any file is read.
    ''' ConvertedToSchemeFiles is left DBNull in this row, which GetAppSettings treats as not yet
    ''' converted.
    ''' </summary>
    Private Sub CreateMainAppSettings()

        ' Slots 1 to 32 are filled and slot 0 is left Nothing; AddRange skips the Nothing entry,
        ' so the table gets 32 columns.
        Dim iColumns(32) As DataColumn
        Dim iRow As DataRow
        Dim iTable As DataTable
        Try
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("In cEnvironment:CreateMainAppSettings")
            iTable = New DataTable("MainAppSettings")

            If Not mDS.Tables.Contains(iTable.TableName) Then
                ' Create MainAppSettings Table
                iColumns(1) = New DataColumn("ShowDate")
                iColumns(2) = New DataColumn("ShowTime")
                iColumns(3) = New DataColumn("ShowStatusBar")
                iColumns(4) = New DataColumn("ShowToolbar")
                iColumns(5) = New DataColumn("TreeViewWidth")
                iColumns(6) = New DataColumn("TreeBackColor")
                iColumns(7) = New DataColumn("TreeForeColor")
                iColumns(8) = New DataColumn("TreeActiveForeColor")
                iColumns(9) = New DataColumn("TreeActiveBackColor")
                iColumns(10) = New DataColumn("TreeLoadedForeColor")
                iColumns(11) = New DataColumn("TreeLoadedBackColor")
                iColumns(12) = New DataColumn("ArrowTab")
                iColumns(13) = New DataColumn("AutoTab")
                iColumns(14) = New DataColumn("SelectMode")
                iColumns(15) = New DataColumn("InsertStartUpMode")
                iColumns(16) = New DataColumn("AllowBeep")
                iColumns(17) = New DataColumn("ChildFormWidth")
                iColumns(18) = New DataColumn("ChildFormHeight")
                iColumns(19) = New DataColumn("ShowMenuTree")
                iColumns(20) = New DataColumn("ShowHelp")
                iColumns(21) = New DataColumn("HelpWindowHeight")
                iColumns(22) = New DataColumn("MdiWindowLeftPercent")
                iColumns(23) = New DataColumn("MdiWindowTopPercent")
                iColumns(24) = New DataColumn("MdiWindowWidthPercent")
                iColumns(25) = New DataColumn("MdiWindowHeightPercent")
                iColumns(26) = New DataColumn("MdiWindowState")
                iColumns(27) = New DataColumn("DataSourcePath")
                iColumns(28) = New DataColumn("RowID")
                iColumns(29) = New DataColumn("ShowFavorites")
                iColumns(30) = New DataColumn("MapPlusKeyToTabKey")
                iColumns(31) = New DataColumn("ConvertedToSchemeFiles")
                ' Only this column gets a type; every other column defaults to String, which is
                ' why GetAppSettings relies on run-time conversion under Option Strict Off.
                iColumns(31).DataType = System.Type.GetType("System.Boolean")
                iColumns(32) = New DataColumn("UseSelectWizard")
                mDS.Tables.Add(iTable)
                iTable.Columns.AddRange(iColumns)
                ' The two-slot array leaves the primary key as RowID alone; setting AutoIncrement
                ' makes that column Int32.
                ReDim iColumns(1)
                iColumns(0) = mDS.Tables("MainAppSettings").Columns("RowID")
                iColumns(0).AutoIncrement = True
                iColumns(0).AutoIncrementSeed = 1
                mDS.Tables("MainAppSettings").PrimaryKey = iColumns
            Else
                ' Reuses the existing table; another default row is still appended below.
                iTable = mDS.Tables(iTable.TableName)
            End If

            'Add initial records
            iRow = iTable.NewRow()
            ' Default row to false.
            mArrowTab = True
            mAutoTab = True
            mSelectOn = False
            mInsertStartUpMode = False
            mAllowBeeping = False
            mMapPlusKeyToTabKey = True
            mUseSelectWizard = True
            iRow.Item("ArrowTab") = mArrowTab
            iRow.Item("AutoTab") = mAutoTab
            iRow.Item("SelectMode") = mSelectOn
            iRow.Item("InsertStartUpMode") = mInsertStartUpMode
            iRow.Item("AllowBeep") = mAllowBeeping
            iRow.Item("MapPlusKeyToTabKey") = mMapPlusKeyToTabKey
            ' Default child form size of 722 by 585, stored as text in the row.
            mChildFormWidth = 722
            mChildFormHeight = 585
            iRow.Item("ChildFormWidth") = mChildFormWidth
            iRow.Item("ChildFormHeight") = mChildFormHeight
            mTreeViewWidth = 0.15
            mTreeBackColor = System.Drawing.Color.AliceBlue
            mTreeForeColor = Color.Black
            mActiveBackColor = Color.White
            mActiveForeColor = Color.Blue
            mLoadedBackColor = System.Drawing.Color.AliceBlue
            mLoadedForeColor = Color.Black
            iRow.Item("TreeViewWidth") = mTreeViewWidth
            iRow.Item("TreeBackColor") = ColorTranslator.ToWin32(mTreeBackColor)
            iRow.Item("TreeForeColor") = ColorTranslator.ToWin32(mTreeForeColor)
            iRow.Item("TreeActiveBackColor") = ColorTranslator.ToWin32(mActiveBackColor)
            iRow.Item("TreeActiveForeColor") = ColorTranslator.ToWin32(mActiveForeColor)
            iRow.Item("TreeLoadedBackColor") = ColorTranslator.ToWin32(mLoadedBackColor)
            iRow.Item("TreeLoadedForeColor") = ColorTranslator.ToWin32(mLoadedForeColor)
            ' Default row to false.
            mShowStatusBar = True
            mShowToolBar = True
            mShowMenuTree = True
            mShowHelp = False
            mUseSelectWizard = True
            mHelpWindowHeight = 0.1
            mShowTime = True
            mShowDate = True
            mShowFavorites = True
            iRow.Item("ShowStatusBar") = mShowStatusBar
            iRow.Item("ShowToolBar") = mShowToolBar
            iRow.Item("ShowMenuTree") = mShowMenuTree
            iRow.Item("ShowHelp") = mShowHelp
            iRow.Item("ShowTime") = mShowTime
            iRow.Item("ShowDate") = mShowDate
            iRow.Item("HelpWindowHeight") = mHelpWindowHeight
            iRow.Item("ShowFavorites") = mShowFavorites
            iRow.Item("UseSelectWizard") = mUseSelectWizard
            mMdiWindowLeftPercent = 0.1
            mMdiWindowTopPercent = 0.1
            mMdiWindowWidthPercent = 0.8
            mMdiWindowHeightPercent = 0.8
            mMdiWindowState = FormWindowState.Normal
            ' At construction the user and company names are still Nothing, so this gives <app
            ' dir>\Users\\\DataSource; CreateAmsDirectories later replaces it with the full path
            ' that includes the server folder.
            mDataSourcePath = appPath.Directory + "\Users\" + mUserName + "\" + mCompanyName + "\DataSource"
            iRow.Item("MdiWindowLeftPercent") = mMdiWindowLeftPercent
            iRow.Item("MdiWindowTopPercent") = mMdiWindowTopPercent
            iRow.Item("MdiWindowWidthPercent") = mMdiWindowWidthPercent
            iRow.Item("MdiWindowHeightPercent") = mMdiWindowHeightPercent
            iRow.Item("MdiWindowState") = mMdiWindowState
            iRow.Item("DataSourcePath") = mDataSourcePath
            ' The row's RowID is assigned automatically, 1 in a new table.
            iTable.Rows.Add(iRow)

        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.CreateMainAppSettings.", excep)
        Finally
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("Leave cEnvironment:CreateMainAppSettings")
        End Try

    End Sub
    ''' <summary>
    ''' Ensures the three scheme tables exist, then adds the built-in AmsDefault scheme: one
    ''' UserSchemes row, one detail row of colours linked by SchemeID, and one UserSchemeFiles row
    ''' pointing at AmsDefault.DraderexESF in the startup folder.
    ''' </summary>
    Private Sub CreateAmsDefaultUserScheme()

        Dim iColumns() As DataColumn
        Dim iRow As DataRow
        Dim iTable As DataTable
        Dim schemeID As Integer
        Try
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("In cEnvironment:CreateAmsDefaultUserScheme")

            ' Five slots with four filled; AddRange skips the empty slot.
            ReDim iColumns(4)
            If Not mDS.Tables.Contains("UserSchemes") Then
                iTable = New DataTable("UserSchemes")
                iColumns(0) = New DataColumn("SchemeID")
                iColumns(1) = New DataColumn("UserName")
                iColumns(2) = New DataColumn("Scheme")
                iColumns(3) = New DataColumn("DefaultScheme")
                mDS.Tables.Add(iTable)
                mDS.Tables("UserSchemes").Columns.AddRange(iColumns)
                ReDim iColumns(1)
                iColumns(0) = mDS.Tables("UserSchemes").Columns("SchemeID")
                ' Turning on AutoIncrement switches the untyped SchemeID to Int32, which matches
                ' the Integer SchemeID on the detail table so the relation in CreateDataSet can be
                ' built.
                iColumns(0).AutoIncrement = True
                iColumns(0).AutoIncrementSeed = 1
                mDS.Tables("UserSchemes").PrimaryKey = iColumns
            End If

            If Not mDS.Tables.Contains("UserSchemesDetail") Then
                iTable = New DataTable("UserSchemesDetail")
                mDS.Tables.Add(iTable)
                ReDim iColumns(20)
                iColumns(0) = New DataColumn("SchemeDetailID")
                ' Typed Integer explicitly so that it matches the parent key's Int32 type.
                iColumns(1) = New DataColumn("SchemeID", GetType(Integer))
                iColumns(2) = New DataColumn("ColorBgForm")
                iColumns(3) = New DataColumn("ColorBgPanel")
                iColumns(4) = New DataColumn("ColorFGFieldHeadings")
                iColumns(5) = New DataColumn("ColorFGUnderline")
                iColumns(6) = New DataColumn("ColorBgKeyable")
                iColumns(7) = New DataColumn("ColorFgKeyable")
                iColumns(8) = New DataColumn("ColorBgError")
                iColumns(9) = New DataColumn("ColorFgError")
                iColumns(10) = New DataColumn("ColorFGNonKeyable")
                iColumns(11) = New DataColumn("ColorBgMessage")
                iColumns(12) = New DataColumn("ColorFgMessage")
                iColumns(13) = New DataColumn("ColorBgFKeys")
                iColumns(14) = New DataColumn("ColorFgFKeys")
                iColumns(15) = New DataColumn("ColorFGLines")
                iColumns(16) = New DataColumn("ColorBGGrid")
                iColumns(17) = New DataColumn("ColorFGGridLines")
                iColumns(18) = New DataColumn("ColorBGGridHeading")
                iColumns(19) = New DataColumn("ColorFGGridHeading")
                mDS.Tables("UserSchemesDetail").Columns.AddRange(iColumns)
                ReDim iColumns(1)
                iColumns(0) = mDS.Tables("UserSchemesDetail").Columns("SchemeDetailID")
                iColumns(0).AutoIncrement = True
                iColumns(0).AutoIncrementSeed = 1
                mDS.Tables("UserSchemesDetail").PrimaryKey = iColumns
            End If

            If Not mDS.Tables.Contains("UserSchemesFiles") Then
                iTable = New DataTable("UserSchemeFiles")
                ReDim iColumns(4)
                iColumns(0) = New DataColumn("Company")
                iColumns(1) = New DataColumn("UserName")
                iColumns(2) = New DataColumn("SchemeFile")
                iColumns(3) = New DataColumn("RowID")
                mDS.Tables.Add(iTable)
                mDS.Tables("UserSchemeFiles").Columns.AddRange(iColumns)
                ReDim iColumns(1)
                iColumns(0) = mDS.Tables("UserSchemeFiles").Columns("RowID")
                iColumns(0).AutoIncrement = True
                iColumns(0).AutoIncrementSeed = 1
                mDS.Tables("UserSchemeFiles").PrimaryKey = iColumns
            End If

            iRow = mDS.Tables("UserSchemes").NewRow
            iRow.Item("UserName") = "AMS"
            iRow.Item("Scheme") = "AmsDefault"
            ' Stored as the text "1"; readers convert it to Boolean True at run time.
            iRow.Item("DefaultScheme") = "1"
            mDS.Tables("UserSchemes").Rows.Add(iRow)
            ' Reads back the auto-assigned key, 1 in a new table, to link the detail row to its
            ' scheme.
            schemeID = CType(iRow.Item("SchemeID"), Integer)

            'enter detail row
            iRow = mDS.Tables("UserSchemesDetail").NewRow
            iRow.Item("SchemeID") = schemeID
            ' Column lookup by name ignores case when only one column matches, so "colorBgForm"
            ' finds ColorBgForm and "colorFGUnderLine" finds ColorFGUnderline.
            iRow.Item("colorBgForm") = RGB(&HC8, &HC8, &HC8)
            iRow.Item("colorBgpanel") = RGB(&HF0, &HF0, &HF0)
            iRow.Item("colorFGFieldHeadings") = RGB(&H0, &H41, &H82)
            iRow.Item("colorFGUnderLine") = RGB(&H88, &H0, &H0)
            iRow.Item("colorFGLines") = RGB(&H0, &H9D, &H9D)
            iRow.Item("ColorFgNonKeyable") = RGB(0, 0, 0)
            iRow.Item("ColorBgKeyable") = RGB(&HC2, &HE2, &HD5)
            iRow.Item("ColorFgKeyable") = RGB(&H0, &H0, &H0)
            iRow.Item("ColorBgError") = RGB(&H15, &HB5, &HA0)
            iRow.Item("ColorFgError") = RGB(&HC1, &H0, &H0)
            iRow.Item("ColorBgMessage") = RGB(&HFF, &HF7, &HC6)
            iRow.Item("ColorFgMessage") = RGB(&HFF, &H1A, &H0)
            iRow.Item("ColorBgFKeys") = RGB(&HB5, &HBE, &HDF)
            iRow.Item("ColorFgFKeys") = RGB(0, 0, 0)
            iRow.Item("ColorBGGrid") = RGB(&HFF, &HFF, &HFF)
            iRow.Item("ColorFGGridLines") = RGB(0, 0, 0)
            iRow.Item("ColorBGGridHeading") = RGB(&HB5, &HBE, &HDF)
            iRow.Item("ColorFGGridHeading") = RGB(0, 0, 0)
            mDS.Tables("UserSchemesDetail").Rows.Add(iRow)
            'create AmsDefault .DraderexESF file
            iRow = mDS.Tables("UserSchemeFiles").NewRow
            iRow.Item("Company") = "AMSDefault"
            iRow.Item("UserName") = "AMSDefault"
            ' The full startup path is stored, but FindDefaultSchemeFile keeps only the file name
            ' and looks it up in the current startup folder.
            iRow.Item("SchemeFile") = System.Windows.Forms.Application.StartupPath & "\AmsDefault.DraderexESF"
            mDS.Tables("UserSchemeFiles").Rows.Add(iRow)

        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.CreateAmsDefaultUserScheme.", excep)
        Finally
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("Leave cEnvironment:CreateAmsDefaultUserScheme")
        End Try

    End Sub

    Public Sub CreateAmsDirectories()
        Try
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("In modMain:CreateAmsDirectories")
            'Create a directory called Users off the main application directory
            If Not CreateDirectory(appPath.Directory + "\Users") Then
                GarreFenDlg.ShowError("Could not create directory " + appPath.Directory + "\Users", Nothing)
            End If

            ' Set before the folder is created, so the path is assigned even if the creation below
            ' fails.
            mSchemesXmlFile = appPath.Directory + "\Users\" + mUserName + "\Schemes.xml"
            'Create a directory for this Windows User
            If Not CreateDirectory(appPath.Directory + "\Users\" + mUserName) Then
                GarreFenDlg.ShowError("Could not create directory " + mUserName, Nothing)
            End If

            ' A blank server becomes "Local", and the field keeps that value, so later paths and
            ' callers see "Local".
            If mServerName Is Nothing OrElse mServerName.Length = 0 Then
                mServerName = "Local"
            End If
            ' Directory.CreateDirectory also creates any missing parent folders, so the server
            ' folder is created along with the company folder.
            If Not CreateDirectory(appPath.Directory + "\Users\" + mUserName + "\" + mServerName + "\" + mCompanyName) Then
                GarreFenDlg.ShowError("Could not create directory " & mUserName + "\" + mServerName + "\" + mCompanyName, Nothing)
            End If

            If Not CreateDirectory(appPath.Directory + "\Users\" + mUserName + "\" + mServerName + "\" + mCompanyName) Then
                GarreFenDlg.ShowError("Could not create directory " + mUserName + "\" + mServerName + "\" + mCompanyName, Nothing)
            End If
            ' The per-user folder, which is also where Schemes.xml lives.
            mUsersPath = appPath.Directory + "\Users\" + mUserName
            'Create a directory for this Company
            mDataSourcePath = appPath.Directory + "\Users\" + mUserName + "\" + mServerName + "\" + mCompanyName + "\DataSource"
            If Not CreateDirectory(mDataSourcePath) Then
                GarreFenDlg.ShowError("Could not create directory " + mDataSourcePath, Nothing)
            End If

            mInboxPath = appPath.Directory + "\Users\" + mUserName + "\" + mServerName + "\" + mCompanyName + "\Inbox"
            If Not CreateDirectory(mInboxPath) Then
                GarreFenDlg.ShowError("Could not create directory " & mInboxPath, Nothing)
            End If

        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.CreateAmsDirectories.", excep)
        Finally
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("Leave modMain:CreateAmsDirectories")
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the folder already exists or is created. On an exception it shows the
    ''' error and falls through to the Function default of False, which callers use to show their
    ''' own message.
    ''' </summary>
    Private Function CreateDirectory(ByVal sPath As String) As Boolean
        Try
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("In mdiMain:CreateDirectory")
            If Not Directory.Exists(sPath) Then
                Directory.CreateDirectory(sPath)
            End If
            Return True
        Catch excep As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.CreateAmsDirecty.", excep)
        Finally
            If (gTraceEnabled) Then GarreFenDlg.LogMessage("Leave mdiMain:CreateDirectory")
        End Try


    End Function


#Region " IDisposable Support "

    ''' <summary>
    ''' Releases the DataSet and dialog. A Clone made with MemberwiseClone holds the same DataSet
    ''' and form references, so disposing either instance affects both.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Acts only on the first call with disposing True; a call with False does nothing. The
    ''' disposed flag is set inside the Try, so an exception before it leaves the instance able to
    ''' try again.
    ''' </summary>
    Protected Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not (disposed) Then
            ' If disposing equals true, dispose all managed
            ' and unmanaged resources.
            If (disposing) Then
                Try
                    ' Dispose managed resources.
                    If mDS IsNot Nothing Then
                        ' Setting the field to Nothing afterwards makes any later access through
                        ' this instance fail on a null reference instead of reaching a disposed
                        ' DataSet.
                        mDS.Dispose()
                        mDS = Nothing
                    End If

                    If frm Is Nothing = False Then
                        ' Closing before disposing lets a dialog that is still open go through its
                        ' normal close.
                        frm.Close()
                        frm.Dispose()
                        frm = Nothing
                    End If

                    If Me.EnvForm Is Nothing = False Then
                        EnvForm.Close()
                        EnvForm.Dispose()
                    End If

                    If appPath Is Nothing = False Then
                        appPath = Nothing
                    End If

                    ' Set last, so the flag records that every release step above completed.
                    disposed = True
                    GC.SuppressFinalize(Me)

                Catch excep As Exception
                    GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.Dispose.", excep)
                End Try
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns the scheme name, which is Nothing unless SchemeName has been set.
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = mSchemeName
    End Function

    ''' <summary>
    ''' A shallow copy: colours, numbers and flags are copied, while the DataSet, dialog,
    ''' application directory and event handler lists are shared with the original, so the clone
    ''' raises events to the same listeners.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Clone = Me.MemberwiseClone
    End Function

End Class

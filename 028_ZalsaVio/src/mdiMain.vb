' Holds the state of the main MDI window as fields, constants and three fixed-value properties:
' grids, timers, a keyboard hook, connection and session flags, printing and file-request
' collections, menu-tree state, window bounds and the menu and toolbar items. No methods appear
' here, so each field keeps its language default until other code assigns it: False for Boolean, 0
' for numbers, Nothing for object references, Date.MinValue for Date, and all-zero values for
' Rectangle, Size, Point and RECT.
Imports System
Imports System.IO.File
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms

Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports nJFLib
Imports NJFLib.Controls.SpellChecker.Core
Imports NJFLib.Controls

Imports DalreLix
Imports Draderex.Utils
Imports SoltaVel

Imports Microsoft.Win32


Imports DalraNex.modMain

Imports MileVan
Imports MileVan.DraderexAgentData
Imports FenvoZa.Messaging
Imports SolvoVia.SolvoVia

Imports TalmeLio

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    ''' <summary>
    ''' Friend rather than Private, so other code in the same assembly can reach both grids; they
    ''' stay Nothing until assigned.
    ''' </summary>
    Friend grdInbox As DeliveryGrid
    Friend grdDeleted As DeliveryGrid

    ''' <summary>
    ''' Created along with the form, and WithEvents lets Handles clauses in this class bind to its
    ''' Tick event; a Windows.Forms timer raises Tick on the UI thread through the message loop.
    ''' </summary>
    Private WithEvents mShutDownClientTimer As New System.Windows.Forms.Timer()

    Private Const TreeViewCtxFontItemNum As Integer = 12


    ''' <summary>
    ''' A Public Const is copied into every assembly that references it, so changing this file name
    ''' requires rebuilding those assemblies.
    ''' </summary>
    Public Const ReportViewerExeName As String = "BelreLin.exe"

#Region " Delegates "

#End Region
    Private mCheckedForFailedPrintJobs As Boolean
    Private mPrintFailedToPrintFiles As Boolean

#Region " Declarations "

#End Region


#Region " Public Variables "

    Public meNormalWindowStateBounds As Rectangle
    Public meNonMinimizedWindowStateClientRect As Rectangle
    ''' <summary>
    ''' Its default is FormWindowState.Normal (value 0), so it reads as Normal until a real state is
    ''' stored.
    ''' </summary>
    Private mPriorNonMinimizedWindowState As FormWindowState
    Public mRestrictToMenu As Boolean

    Private mDBFailureShownToUser As Boolean
    Private mDeliverFailureShownToUser As Boolean
    Private frmPrintScreen As PrintScreen
    Private mFrmExiting As Exiting
    Private mTunnelErrorMsg As TunnelConnectionMsgBox

#End Region


#Region " Private Declarations "

    Private mNumberOfDisconnects As Integer
    Private mLockDeliveryGrid As Boolean

    Private mSendSignOff As Boolean
    Private mTimeToWaitForShutDown As Integer

    Private mSentExitRetToMenuSystem As Boolean
    ''' <summary>
    ''' Created with the form, unlike mUpdateByteCountTimer; WithEvents means its handlers are
    ''' attached from the moment the instance is assigned.
    ''' </summary>
    Private WithEvents mTypeAhead As New KeyBoardHook()
    Public mDraderexServerIsGoingDown As Boolean
#End Region

#Region " Public Declarations "

    Private mClientStartedDateTime As Date
    Private mTreeNodeMenuOption As String
    Private mUserAbandonedSession As Boolean
#End Region

#Region "timers"
    ''' <summary>
    ''' Declared WithEvents but not created here; its Handles-bound handlers attach only once an
    ''' instance is assigned, and it raises nothing while Nothing.
    ''' </summary>
    Private WithEvents mUpdateByteCountTimer As System.Windows.Forms.Timer
    Private mSessionStartDateTime As System.DateTime
    Private mTerminatingCurrentSession As Boolean
    Private mDisconnectUserSessionFinished As Boolean
    Private mStartedDisconnectUserSessionFinish As Boolean
    Public mUserDisconnected As Boolean

    Private mTrapEnterKey As Boolean

#End Region


#Region " Password class used to confirm the user's password when they attempt to access certain screens "

    Private mPasswordPromptFormForMenuOptsThatRequireAPassword As Password

#End Region

#Region " Vars for updating progress bar "

    Private mProgressBytesSoFar As Integer

#End Region


    Private mConnectionInfo As ConnectionInformation
    Private mOneMinuteTimer As Integer
    Private mFiveMinuteTimer As Integer
    Private WithEvents mSessionTimer As New System.Windows.Forms.Timer()
    ''' <summary>
    ''' Stays Date.MinValue until the first assignment, so any difference against Now taken before
    ''' then spans the whole calendar range.
    ''' </summary>
    Private mTimeOfLastSessionTimerTimerTick As Date
    Private mDateTimeComputerStartedSleeping As Date
    Private mDateTimeComputerWokeFromSleep As Date

#Region " Session / Screen Time Out Code "

    ''' <summary>
    ''' 43200 seconds is 12 hours (12 × 3600).
    ''' </summary>
    Private Const DEF_SECONDS_INACTIVE_TILL_LOCK_SESSION As Integer = 43200
    ''' <summary>
    ''' 43320 is 120 seconds more than the lock default (43320 − 43200 = 120), so with both defaults
    ''' the lock threshold is reached two minutes before this one.
    ''' </summary>
    Private Const DEF_SECONDS_INACTIVE_TILL_LOGOFF As Integer = 43320

#End Region

    Private mFrmSessionTimeOut As SessionTimeOut
    Private mFrmPW As Password
    Private mSessionLocked As Boolean      ' used to determine whether to unlock the screen when the user clicks the "Lock Session" button twice
    Private mShowCloseScreensMsg As Boolean
    Private mSessionTimedOut As Boolean

    Private mColFilesToBePrinted As FilesToBePrinted
    Private mColRequestedFiles As RequestedFilesFromServer
    Public mVersionInterfaces As VersionInterfaces

    Private mCrntClientForServerProcessCounter As Integer

    Private mTotalSecondsToLoadMenuOpts As Single
    Private mOutLookPagesLoaded As Boolean

    Private Email As FenvoZa.Messaging.Email

#Region "Send Email"

    ''' <summary>
    ''' No object is created here; SyncLock throws on a Nothing reference, so an instance must be
    ''' assigned before any block locks on it.
    ''' </summary>
    Private _mailSyncLocker As Object

#End Region

#Region "Key Down Constants"
    ''' <summary>
    ''' 0x100 (256) is the Windows WM_KEYDOWN message identifier; with no As clause, the type comes
    ''' from the Integer literal.
    ''' </summary>
    Private Const WM_KEYDOWN = &H100
#End Region

    Private mStartedFromClient As Boolean

    Private mSettingUpMdiForm As Boolean
    Private UserSettingsClassInst As UserSettingsSavedInDatabaseOnServer
    Public UserSettingsSavedInDb As UserSettingsSavedInDatabaseOnServer.Settings

    Private mCrntMenuNode As TreeNode
    Private mCrntNode As TreeNode
    Private mLastMenuOptRequested As String
    Private mRunFromCommandLine As Boolean
    Public mMenuOptDescription As String
    Private mFoundMenuOpt As Boolean
    Private mMdiLastPoint As Point

    Private mNonMeMaxBounds As Rectangle
    Private mNonMeMaxWindowState As FormWindowState

    ''' <summary>
    ''' ASCII 28, the file separator control character, which separates fields; for example the text
    ''' a, FIELD_SEP, b yields two fields, a and b, when split on this character.
    ''' </summary>
    Public Const FIELD_SEP As Char = ChrW(28)
    ''' <summary>
    ''' ASCII 30, the record separator. Combined with FIELD_SEP, the text a FS b RS c FS d splits on
    ''' ROW_SEP into two rows and then on FIELD_SEP into two fields each.
    ''' </summary>
    Public Const ROW_SEP As Char = ChrW(30)

    ''' <summary>
    ''' Read-only properties rather than Const, so callers read 0, 1 and 2 at run time instead of
    ''' compiling the values into their own code.
    ''' </summary>
    Public ReadOnly Property MENU_TAB_INDEX() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property FAVORITES_TAB_INDEX() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property FILES_TAB_INDEX() As Integer
        Get
            Return 2
        End Get
    End Property

#Region "C1Command1"
    Friend WithEvents C1Command1 As New C1.Win.C1Command.C1Command()
#End Region

#Region " Screen Time Out Variables "

    Private mUserTimeOut As Boolean

#End Region

    Private mnuOptDesc As String

    ''' <summary>
    ''' Dim at class level is Private, as are the other Dim fields and the SC_CLOSE constant below.
    ''' </summary>
    Dim ctxOutBar As ctxOutLookBar

    Private mtpFavorites As TabPage

    Private mProgramaticDocing As Boolean

    ''' <summary>
    ''' RECT is a value type, so until assigned all four edges are zero.
    ''' </summary>
    Private mScreenResEmulated As RECT

    Private mdiMinimumSize As Size
    Private oMdiHelper As mdiHelper

    Private timerCount As Integer


    Private checkingSpelling As Boolean

    Private HelpTextDirty As Boolean

    ''' <summary>
    ''' 0xF060 is the Windows SC_CLOSE system-command value, the one carried in WM_SYSCOMMAND for a
    ''' window close request.
    ''' </summary>
    Const SC_CLOSE As Integer = &HF060

    Dim searchingTree As Boolean

    Dim mouseLastArgs As MouseEventArgs

    Private ReportInboxNodeCnt As Integer
    Dim nodeText As String


    ''' <summary>
    ''' Fixed status text; any comparison against it is an exact string match.
    ''' </summary>
    Private Const DRADEREX_NOT_CONNECTED As String = "Not Connected"
    Private mStartTime As DateTime
    Private mWaitingForSignOn As Boolean
    Private mReceivedSignonCmd As Boolean
    Private mReceivedStartDeliveryCmd As Boolean
    Private bMaxConnectAttempts As Boolean
    Public mApplicationIsClosingDown As Boolean

    Public oConn As Connection
    Public oAcntDb As DataPervasive
    Public oPgmsDb As DataPervasive
    Private ctxMenuCopy As Boolean
    Private copyMode As Boolean
    Private node As TreeNode
    Private copyNode As TreeNode
    Private mNodeSelected As TreeNode
    Private nodeExists As Boolean
    Private dragDropOperation As Boolean
    Private mInvalidMenuOption As Boolean
    Private mLastStartY As Integer
    Private mLastStartX As Integer

    Private mdiFormStartSize As Size

#Region " Declarations for Menu Channel "

#End Region

#Region "DeliveryChannel "

    ''' <summary>
    ''' Post or Send on a SynchronizationContext runs a delegate on the thread that owns that
    ''' context; it stays Nothing until a context is stored.
    ''' </summary>
    Private WinFormSyncContext As System.Threading.SynchronizationContext

#End Region

    ''' <summary>
    ''' These Friend WithEvents menu, toolbar and command fields hold no instances here; each
    ''' handler bound with Handles attaches only when its control is assigned.
    ''' </summary>
    Friend WithEvents C1CommandControl1 As C1.Win.C1Command.C1CommandControl
    Friend WithEvents MenuStrip1 As draderexMenuStrip
    Friend WithEvents tsmiFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiFilePrintScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiConnections As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiConnectionsManage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiConnectionsReConnect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiConnectionsDisconnect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiViewToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiViewStatusbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiViewMenus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiViewFullScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiViewSnap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiViewGoToCommandLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiViewJumpToNextScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOptionsEnvironmentScheme As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOptionsMaintainUserDefinedToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOptionsLockSession As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOptionsRefreshLookupTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOptionsResetTypeAhead As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiHelpUsingZalsaVioHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAltK As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAltJ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripPanel1 As System.Windows.Forms.ToolStripPanel
    Friend WithEvents tsMain As amsToolStrip
    Friend WithEvents tsbOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrint As System.Windows.Forms.ToolStripButton

#Region "TabView"

#End Region

    Private mUserSignedIn As Boolean

    Private mCrntClientForServerProcess As DalraNex.ClientForServerProcess




    Private mScreenMode As amsScreenMode

    Private mRunScreensFullScreen As Boolean
    Private mScreenResWidth As Integer
    Private mScreenResHeight As Integer

#Region "treeview search"
    ''' <summary>
    ''' A dynamic array that is Nothing until assigned; reading Length or indexing it first throws
    ''' NullReferenceException.
    ''' </summary>
    Private mStrTreeSeachArgs() As String
    Private mbTreeViewNodeFound As Boolean
    ''' <summary>
    ''' Starts at 0 and is an Integer, so it holds at most Integer.MaxValue.
    ''' </summary>
    Private mNumTreeViewNodesFound As Integer
#End Region

    Private MovingDocToTab As Boolean


    Private mSystemFirstCheckForUnsent As Boolean

    Private bDraderexNotifiedOfGdiWarning As Boolean
    Private bDraderexNotifiedOfGdiLimit As Boolean

    Private SessionLockState As SessionLockStates

    ''' <summary>
    ''' The A alias calls the ANSI LoadLibraryA, so VB marshals the path as an ANSI string; it
    ''' returns the module handle, or IntPtr.Zero when the library cannot be loaded.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr
End Class

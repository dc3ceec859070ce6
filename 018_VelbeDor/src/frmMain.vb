Option Explicit On

Imports Draderex.Utils
Imports System.IO
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports System.ComponentModel


Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Every WithEvents control field is Nothing until InitializeComponent assigns it, so no
    ''' control may be touched before that call.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds the components the designer creates with a container, so that Dispose can release them
    ''' together.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Not declared WithEvents, so no Handles clause can bind to this tooltip's events.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Assigning a WithEvents field detaches the Handles-bound handlers from the old control and
    ''' attaches them to the new one.
    ''' </summary>
    Public WithEvents lblMaxChar As System.Windows.Forms.Label
    Public WithEvents fraMaxChar As System.Windows.Forms.GroupBox
    Public WithEvents lblArrowText As System.Windows.Forms.Label
    Public WithEvents fraArrowKeys As System.Windows.Forms.GroupBox
    Public WithEvents lblSelectText As System.Windows.Forms.Label
    Public WithEvents fraSelect As System.Windows.Forms.GroupBox
    Public WithEvents lblInsertModeText As System.Windows.Forms.Label
    Public WithEvents fraInsert As System.Windows.Forms.GroupBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cboScheme As System.Windows.Forms.ComboBox
    Public WithEvents cmdDelete As System.Windows.Forms.Button
    Public WithEvents SSTab1 As System.Windows.Forms.TabControl
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents SSTab1_TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents SSTab1_TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents chkSelectText As System.Windows.Forms.CheckBox
    Public WithEvents chkArrowTab As System.Windows.Forms.CheckBox
    Public WithEvents chkMaxCharTab As System.Windows.Forms.CheckBox
    Friend WithEvents SSTab1_TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancelMain As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkShowToolBar As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowCommandBar As System.Windows.Forms.CheckBox
#End Region


#Region " Member Variables "

    ''' <summary>
    ''' Boolean fields start as False, so the form begins treating no scheme as the DRADEREX one
    ''' until this is set.
    ''' </summary>
    Private mUsingDRADEREXScheme As Boolean                      'indicates if we are using the DRADEREX color scheme
    Private mLastSchemeChanged As String                    'stores the last scheme changed from the color scheme dropdown
    Private mCrntSchemeFile As String                       'full pathname to the current scheme file
    ''' <summary>
    ''' Nothing until a scheme is assigned, so code that reads it before then must check for
    ''' Nothing.
    ''' </summary>
    Private mCrntScheme As cEnvironment                     'the current scheme we are working with
    ''' <summary>
    ''' Field initializers run after MyBase.New and before InitializeComponent, so the scheme list
    ''' exists before any designer-created control raises an event.
    ''' </summary>
    Private mESFiles As Environments = New Environments     'list of Environment Schemes
    Private oUtils As cUtils = New cUtils
    Private mAddSchemeToList As Boolean                     'indicate if we need to add this scheme to the scheme list
    ''' <summary>
    ''' Shared, so the flag is one value for every open instance of this form; setting it in one
    ''' window also suppresses the guarded handler in any other.
    ''' </summary>
    Private Shared mMakingDefaultScheme As Boolean          'used to stop the even trigerred when default is created
    ''' <summary>
    ''' Shared like the flag above, so it is not reset when a new instance of the form is created.
    ''' </summary>
    Private Shared mPuttingEnvironment As Boolean           'used to stop an event trigerred in Put_enviroment from firing
    Private mSchemeHasChanged As Boolean                    'used to indicated if the scheme has changed
    Private custColors() As Integer                         'sets up the custom colors
    Private Const FormCaption As String = "VelbeDor - Color Scheme: "
    ''' <summary>
    ''' VB bounds are inclusive, so this holds six entries, indexes 0 to 5.
    ''' </summary>
    Private FormSize(5) As FormSizes                      'store the form sizes for DRADEREX form colors
    Private oDS As DataSet
#End Region

    ''' <summary>
    ''' Starts as Nothing like the scheme above and must be assigned before use.
    ''' </summary>
    Private mEnvParent As cEnvironment
    Private mSchemeDirty As Boolean 'tracks if a scheme has been deleted. causes it to reload on cancel.
    Private mCurrentSchemeName As String = ""
    Private mSchemeLoaded As Boolean
    Private mDefaultChanged As Boolean
    Private mUpdateShowUnderLineLetters As Boolean

    ''' <summary>
    ''' Disposing is True only on an explicit Dispose call; on the finalizer path it is False and
    ''' the owned objects below are left for the garbage collector.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        MyBase.Dispose(Disposing)

        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If

            If Not Me.DS Is Nothing Then
                oDS.Dispose()
                oDS = Nothing
            End If

            ' cUtils is released only by dropping the reference here; nothing calls Dispose on it.
            If Not Me.oUtils Is Nothing Then
                Me.oUtils = Nothing
            End If
        End If
    End Sub

End Class

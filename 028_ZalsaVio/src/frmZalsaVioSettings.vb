' Declares a settings form's controls and the fields that hold its scheme state, and handles its
' construction and teardown. The controls include a TabControl with several pages, a scheme combo
' box with a delete button, numeric spinners, check boxes, a color dialog and several sets of OK,
' Cancel and Apply buttons. The constructor runs InitializeComponent, and until it does, every
' control field is Nothing. Dispose releases the component container, the DataSet in oDS and the
' reference in oUtils, but only when it is called with Disposing set to True.
Imports Draderex.Utils
Imports TelvaRen.FontUtils
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports TelvaRen
Imports TelvaRen.WinFormUtils
Imports SoltaVel
Imports Ams.DalreLix
Imports ChartFX.WinForms
Imports System.Security.Permissions
Imports TelvaRen.ControlUtils

Partial Friend Class frmZalsaVioSettings
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		' The base Form is built first so that InitializeComponent can add controls to it; field
		' initializers such as mESFiles and oUtils run between these two steps.
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' The base Form is disposed before the members below. Those members are released only on
		' an explicit Dispose, where Disposing is True; on the finalizer path, where it is False,
		' only the base cleanup runs.
		MyBase.Dispose(Disposing)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
            ' oDS is disposed and then cleared, so a second Dispose call finds it Nothing and
            ' skips it.
            If Not oDS Is Nothing Then
                oDS.Dispose()
                oDS = Nothing
            End If
            ' oUtils is not disposed here; the form only drops its reference.
            If Not oUtils Is Nothing Then
                oUtils = Nothing
            End If
		End If
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	''' <summary>
	''' Unlike the other controls, ToolTip1 is declared without WithEvents, so no Handles clause can
	''' bind to its events.
	''' </summary>
	Public ToolTip1 As System.Windows.Forms.ToolTip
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
    Public WithEvents ssTab1_TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents ssTab1_TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents chkSelectText As System.Windows.Forms.CheckBox
    Public WithEvents chkArrowTab As System.Windows.Forms.CheckBox
    Public WithEvents ssTab1_TabPage3 As System.Windows.Forms.TabPage
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdCancelMain As System.Windows.Forms.Button
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Public WithEvents chkShowToolBar As System.Windows.Forms.CheckBox
	Public WithEvents chkShowCommandBar As System.Windows.Forms.CheckBox
    Public WithEvents cmdApply As System.Windows.Forms.Button
    Public WithEvents chkShowDate As System.Windows.Forms.CheckBox
    Public WithEvents chkShowTime As System.Windows.Forms.CheckBox
    Public WithEvents cmdFieldApply As System.Windows.Forms.Button
    Public WithEvents cmdFieldOK As System.Windows.Forms.Button
    Public WithEvents cmdFieldCancel As System.Windows.Forms.Button
    Public WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Public WithEvents cmdColorApply As System.Windows.Forms.Button
    Public WithEvents chkShowMenus As System.Windows.Forms.CheckBox
    Public WithEvents chkShowHelp As System.Windows.Forms.CheckBox
    Public WithEvents cmdOKColor As System.Windows.Forms.Button
    Public WithEvents ssTab1_Retention As System.Windows.Forms.TabPage
    Public WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Public WithEvents cmdRetentionCancel As System.Windows.Forms.Button
    Public WithEvents cmdRetentionOK As System.Windows.Forms.Button
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents updnInbox As System.Windows.Forms.NumericUpDown
    Public WithEvents updnDeleted As System.Windows.Forms.NumericUpDown
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents chkShowUnderlineLetters As System.Windows.Forms.CheckBox
    Public WithEvents chkDisableDocumentCache As System.Windows.Forms.CheckBox
    Public WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Public WithEvents nudRecentItems As System.Windows.Forms.NumericUpDown
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents nudDeliveries As System.Windows.Forms.NumericUpDown
    Public WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents nudHistory As System.Windows.Forms.NumericUpDown
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents chkUseSelectWizard As System.Windows.Forms.CheckBox
    Public WithEvents ssTab1_Sizes As System.Windows.Forms.TabPage
    Public WithEvents Label17 As System.Windows.Forms.Label
    Public WithEvents updnSizeOfMenuToolbarStatusBar As System.Windows.Forms.NumericUpDown
    Public WithEvents cmdSizeCancel As System.Windows.Forms.Button
    Public WithEvents cmdSizeOk As System.Windows.Forms.Button
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents updnSizeOfStandardAutoSizeGridFont As System.Windows.Forms.NumericUpDown
    Public WithEvents ckUnlockGridAutoSize As System.Windows.Forms.CheckBox
    Public WithEvents Label19 As System.Windows.Forms.Label
    Public WithEvents Label20 As System.Windows.Forms.Label
    Public WithEvents updnTextSizeInFavoritesList As System.Windows.Forms.NumericUpDown
    Public WithEvents updnTextSizeInMenuTree As System.Windows.Forms.NumericUpDown
    Public WithEvents Label21 As System.Windows.Forms.Label
    Public WithEvents chkShowKeyboardIcon As System.Windows.Forms.CheckBox
    Public WithEvents chkShowKeyboardOnFieldTouch As System.Windows.Forms.CheckBox
    Public WithEvents chkStartInAutoFullscreenMode As System.Windows.Forms.CheckBox
#End Region

#Region "CLasses, Types, and enums"
    ''' <summary>
    ''' A Const is implicitly Shared, so other code can read this prefix without creating an
    ''' instance of the form.
    ''' </summary>
    Public Const AMSKey As String = "AMS"
    ' The prefix of the built-in schemes (DraderexDefault); user scheme names may not begin with it.
    Public Const DRADEREXKey As String = "DRADEREX"
    Dim mUsingAMSScheme As Boolean
    Dim mLastSchemeChanged As String
    Dim mCrntSchemeFile As String
    Dim mCrntScheme As cEnvironment
    ''' <summary>
    ''' Both mESFiles and oUtils are created fresh for each form instance, so two open settings
    ''' forms do not share them.
    ''' </summary>
    Dim mESFiles As New Environments
    Dim oUtils As New cUtils
    Dim mAddSchemeToList As Boolean
    ''' <summary>
    ''' These two flags are Shared, so a single value is seen by every instance of this form, unlike
    ''' the per-instance fields around them. Both start False.
    ''' </summary>
    Private Shared mMakingDefaultScheme As Boolean
    Private Shared mPuttingEnvironment As Boolean
    Dim mSchemeHasChanged As Boolean
    Dim mScreenHasBeenInitialized As Boolean

    ''' <summary>
    ''' The array is declared without a size, so it stays Nothing until an array is assigned to it.
    ''' </summary>
    Dim custColors() As Integer
    ''' <summary>
    ''' VB array bounds are inclusive, so FormSize(5) holds six FormSizes entries, at indexes 0
    ''' through 5.
    ''' </summary>
    Dim FormSize(5) As FormSizes
    Dim oDS As DataSet
    Private mEnvParent As cEnvironment
    Private mSchemeDirty As Boolean

#End Region

#Region "Properties"

    Private mLeftPaneTabControlCurrentVisible As Boolean
    Private mLeftPaneTabControlCurrentSelectedIndex As Integer


    ''' <summary>
    ''' This field starts as an empty string rather than Nothing, unlike the other String fields
    ''' above (mLastSchemeChanged and mCrntSchemeFile), which stay Nothing until assigned.
    ''' </summary>
    Private mCurrentSchemeName As String = ""
    Private mSchemeLoaded As Boolean
    Private mDefaultChanged As Boolean
    Private mUpdateShowUnderLineLetters As Boolean

    ''' <summary>
    ''' All four font index fields start at 0 until code sets them.
    ''' </summary>
    Private mCurrentMenuFontIndex As Integer
    Private mCurrentGridFontIndex As Integer
    Private mCurrentMenuTreeFontIndex As Integer
    Private mCurrentFavoritesFontIndex As Integer
#End Region


End Class

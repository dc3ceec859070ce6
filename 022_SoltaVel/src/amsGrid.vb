Imports System.Threading
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Report
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing.Printing

<System.Drawing.ToolboxBitmap(GetType(amsGrid), "AmsGrid.bmp")>
Partial Public Class amsGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid
    Implements iAmsBufferControl


#Region " Private Variables "

    ''' <summary>
    ''' Fields declared with Dim at class level are Private, so only this class and its other
    ''' partial files can reach them.
    ''' </summary>
    Dim mErrorString As String
    Dim mToolTip As System.Windows.Forms.ToolTip

    Dim mRowValidated As Integer
    Dim mUserAction As iAmsBufferControl.UserAction
    Dim mDeferedGridAction As DeferedGridActionType

    Dim mTotalRows As Int32 'Total number of rows buffer represents, for faking as lazy Loading.

    Dim mEditMode As amsGridEditMode

    Dim mAllowNonPrintableChars As Boolean
    Dim mShowNavigationBar As Boolean
    Dim mRowControl As String
    ''' <summary>
    ''' Both arrays are Nothing until they are sized, so any read before the first load must
    ''' check for Nothing.
    ''' </summary>
    Dim mRowLoaded() As Byte
    Dim mServersCheckState() As Boolean 'Contains the check state as reported by the Asset Server.  mServersCheckState(1) contains the check state of the CrntRowLoaded in the mRowsLoaded array.
    '                                    This reflects that state of the check box at the last successful data update from the Asset Server.  The Grids check box may be in a different state.


    Dim mNoOpMassCheckStateChange As Boolean
    Dim mDeferedRequestedCheckState As Boolean
    Dim mSuppressRowLines As Boolean
    Dim mSuppressColLines As Boolean
    Dim mSuppressBorderLines As Boolean
    Dim mFocusRectDefined As FocusRectEnum
    Dim mFreezeCols As Integer
    Dim mFreezeRows As Integer
    Dim mSystemFreezeCols As Integer
    Dim mSystemFreezeRows As Integer

    Dim mGridAlignment As GridAlignmentHoriz
    Dim mGridAlignmentVert As GridAlignmentVert
    Dim mShowContextMenu As Boolean
    Dim mSendOnSingleClick As Boolean
    Public mNotifyOfRowChange As Boolean

    Dim mSendOnDoubleClick As Boolean
    Dim mSortingGrid As Boolean
    Dim mLastRowRequested As Integer
    Dim mRowNumbers As Boolean
    Dim mPrimarySortCol As Integer
    Dim mLoadingData As Boolean
    Dim mSortOrderStr As String
    Dim mSortOrder As SortFlags
    Dim mGridNumber As Short
    Dim mAutoEnterField As Boolean
    Dim mControlState As iAmsBufferControl.buffCtlState
    Dim mDataSource As String
    Dim mEnhancement As String

    Dim mFieldChanged As Boolean
    Dim mFieldPosition As Integer
    Dim mHasError As Boolean
    Dim mInBuffer As Boolean
    Dim mKeyableScreens As String
    Dim mLength As Integer
    Dim mReadOnly As Boolean
    Dim mTextBuffer As String
    Dim mRow As Integer
    Dim mColumn As Integer
    Dim mName As String
    Dim mNumber As Integer
    Dim mOriginalDimensions As System.Drawing.Rectangle
    Dim mFieldType As Main.amsFieldTypes
    Dim mMaxLength As Integer
    Dim mOriginalEnhancement As String
    Dim mOriginalReadOnlyState As Boolean

    Private mCheckChanged As CheckBoxChanged

    ''' <summary>
    ''' The Implements clause ties this event to the interface member, so renaming either one
    ''' means changing both.
    ''' </summary>
    Public Event ProcessControl As iAmsBufferControl.ProcessControlEventHandler Implements iAmsBufferControl.ProcessControl

    ''' <summary>
    ''' This stays Nothing until a list is created, so code that reads it before then must check
    ''' for Nothing.
    ''' </summary>
    Private FontList As List(Of Draderex.Utils.Common.GridFontInfo)


    Public CrntFontInfo As Draderex.Utils.Common.GridFontInfo
    Private mMinColWidth As Integer
    Private StdFont As Font

    Dim mAppsPath As Draderex.Utils.AMSApplicationDirectory
    Public mPriorDefineGridString As String
    Private mAutoSizePending As Boolean


    Public mTraceEnabled As Boolean
    Public mAmsAllowAddNewRows As Boolean
    Public mActiveCellEditor As AmsGridColumn.iGridCellEditor
    Public mDoingRoundTrip As Boolean
    Public RowsFrozenSave As Integer
    Private mFixedRowLines As Integer

    ''' <summary>
    ''' Being Const, this value cannot be changed at run time, and only this class can see it.
    ''' </summary>
    Private Const mMaxFixedRowLines As Integer = 3

    Private mFreezingColumns As Boolean

    Private mDisposing As Boolean

#End Region


#Region " Defined Cell Styles "

    Dim mHyperlinkCellstyleVisited As CellStyle
    Dim mHyperlinkCellstyleUnvisited As CellStyle
    Dim mNegativeNumberStyle As CellStyle
    Dim mEmptyCellStyle As CellStyle
    Public mErrorFieldStyle As CellStyle
    Public mRowHighlightStyle As CellStyle
#End Region


#Region " Constants and Enums "

    ''' <summary>
    ''' Shared, so one value serves every grid in the process, and setting it from one grid
    ''' changes it for all the others.
    ''' </summary>
    Public Shared LayoutFlag As C1.Win.C1FlexGrid.PrintGridFlags

    ''' <summary>
    ''' Public constants are compiled into every assembly that references them. Changing this
    ''' value or the pads below has no effect on those assemblies until they are rebuilt.
    ''' </summary>
    Public Const AddFlagString As String = "*AddRow*"
    Dim mDefaultRowHeight As Integer
    Public Const ColWidthPadInPix As Integer = 10
    Public Const SortGlifPad As Integer = 20

#End Region


#Region " Public Declarations "

    Public mOverrideRowHeightFactor As Single
    Public mFormFileNameForSavingLayout As String
    Public mScreenNameForSavingLayout As String
    Public mMapPlusKeyToTabKey As Boolean
    Public mAllowLongTextToBeTruncated As Boolean
    Public mAutoAdjustGrid As Boolean
    Public mAutoAdjustOption As AutoAjustOptionEnum
    Private mCurrentGridSettingsDesc As String
    Private mGridSettingsFound As Boolean
    Private mFirstDataSinceGridCleared As Boolean
    Private mGridValidated As Boolean
    Private mGridLayoutChanged As Boolean

#End Region

#Region " Hyperlink Code "

    Public mHasHyperlink As Boolean
    Private HyperlinkCursorIsOver As Hyperlink


#End Region

#Region " Class Level Events "

    ''' <summary>
    ''' An event with no access modifier is Public, so code outside this class can handle it.
    ''' The same applies to GetRows.
    ''' </summary>
    Event OpenTextViewer As OpenTextViewerEventHandler
    Public mRowNumberOfUserFocus As Integer
    Public mRowNeedingServersApproval As Integer
    Public mLocalEditsFailed As Boolean

#End Region


#Region " Class Level Controls "

    Friend WithEvents oCommon As Draderex.Utils.Common


#End Region


#Region " Private State Variables "

    Friend mCheckingUnCheckingViaRightClickMenu As Boolean


    Private mRestoringRow As Boolean


    Private mRemovingAbandonAddRow As Boolean
    Private mCurrentRangeEventArgs As RangeEventArgs
    Private mSingleClickWasHandledInOnCellChecked As Boolean

    Private mMouseDown As Boolean
    Private mMouseDownEndedInMouseClick As Boolean
    Private mMouseDownHitTest As C1.Win.C1FlexGrid.HitTestInfo

    ''' <summary>
    ''' Designer-style fields. They stay Nothing until something assigns them.
    ''' </summary>
    Friend WithEvents ImageList1 As ImageList
    Private components As System.ComponentModel.IContainer

#End Region

#Region " Class Level Declarations "

    Private mExportInfo As ExportInfo

    Public pf As Progress

    Private il As ImageList

    Public gotoRow As Integer
    Public gotoPosition As String
    Public gotoMakeActiveRow As Boolean
    Public gotoVisible As Boolean
    Event GetRows As GetRowsEventHandler

    Dim ctxMenuGrid As ContextMenuStrip

    Private mFontLargest As Single  ' Font Size Grid can have
    Private mFontSmallest As Single  'Font Size Grid can have

    Public mGridRowSelectionOption As GridRowSelectionOptions
    Public mMutiSelectMode As MutiSelectModes

    Private CurrentSelectingState As SelectingState

    Private RowNumOfPriorSelection As Integer  'Grid Row Number (actual) of previously selected row in Select Mode

    Public mRowSelCtlColNum As Integer
    Public mRowsSelected As Integer
    Public mServerHasEnabledGrid As Boolean

    Public mLocalRowToServerRowAdj As Integer
    Public mServerRowToLocalRowAdj As Integer

    'Default startingRowsRetreived for a given Grid Action.
    Public Const DefaultNumberOfRowsToGetPerRequest As Integer = 50
    Public mNumberOfRowsToGetPerRequest As Integer

    Public mAllowsDataChanges As Boolean

    Private mblnProgrammaticChange As Boolean

    Dim VisableColumnInfo As List(Of ColumnSizeInfo)

    Dim mCrntUpdater As UpdaterListEnum

#End Region


#Region " Public Properties "

    ''' <summary>
    ''' Browsable(False) hides these properties from the designer's property grid. The Hidden
    ''' serialization setting keeps the designer from writing their values into form code, so
    ''' they hold run-time state only.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property RowLoaded As Byte()

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property amsMaxSelectionRows As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property OpenColumnBackColor As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property OpenColumnForeColor As Color

    ''' <summary>
    ''' Color is a structure, so each of these color properties holds Color.Empty until it is
    ''' assigned.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property AlternateBackColor As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property amsNegativeValueColor As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property BackColorDefined As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property EmptyAreaBackColor As Color

    ''' <summary>
    ''' These enum properties start at each enum's zero value until they are assigned.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectionModeDefined As SelectionModeEnum

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property HighlightDefined As HighLightEnum

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property AutoeSized As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ColsFittedToGrid As Boolean

    ''' <summary>
    ''' The caller gets the same array this grid holds, so writes through it change the grid's
    ''' copy. The property stays Nothing until it is assigned.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property RowsLoaded As Integer()

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CopyingGridToClipBoard As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ExportTheGrid As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property FillAndPrintGrid As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectingAllRows As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CancelPutRows As Boolean

    ''' <summary>
    ''' StartRow and EndRow are plain auto-properties: nothing here checks their range or keeps
    ''' StartRow at or below EndRow.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property StartRow As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property EndRow As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property GridIsEnabled As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property GridIsDirty As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CheckChanged As CheckBoxChanged

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property RowIsDirty As Boolean

#End Region


End Class

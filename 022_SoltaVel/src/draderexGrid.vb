' Holds the runtime and designer-facing state of a grid control built on C1FlexGrid, so that
' buffer-processing code can treat it like its other buffer controls through the
' iDraderexBufferControl and iDraderexControl members. Most members are a private field behind a
' property that only stores and returns it, so setting a value here changes nothing on screen
' until other code reads it. A few setters do more: ToolTip pushes the tooltip into each column's
' date control, and SortOrderStr turns a one-letter code into a SortFlags value in the field that
' draderexSortOrder also exposes. The attributes decide what the designer shows and writes into
' form code: Hidden auto-properties stay out of form code, while the original-dimension,
' enhancement and read-only properties are serialized so design-time values survive a reload.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils

<System.Drawing.ToolboxBitmap(GetType(draderexGrid), "AmsGrid.bmp")>
Partial Public Class draderexGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid
    Implements iDraderexBufferControl

    ''' <summary>
    ''' Backing store for garreFenString, the error text this control exposes through the
    ''' buffer-control interface.
    ''' </summary>
    Private mErrorString As String
    ''' <summary>
    ''' Set only through the ToolTip property, whose setter also copies it into every column's date
    ''' control that exists at that moment; a date control attached to a column afterwards does not
    ''' receive it from that setter.
    ''' </summary>
    Private mToolTip As System.Windows.Forms.ToolTip
    Private mGridValidated As Boolean
    ''' <summary>
    ''' Exposed through the read-only RowValidated property, so only code inside the class can
    ''' change it.
    ''' </summary>
    Private mRowValidated As Integer
    Private mUserAction As iDraderexBufferControl.UserAction
    Private mTotalRows As Integer
    ''' <summary>
    ''' Backing store for DraderexEditMode; the setter stores it without touching the base grid's
    ''' own editing settings.
    ''' </summary>
    Private mEditMode As draderexGridEditMode
    Private mAllowNonPrintableChars As Boolean
    Private mShowNavigationBar As Boolean
    Private mRowControl As String
    Private mSuppressRowLines As Boolean
    Private mSuppressColLines As Boolean
    Private mSuppressBorderLines As Boolean
    Private mFocusRectDefined As FocusRectEnum
    ''' <summary>
    ''' The four freeze fields are only stored by their setters; none of those setters sets the
    ''' frozen row or column counts on the base grid itself.
    ''' </summary>
    Private mFreezeCols As Integer
    Private mFreezeRows As Integer
    Private mSystemFreezeCols As Integer
    Private mSystemFreezeRows As Integer
    ''' <summary>
    ''' Backing store for draderexOneClick, not for a property of its own name, so search for the
    ''' property name when tracing single-click behaviour.
    ''' </summary>
    Private mSendOnSingleClick As Boolean
    ''' <summary>
    ''' Backing store for draderexDoubleClick.
    ''' </summary>
    Private mSendOnDoubleClick As Boolean
    Private mSortingGrid As Boolean
    Private mLastRowRequested As Integer
    Private mRowNumbers As Boolean
    Private mPrimarySortCol As Integer
    Private mLoadingData As Boolean
    ''' <summary>
    ''' Holds the raw letter code last given to SortOrderStr, which may differ from mSortOrder,
    ''' because only that setter keeps the two in step and the draderexSortOrder setter changes
    ''' mSortOrder alone.
    ''' </summary>
    Private mSortOrderStr As String
    ''' <summary>
    ''' Written by both SortOrderStr (for the codes it knows) and draderexSortOrder, so the most
    ''' recent of those two calls decides its value.
    ''' </summary>
    Private mSortOrder As SortFlags
    Private mGridNumber As Short
    Private mAutoEnterField As Boolean
    Private mControlState As iDraderexBufferControl.buffCtlState
    Private mDataSource As String
    Private mEnhancement As String
    Private mFieldChanged As Boolean
    Private mFieldPosition As Integer
    Private mHasError As Boolean
    Private mInBuffer As Boolean
    Private mKeyableScreens As String
    Private mLength As Integer
    Private mReadOnly As Boolean
    Private mTextBuffer As String
    Private mRow As Integer
    Private mColumn As Integer
    Private mName As String
    Private mNumber As Integer
    ''' <summary>
    ''' Backing store for draderexOriginalDimensions, the rectangle serialized into form code rather
    ''' than the control's live bounds.
    ''' </summary>
    Private mOriginalDimensions As System.Drawing.Rectangle
    Private mFieldType As Main.draderexFieldTypes
    Private mMaxLength As Integer
    Private mOriginalEnhancement As String
    Private mOriginalReadOnlyState As Boolean

    Private mNoOpMassCheckStateChange As Boolean
    ''' <summary>
    ''' A public field rather than a property, so callers can read and write it directly, the
    ''' designer never lists it, and no setter logic runs when it changes.
    ''' </summary>
    Public mNotifyOfRowChange As Boolean
    ''' <summary>
    ''' Being a Const, it is fixed when the class is compiled and is the same for every grid
    ''' instance.
    ''' </summary>
    Private Const mMaxFixedRowLines As Integer = 3


    ''' <summary>
    ''' Shared, so one value serves every draderexGrid in the process: setting it through one grid
    ''' changes it for all the others.
    ''' </summary>
    Public Shared LayoutFlag As C1.Win.C1FlexGrid.PrintGridFlags

    ''' <summary>
    ''' Friend, so any code in the same assembly can set it, not only this class.
    ''' </summary>
    Friend mCheckingUnCheckingViaRightClickMenu As Boolean


    Private mRestoringRow As Boolean


    Private mRemovingAbandonAddRow As Boolean
    Private mCurrentRangeEventArgs As RangeEventArgs

    ''' <summary>
    ''' Each property below with Browsable(False) and DesignerSerializationVisibility.Hidden is
    ''' absent from the property window and never written into form code, so its value exists only
    ''' at run time and starts at the type's default on every load.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property RowLoaded As Byte()

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property amsMaxSelectionRows As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property OpenColumnBackColor As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property OpenColumnForeColor As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property AlternateBackColor As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property amsNegativeValueColor As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property BackColorDefined As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property EmptyAreaBackColor As Color

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectionModeDefined As SelectionModeEnum

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property HighlightDefined As HighLightEnum

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property AutoeSized As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ColsFittedToGrid As Boolean

    ''' <summary>
    ''' Differs from RowLoaded (a Byte array) by one letter; this one holds Integers, so check which
    ''' of the two a caller means.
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

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property StartRow As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property EndRow As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property GridIsEnabled As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property GridIsDirty As Boolean

    ''' <summary>
    ''' The attributes appear in the opposite order on some properties below; that order has no
    ''' effect, and every one of these is both hidden from the property window and kept out of form
    ''' code.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CheckChanged As CheckBoxChanged

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property RowIsDirty As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CellIsDirty As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CancelBackGroundLoading As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SettingCellRangeInError As Boolean

    ''' <summary>
    ''' Holds a reference to a grid row object, not a row index, so it is Nothing until some code
    ''' assigns it.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property UsersLastRow As C1.Win.C1FlexGrid.Row

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property UsersLastCol As C1.Win.C1FlexGrid.Column

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property DefiningGrid As Boolean

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property GridHasError As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CellRangeToProc As C1.Win.C1FlexGrid.CellRange

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CellRangeInError As C1.Win.C1FlexGrid.CellRange

    ''' <summary>
    ''' An untyped ArrayList with no initializer, so it is Nothing until a caller creates one, and
    ''' adding to it first fails with a null reference.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ErrorFieldNumbers As System.Collections.ArrayList

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property CancelRowChange As Boolean

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property RowNumberSentToServer As Integer

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property RowInError As Integer

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property draderexRowsThreshold As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property RowsNeededCnt As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property draderexFontLargest As Integer

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property draderexFontSmallest As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property draderexGridFontSize As draderexGridFontSizes

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property CancelAddNewRow As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property draderexResizeFontWithGrid As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SettingError As Boolean

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property CurrCellChanged As C1.Win.C1FlexGrid.RowColEventArgs

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property LastCellChanged As C1.Win.C1FlexGrid.RowColEventArgs

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property LastCellChangedNew As C1.Win.C1FlexGrid.RowColEventArgs

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property draderexNumRowsToCheck As Integer

    ''' <summary>
    ''' A delegate property left as Nothing until assigned, so any caller must check it before
    ''' invoking it.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property MapPlusKeyToTabKey As MapPlusKeyToTabDelegate

    ''' <summary>
    ''' Like MapPlusKeyToTabKey, this delegate is Nothing until set and must be checked before it is
    ''' invoked.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property IsKeyValid As IsKeyValidDelegate

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property draderexScrollbarSize As ScrollBarSize

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property draderexEditColStyle As C1.Win.C1FlexGrid.CellStyle

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property CrntFrozenCols As Integer

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property CrntFrozenRows As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property AlternateColors As Boolean

    ''' <summary>
    ''' Browsable(False) with Visible serialization means the error text cannot be edited in the
    ''' property window but is still written into form code.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal value As String)
            mErrorString = value
        End Set
    End Property

    ''' <summary>
    ''' This property has no designer attributes, so it shows in the property window with the
    ''' designer's default behaviour.
    ''' </summary>
    Public Property ToolTip() As System.Windows.Forms.ToolTip
        Get
            Return mToolTip
        End Get
        Set(ByVal value As System.Windows.Forms.ToolTip)
            ' Stored first, so the loop below hands each date control the new value; assigning
            ' Nothing clears the tooltip from each of them the same way.
            mToolTip = value
            Dim gridCol As DraderexGridColumn
            ' Walks every column, including fixed ones; only columns whose UserData is a
            ' DraderexGridColumn are touched.
            For Each col As C1.Win.C1FlexGrid.Column In Me.Cols
                ' TypeOf returns False when UserData is Nothing, so columns with no user data are
                ' skipped without error.
                If TypeOf col.UserData Is DraderexGridColumn Then
                    gridCol = CType(col.UserData, DraderexGridColumn)
                    ' A DraderexGridColumn without a date control is left alone, so only date
                    ' columns receive the tooltip.
                    If Not gridCol.draderexDateControl Is Nothing Then gridCol.draderexDateControl.ToolTip = mToolTip
                End If
            Next
        End Set
    End Property

    Public Property GridValidated() As Boolean
        Get
            Return mGridValidated
        End Get
        Set(ByVal value As Boolean)
            mGridValidated = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to callers; there is no setter, so assigning it from outside does not compile.
    ''' </summary>
    Public ReadOnly Property RowValidated() As Integer
        Get
            Return mRowValidated
        End Get
    End Property

    Public Property UserAction() As iDraderexBufferControl.UserAction
        Get
            Return mUserAction
        End Get
        Set(ByVal value As iDraderexBufferControl.UserAction)
            mUserAction = value
        End Set
    End Property

    Public Property DeferedGridAction() As DeferedGridActionType
        Get
            Return mDeferedGridAction
        End Get
        Set(ByVal value As DeferedGridActionType)
            mDeferedGridAction = value
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides it from the property window, but with no serialization attribute the
    ''' designer may still write its value into form code.
    ''' </summary>
    <Browsable(False)>
    Public Property TotalRows() As Integer
        Get
            Return mTotalRows
        End Get
        Set(ByVal value As Integer)
            mTotalRows = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property DraderexEditMode() As draderexGridEditMode
        Get
            Return mEditMode
        End Get
        Set(ByVal value As draderexGridEditMode)
            mEditMode = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue(False) tells the designer that False is the default, so only True is written
    ''' into form code; it does not initialize the field, which starts False anyway as a Boolean.
    ''' </summary>
    <Browsable(True), DefaultValue(False)>
    Public Property draderexAllowNonPrintableChars() As Boolean
        Get
            Return mAllowNonPrintableChars
        End Get
        Set(ByVal value As Boolean)
            mAllowNonPrintableChars = value
        End Set
    End Property

    Public Property draderexShowNavigationBar() As Boolean
        Get
            Return mShowNavigationBar
        End Get
        Set(ByVal value As Boolean)
            ' The assignment is wrapped so that any exception is reported through
            ' GarreFenDlg.ShowError instead of reaching the caller.
            Try
                mShowNavigationBar = value
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in DraderexGrid.draderexShowNaviagationBar", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides it from the property window, so the Description text is not shown
    ''' there.
    ''' </summary>
    <Description("Hidden column of Row Control Properties."), Browsable(False)>
    Public Property RowControl() As String
        Get
            Return mRowControl
        End Get
        Set(ByVal value As String)
            mRowControl = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored array itself, so callers share and can change its elements without
    ''' calling the setter.
    ''' </summary>
    <Browsable(False)>
    Public Property ServersCheckState() As Boolean()
        Get
            Return mServersCheckState
        End Get
        Set(ByVal value As Boolean())
            mServersCheckState = value
        End Set
    End Property

    Public Property SuppressRowLines() As Boolean
        Get
            Return mSuppressRowLines
        End Get
        Set(ByVal value As Boolean)
            mSuppressRowLines = value
        End Set
    End Property

    Public Property SuppressColLines() As Boolean
        Get
            Return mSuppressColLines
        End Get
        Set(ByVal value As Boolean)
            mSuppressColLines = value
        End Set
    End Property

    Public Property SuppressBorderLines() As Boolean
        Get
            Return mSuppressBorderLines
        End Get
        Set(ByVal value As Boolean)
            mSuppressBorderLines = value
        End Set
    End Property

    Public Property FocusRectDefined() As FocusRectEnum
        Get
            Return mFocusRectDefined
        End Get
        Set(ByVal value As FocusRectEnum)
            mFocusRectDefined = value
        End Set
    End Property

    ''' <summary>
    ''' The user-facing freeze count; draderexSystemFreezeCols is held in a separate field, so
    ''' setting one does not change the other.
    ''' </summary>
    <Description("How many columns to freeze in the Grid."), Browsable(True)>
    Public Property draderexFreezeCols() As Integer
        Get
            Return mFreezeCols
        End Get
        Set(ByVal value As Integer)
            mFreezeCols = value
        End Set
    End Property

    <Browsable(True), Description("How many rows to freeze in the Grid.")>
    Public Property draderexFreezeRows() As Integer
        Get
            Return mFreezeRows
        End Get
        Set(ByVal value As Integer)
            mFreezeRows = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in its own field; this setter does not compare it with draderexFreezeCols or apply
    ''' either value.
    ''' </summary>
    <Browsable(False), Description("How many cols to freeze in the Grid - programmer override, takes precedence over FreezeCols.")>
    Public Property draderexSystemFreezeCols() As Integer
        Get
            Return mSystemFreezeCols
        End Get
        Set(ByVal value As Integer)
            mSystemFreezeCols = value
        End Set
    End Property

    <Browsable(False), Description("How many rows to freeze in the Grid - programmer override, takes precedence over FreezeRows.")>
    Public Property draderexSystemFreezeRows() As Integer
        Get
            Return mSystemFreezeRows
        End Get
        Set(ByVal value As Integer)
            mSystemFreezeRows = value
        End Set
    End Property

    <Description("How the Grid will be aligned horizontally within it's allocated space."), Browsable(True)>
    Public Property draderexGridAlignmentHoriz() As GridAlignmentHoriz
        Get
            Return mGridAlignment
        End Get
        Set(ByVal value As GridAlignmentHoriz)
            mGridAlignment = value
        End Set
    End Property

    <Browsable(True), Description("How the Grid will be aligned vertically within it's allocated space.")>
    Public Property draderexGridAlignmentVert() As GridAlignmentVert
        Get
            Return mGridAlignmentVert
        End Get
        Set(ByVal value As GridAlignmentVert)
            mGridAlignmentVert = value
        End Set
    End Property

    <Description("Whether or not to show the context menu for the grid."), Browsable(True)>
    Public Property draderexShowContextMenu() As Boolean
        Get
            Return mShowContextMenu
        End Get
        Set(ByVal value As Boolean)
            mShowContextMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the flag only; whether a single click is then handled as a double click is up to code
    ''' that reads draderexOneClick.
    ''' </summary>
    <Browsable(True), Description("Whether a single-click on a row will act as a double-click.")>
    Public Property draderexOneClick() As Boolean
        Get
            Return mSendOnSingleClick
        End Get
        Set(ByVal value As Boolean)
            mSendOnSingleClick = value
        End Set
    End Property

    <Description("Whether double-click is enabled (Note: slows down the send of a single click."), Browsable(True)>
    Public Property draderexDoubleClick() As Boolean
        Get
            Return mSendOnDoubleClick
        End Get
        Set(ByVal value As Boolean)
            mSendOnDoubleClick = value
        End Set
    End Property

    <Browsable(False)>
    Public Property SortingGrid() As Boolean
        Get
            Return mSortingGrid
        End Get
        Set(ByVal value As Boolean)
            mSortingGrid = value
        End Set
    End Property

    <Browsable(False)>
    Public Property LastRowRequested() As Integer
        Get
            Return mLastRowRequested
        End Get
        Set(ByVal value As Integer)
            mLastRowRequested = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue(False) keeps the default False out of form code; only True is serialized.
    ''' </summary>
    <Browsable(True), Description("Whether or not Row Numbers will appear in Column 0 (fixed column) for each row."), DefaultValue(False)>
    Public Property draderexRowNumbers() As Boolean
        Get
            Return mRowNumbers
        End Get
        Set(ByVal value As Boolean)
            mRowNumbers = value
        End Set
    End Property

    ''' <summary>
    ''' A column number stored as given, with no range check against the grid's current column
    ''' count.
    ''' </summary>
    <Browsable(True), Description("The number of the Primary Sort Column.")>
    Public Property draderexPrimarySortCol() As Integer
        Get
            Return mPrimarySortCol
        End Get
        Set(ByVal value As Integer)
            mPrimarySortCol = value
        End Set
    End Property

    <Browsable(False)>
    Public Property LoadingData() As Boolean
        Get
            Return mLoadingData
        End Get
        Set(ByVal value As Boolean)
            mLoadingData = value
        End Set
    End Property

    <Browsable(False)>
    Public Property SortOrderStr() As String
        Get
            Return mSortOrderStr
        End Get
        Set(ByVal value As String)
            ' The assignment of the raw string comes before the mapping, so mSortOrderStr keeps
            ' even a code that is not recognized.
            Try
                mSortOrderStr = value
                ' Only "D", "A" and "R" change mSortOrder, and "R" clears sorting with
                ' SortFlags.None. Any other string leaves mSortOrder as it was, so
                ' SortOrderStr and draderexSortOrder can then disagree.
                If value = "D" Then
                    mSortOrder = SortFlags.Descending
                ElseIf value = "A" Then
                    mSortOrder = SortFlags.Ascending
                ElseIf value = "R" Then
                    mSortOrder = SortFlags.None
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in DraderexGrid.SortOrderStr", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Setting this directly updates mSortOrder but leaves mSortOrderStr as it was, so SortOrderStr
    ''' can then report a letter that no longer matches.
    ''' </summary>
    <Description("The Sort Order for the Grid."), Browsable(True)>
    Public Property draderexSortOrder() As SortFlags
        Get
            Return mSortOrder
        End Get
        Set(ByVal value As SortFlags)
            mSortOrder = value
        End Set
    End Property

    <Browsable(True), Description("The Grid's number - usually included in the Grid Name.")>
    Public Property draderexGridNumber() As Short
        Get
            Return mGridNumber
        End Get
        Set(ByVal value As Short)
            mGridNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Satisfies the interface member of the same name, so code holding an iDraderexBufferControl
    ''' reference reaches this field.
    ''' </summary>
    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal value As Boolean)
            mAutoEnterField = value
        End Set
    End Property

    ''' <summary>
    ''' Interface member storing the buffer-control state; the setter only records it and does not
    ''' enable, disable or redraw the grid.
    ''' </summary>
    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get
        Set(ByVal value As iDraderexBufferControl.buffCtlState)
            mControlState = value
        End Set
    End Property

    Public Property draderexDataSource() As String
        Get
            Return mDataSource
        End Get
        Set(ByVal value As String)
            mDataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the current enhancement, separate from draderexOriginalEnhancement, so changing this
    ''' does not alter the value recorded for the original.
    ''' </summary>
    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal value As String)
            mEnhancement = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property window but still serialized by default, as it has no
    ''' DesignerSerializationVisibility attribute.
    ''' </summary>
    <Browsable(False)>
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal value As Boolean)
            mFieldChanged = value
        End Set
    End Property

    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal value As Integer)
            mFieldPosition = value
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) only; the value is stored as given, and nothing here links it to
    ''' GridHasError or mErrorString.
    ''' </summary>
    <Browsable(False)>
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal value As Boolean)
            mHasError = value
        End Set
    End Property

    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal value As Boolean)
            mInBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as one string; splitting the comma-separated list is left to whatever reads it.
    ''' </summary>
    <Browsable(True), Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")>
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal value As String)
            mKeyableScreens = value
        End Set
    End Property

    Public Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal value As Integer)
            mLength = value
        End Set
    End Property

    ''' <summary>
    ''' Not tied to any interface member, unlike draderexOriginalReadOnlyState, and its setter does
    ''' not change the base grid's own editing permission.
    ''' </summary>
    Public Property draderexReadonly() As Boolean
        Get
            Return mReadOnly
        End Get
        Set(ByVal value As Boolean)
            mReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' The interface's text buffer, stored as given with no check against draderexLength or
    ''' draderexMaxLength.
    ''' </summary>
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal value As String)
            mTextBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' Visible together with Browsable(False) means the value cannot be edited in the property
    ''' grid, but it is still written to form code, so a design-time value survives a reload.
    ''' Implements iDraderexControl requires the class to implement that interface as well as
    ''' iDraderexBufferControl.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Browsable(False)>
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal value As Integer)
            mRow = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Browsable(False)>
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal value As Integer)
            mColumn = value
        End Set
    End Property

    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal value As Integer)
            mNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized like draderexRow, so the rectangle recorded at design time is kept in form
    ''' code.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    Public Property draderexOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal value As System.Drawing.Rectangle)
            mOriginalDimensions = value
        End Set
    End Property

    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal value As Main.draderexFieldTypes)
            mFieldType = value
        End Set
    End Property

    ''' <summary>
    ''' Stored without checking it against draderexLength or the text buffer's current length.
    ''' </summary>
    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal value As Integer)
            mMaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized into form code though hidden from the property window, so the enhancement
    ''' recorded at design time is restored on every load.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal value As String)
            mOriginalEnhancement = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from draderexReadonly, so changing the current read-only flag does not alter
    ''' this recorded state.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal value As Boolean)
            mOriginalReadOnlyState = value
        End Set
    End Property

    ''' <summary>
    ''' This is the interface's event, so handlers attached through an iDraderexBufferControl
    ''' reference and through this class receive the same raises.
    ''' </summary>
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl
    ''' <summary>
    ''' A class-only event, not part of either interface, so only handlers attached through a
    ''' draderexGrid reference receive it.
    ''' </summary>
    Public Event OpenTextViewer As OpenTextViewerEventHandler

    ''' <summary>
    ''' Declared WithEvents, so Handles clauses in the class attach to it; assigning a new ImageList
    ''' moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList

    ''' <summary>
    ''' Like OpenTextViewer, this event is declared by the class itself, so listeners need a
    ''' draderexGrid reference rather than an interface one to attach.
    ''' </summary>
    Public Event GetRows As GetRowsEventHandler

End Class

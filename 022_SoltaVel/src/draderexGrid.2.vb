' Sets up a flex-grid control that works as a buffer control. The constructor builds the designer
' components, the click timer, the font-size bounds, the base styles and images, and the context
' menu. Outside design mode it then calls InitializeGridToCleanState. That method disposes the
' per-column objects kept in column UserData, empties rows, columns and styles, recreates the
' named styles, and resets every flag, counter and freeze setting. Context-menu items differ only
' by a ctxMI Tag and share one click handler; the font-size submenu items carry a font-list index
' and use a handler of their own.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils
Imports Draderex.Utils.Common

Partial Public Class draderexGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid
    Implements iDraderexBufferControl

#Region " Class Level Variables "
    ''' <summary>
    ''' Created once with the control; InitializeGridToCleanState does not replace it.
    ''' </summary>
    Private mCheckChanged As New CheckBoxChanged
    Private mDeferedGridAction As DeferedGridActionType = DeferedGridActionType.None
    ''' <summary>
    ''' Starts as a one-element array (index 0 only) so it is never Nothing before rows are loaded.
    ''' </summary>
    Private mRowLoaded() As Byte = New Byte(0) {}
    ''' <summary>
    ''' Also a one-element array at start; InitializeGridToCleanState re-dims the ServersCheckState
    ''' property back to a single element.
    ''' </summary>
    Private mServersCheckState() As Boolean = New Boolean(0) {}
    Private mGridAlignment As GridAlignmentHoriz = GridAlignmentHoriz.Center
    Private mGridAlignmentVert As GridAlignmentVert = GridAlignmentVert.Top
    Private mShowContextMenu As Boolean = True
    ''' <summary>
    ''' Shared list from Common; the constructor reads index 0 as the largest size and the last
    ''' index as the smallest, so the list is expected to be ordered largest first.
    ''' </summary>
    Private FontList As List(Of GridFontInfo) = Common.GridFontList
    Public CrntFontInfo As GridFontInfo
    ''' <summary>
    ''' Field initializers run before the constructor body, so FontList is already assigned when
    ''' this indexes into it.
    ''' </summary>
    Private StdFont As Font = FontList.Item(Common.StdGridFontIndex).RegFont
    Private mAppsPath As New DRADEREXApplicationDirectory
    Public mPriorDefineGridString As String = ""
    Private mAutoSizePending As Boolean
    Public mDraderexAllowAddNewRows As Boolean
    Public mActiveCellEditor As DraderexGridColumn.iGridCellEditor
    Public mDoingRoundTrip As Boolean
    Public RowsFrozenSave As Integer
    Private mDisposing As Boolean = False
    Public mErrorFieldStyle As CellStyle
    Public mRowHighlightStyle As CellStyle
    Private mDefaultRowHeight As Integer
    Public mOverrideRowHeightFactor As Single = 1
    Public mAllowLongTextToBeTruncated As Boolean = True
    Public mAutoAdjustGrid As Boolean = True
    Public mAutoAdjustOption As AutoAjustOptionEnum
    Private mCurrentGridSettingsDesc As String = ""
    Private mFirstDataSinceGridCleared As Boolean
    Public mHasHyperlink As Boolean
    Public mRowNumberOfUserFocus As Integer
    Public mRowNeedingServersApproval As Integer
    Public mLocalEditsFailed As Boolean
    ''' <summary>
    ''' Declared WithEvents so its Tick can be handled elsewhere in the class; the constructor sets
    ''' its interval and leaves it disabled.
    ''' </summary>
    Private WithEvents clickTimer As New System.Windows.Forms.Timer
    Private WithEvents oCommon As New Common
    Private components As System.ComponentModel.IContainer
    Private il As New System.Windows.Forms.ImageList
    Public gotoRow As Integer = -1
    Public gotoPosition As String = "M"
    Private ctxMenuGrid As ContextMenuStrip
    Private mFontLargest As Single
    Private mFontSmallest As Single
    Public mMutiSelectMode As MutiSelectModes
    Private CurrentSelectingState As SelectingState = SelectingState.NotSelecting
    Public mRowSelCtlColNum As Integer
    Public mRowsSelected As Integer
    ''' <summary>
    ''' InitializeGridToCleanState copies this value back into mNumberOfRowsToGetPerRequest on every
    ''' reset.
    ''' </summary>
    Public Const DefaultNumberOfRowsToGetPerRequest As Integer = 50
    Public mNumberOfRowsToGetPerRequest As Integer = DefaultNumberOfRowsToGetPerRequest
    Public mAllowsDataChanges As Boolean
    Private mblnProgrammaticChange As Boolean = False
    Private VisableColumnInfo As New List(Of ColumnSizeInfo)
    Private mCrntUpdater As UpdaterListEnum = UpdaterListEnum.None
#End Region

#Region " Overriden Default Constructor/Destructor "

    ''' <summary>
    ''' Order matters here. InitializeComponent creates ImageList1, which ctxInitalize reads for
    ''' menu icons. The error style is added before InitializeGridToCleanState clears all styles and
    ''' adds it again.
    ''' </summary>
    Public Sub New()
        Try
            InitializeComponent()
            If Me.DesignMode Then
                ' Only a margin still at 3 on every side is shrunk to 1, so any other margin set
                ' in the designer is kept.
                If Me.Margin.All = 3 Then
                    Me.Margin = New System.Windows.Forms.Padding(1)
                End If
            End If
            ' Interval is one system double-click period plus 25 ms; with a 500 ms setting, for
            ' example, the timer fires after 525 ms.
            clickTimer.Interval = System.Windows.Forms.SystemInformation.DoubleClickTime + 25
            clickTimer.Enabled = False
            ' Bounds for font growing and shrinking come from the two ends of the font list.
            mFontLargest = FontList(0).RegFont.Size
            mFontSmallest = FontList(FontList.Count - 1).RegFont.Size
            mInBuffer = True

            Me.ForeColor = System.Drawing.Color.Black
            Me.BackColor = System.Drawing.Color.White
            ' This style object is dropped when InitializeGridToCleanState clears Styles, and the
            ' field then points at the re-added one.
            mErrorFieldStyle = Me.Styles.Add("ErrorFieldStyle")
            Me.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
            Me.Styles.Normal.Border.Color = SystemColors.Control

            ctxInitalize()
            LoadGridImages()
            CreateOurStyles()

            ' Design-time instances skip the full reset, so the designer surface keeps what the
            ' designer sets.
            If Me.DesignMode = False Then
                InitializeGridToCleanState()
            End If

            ' InitializeGridToCleanState sets this flag True, so a new runtime grid leaves the
            ' constructor with it False.
            mDoingRoundTrip = False

        Catch ex As Exception
            ' Any exception is shown in a dialog and swallowed, so construction finishes with
            ' whatever setup had completed before the failure.
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in DraderexGrid.New", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills il, which is separate from ImageList1, with two icons from embedded resources named
    ''' after the executing assembly.
    ''' </summary>
    Private Sub LoadGridImages()
        Try
            Dim ThisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' If the resource is missing, the stream is Nothing and the Icon constructor throws;
            ' the catch below then reports it.
            Dim DisabledImage As System.Drawing.Icon = New System.Drawing.Icon(ThisAssembly.GetManifestResourceStream(ThisAssembly.GetName().Name & ".Pencil03.ico"))
            il.Images.Add(DisabledImage)
            DisabledImage = New System.Drawing.Icon(ThisAssembly.GetManifestResourceStream(ThisAssembly.GetName().Name & ".MISC06.ICO"))
            ' Icons land at il index 0 then 1; if the second load fails, only the first has been
            ' added.
            il.Images.Add(DisabledImage)
        Catch ex As Exception
            GarreFenDlg.ShowError("Loading Grid Images.", ex)
        Finally

        End Try
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(draderexGrid))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "COPY.BMP")
        Me.ImageList1.Images.SetKeyName(1, "DELETE.BMP")
        Me.ImageList1.Images.SetKeyName(2, "ARW08UP.ICO")
        Me.ImageList1.Images.SetKeyName(3, "ARW08DN.ICO")
        Me.ImageList1.Images.SetKeyName(4, "PRINT.BMP")
        Me.ImageList1.Images.SetKeyName(5, "GRAPH12.ICO")
        Me.ImageList1.Images.SetKeyName(6, "CHECKMRK.ICO")
        Me.ImageList1.Images.SetKeyName(7, "UN-CHECKMRK.ICO")
        Me.ImageList1.Images.SetKeyName(8, "SaveTo.ICO")
        Me.ImageList1.Images.SetKeyName(9, "LoadFrom.ICO")
        Me.Rows.DefaultSize = mDefaultRowHeight
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Various Data members do not have a default value
    ''' This method will ensure all data members are set to a defined state for a non-bound control
    ''' </summary>
    Public Sub InitializeGridToCleanState()
        ' Puts the grid back to an empty, disabled, read-only, non-bound state; the constructor
        ' calls it, and it can be called again to clear a loaded grid.
        Dim myGridColumn As DraderexGridColumn
        mActiveCellEditor = Nothing
        ' Removes any hosted child controls from the grid before the columns they belong to are
        ' torn down.
        Me.Controls.Clear()
        ' Column helper objects live in UserData and must be disposed now, because setting
        ' Cols.Count to 0 below would drop the last reference to them.
        For Each RowCol As C1.Win.C1FlexGrid.Column In Me.Cols
            If RowCol.UserData IsNot Nothing AndAlso TypeOf RowCol.UserData Is DraderexGridColumn Then
                myGridColumn = CType(RowCol.UserData, DraderexGridColumn)
                myGridColumn.Dispose()
                myGridColumn = Nothing
                RowCol.UserData = Nothing
            End If
        Next
        ' Rows and columns are zeroed before the base Clear so the clear runs on an empty grid.
        Me.Rows.Count = 0
        Me.Cols.Count = 0
        MyBase.Clear(C1.Win.C1FlexGrid.ClearFlags.All)
        ' Clearing Styles discards every custom style, so the two named styles must be added again
        ' right after, and any older reference to them goes stale.
        MyBase.Styles.Clear()
        mErrorFieldStyle = Me.Styles.Add("ErrorFieldStyle")
        mRowHighlightStyle = Me.Styles.Add("RowHighlightStyle")
        mRowHighlightStyle.BackColor = Color.LightSkyBlue
        Me.AutoClipboard = True
        ' EditFlags.None is zero, so the combined value is simply MultiCheck.
        Me.EditOptions = EditFlags.None Or EditFlags.MultiCheck
        mUserAction = iDraderexBufferControl.UserAction.None
        mNumberOfRowsToGetPerRequest = draderexGrid.DefaultNumberOfRowsToGetPerRequest
        ' The control stays disabled until something re-enables it after the reset.
        Me.Enabled = False
        Me.ScrollOptions = ScrollFlags.None
        Me.HighLight = HighLightEnum.Never
        Me.FocusRect = FocusRectEnum.Light
        FocusRectDefined = FocusRectEnum.Light
        mMutiSelectMode = MutiSelectModes.NotInMultiSelectMode
        Me.mHasHyperlink = False
        mAutoSizePending = True
        mAutoAdjustOption = AutoAjustOptionEnum.Recomended
        mAutoAdjustGrid = True
        mAllowLongTextToBeTruncated = True
        ' Resets to the standard font entry.
        CrntFontInfo = FontList(Common.StdGridFontIndex)
        mOverrideRowHeightFactor = 1.0
        ' If the grid font already has the standard size, it is first swapped to the index-0 font,
        ' so the ApplyNewFontSize call below always starts from a different font than the one it
        ' applies.
        If Me.Font.Size = CrntFontInfo.RegFont.Size Then
            Me.Font = FontList(0).RegFont
        End If
        ApplyNewFontSize(CrntFontInfo.Index)
        ' Read after ApplyNewFontSize so the stored default height matches the newly applied font.
        mDefaultRowHeight = Me.Rows.DefaultSize
        mEditMode = draderexGridEditMode.N 'Not In An Edit
        mUserAction = iDraderexBufferControl.UserAction.None
        ' Fixed and frozen counts, plus the class's own freeze settings and the saved frozen-row
        ' count, all go back to zero together.
        Me.Rows.Fixed = 0
        Me.Cols.Fixed = 0
        Me.Rows.Frozen = 0
        Me.Cols.Frozen = 0
        draderexSystemFreezeCols = 0
        draderexSystemFreezeRows = 0
        draderexFreezeCols = 0
        draderexFreezeRows = 0
        RowsFrozenSave = 0
        ' -1 marks that no row-selection control column is assigned.
        mRowSelCtlColNum = -1
        mRowsSelected = 0
        ' Goes through the ServersCheckState property, not the mServersCheckState field, leaving a
        ' single-element array.
        ReDim ServersCheckState(0)
        ' Total rows, focus row and the row needing the server's approval all return to -1 as
        ' their empty marker.
        mTotalRows = -1
        mRowNumberOfUserFocus = -1
        ' Row and Col set to -1 leave no current cell.
        Me.Row = -1
        Me.Col = -1
        Me.Rows.Selected.Count = 0
        mRowNeedingServersApproval = -1
        mLocalEditsFailed = False
        ' Read-only with adding of new rows turned off, both at the grid level and through the
        ' class's own flag.
        draderexReadonly = True
        mDoingRoundTrip = True
        Me.AllowAddNew = False
        mDraderexAllowAddNewRows = False
        SortingGrid = False
        Me.AllowMerging = AllowMergingEnum.None
        Me.DrawMode = DrawModeEnum.Normal
        ' Lets later code tell that the next data to arrive is the first since this reset.
        mFirstDataSinceGridCleared = True
        mAllowsDataChanges = False
        ' The tooltip text is cleared only when a tooltip object already exists.
        If mToolTip Is Nothing = False Then mToolTip.SetToolTip(Me, String.Empty)
    End Sub
#End Region

    ''' <summary>
    ''' Builds the whole context menu once and attaches it to the grid. Every action item carries a
    ''' ctxMI value in Tag and is routed to ctxGridMenu_OnClick, so the Tag is what tells items
    ''' apart in that handler.
    ''' </summary>
    Private Sub ctxInitalize()
        Try
            Dim menuItem As ToolStripMenuItem

            ' The menu starts enabled each time it is built.
            mShowContextMenu = True

            ctxMenuGrid = New ContextMenuStrip

            With ctxMenuGrid
                ' Icons are picked by ImageList1 index; the key names set in InitializeComponent
                ' map 0 copy, 1 delete, 2 up arrow, 3 down arrow, 4 print, 5 graph, 6 check, 7
                ' uncheck, 8 save and 9 load.
                .ImageList = ImageList1
                ' The menu uses the menu font from FontInfoList, not the grid font.
                .Font = FontInfoList(cUtils.MenuFontIndex).RegFontNL

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Adjust Column Widths To Fit Data"
                    .Tag = ctxMI.AdjustColWidthsToFixData
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Allow Long Text To Be Truncated"
                    .Tag = ctxMI.AllowLongTextToBeTruncated
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Auto-Adjust Column Widths And Font Size"
                    .Tag = ctxMI.AutoAdjustGrid
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                .Items.Add(New ToolStripSeparator)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Copy Grid To Clipboard"
                    .Tag = ctxMI.CopyGridToClipboard
                    ' All three copy items share the same copy icon at index 0.
                    .Image = ImageList1.Images(0)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Copy Clicked Cell To Clipboard"
                    .Tag = ctxMI.CopyCellToClipboard
                    .Image = ImageList1.Images(0)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Copy Selected Row(s) To Clipboard"
                    .Tag = ctxMI.CopyRowsToClipboard
                    .Image = ImageList1.Images(0)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                .Items.Add(New ToolStripSeparator)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Delete Row"
                    .Tag = ctxMI.DeleteRows
                    .Image = ImageList1.Images(1)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                .Items.Add(New ToolStripSeparator)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Font Larger"
                    .Tag = ctxMI.FontLarger
                    .Image = ImageList1.Images(2)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Font Smaller"
                    .Tag = ctxMI.FontSmaller
                    .Image = ImageList1.Images(3)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Font Size..."
                    .Tag = ctxMI.FontSize
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                ' Walks the font list backward; with index 0 as the largest size, the submenu
                ' lists the smallest size first and the largest last.
                For ndx As Integer = GridFontList.Count - 1 To 0 Step -1
                    Dim fontInfo As GridFontInfo = GridFontList(ndx)
                    ' Caption uses format "#.0", so a size of 9 shows as "9.0" and 10.5 as "10.5".
                    Dim tsmi As New ToolStripMenuItem(fontInfo.RegFont.Size.ToString("#.0"))
                    tsmi.Font = fontInfo.RegFont
                    ' Tag here is the integer font-list index, not a ctxMI value, which is why
                    ' these items use ctxFontSize_Click instead of the shared handler.
                    tsmi.Tag = ndx
                    AddHandler tsmi.Click, AddressOf ctxFontSize_Click
                    ' menuItem still refers to the "Font Size..." entry here, so the sizes form
                    ' its submenu; that parent item also keeps its own Click handler.
                    menuItem.DropDownItems.Add(tsmi)
                Next

                .Items.Add(New ToolStripSeparator)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Print..."
                    .Tag = ctxMI.Print
                    .Image = ImageList1.Images(4)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Chart..."
                    .Tag = ctxMI.Chart
                    .Image = ImageList1.Images(5)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Export..."
                    .Tag = ctxMI.Export
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                .Items.Add(New ToolStripSeparator)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Check Selected"
                    .Tag = ctxMI.CheckSelected
                    .Image = ImageList1.Images(6)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Un-Check Selected"
                    .Tag = ctxMI.UnCheckSelected
                    .Image = ImageList1.Images(7)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Invert Selection"
                    .Tag = ctxMI.InvertSelection
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Select All"
                    .Tag = ctxMI.SelectAll
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                .Items.Add(New ToolStripSeparator)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Save Grid Layout..."
                    .Tag = ctxMI.SaveGridLayout
                    .Image = ImageList1.Images(8)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Load Grid Layout..."
                    .Tag = ctxMI.LoadGridLayout
                    .Image = ImageList1.Images(9)
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Reset Grid Layout"
                    .Tag = ctxMI.ResetToDefaultLayout
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                .Items.Add(New ToolStripSeparator)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Freeze Columns/Rows"
                    .Tag = ctxMI.FreezeColumnsRows
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Reset Frozen Columns/Rows"
                    .Tag = ctxMI.ResetFrozenColsRows
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)

                .Items.Add(New ToolStripSeparator)

                menuItem = New ToolStripMenuItem
                With menuItem
                    .Text = "Close Menu"
                    .Tag = ctxMI.Cancel
                    AddHandler .Click, AddressOf ctxGridMenu_OnClick
                End With
                .Items.Add(menuItem)
            End With

            ' ctxGridMenu_Popup runs each time the menu is about to open.
            AddHandler ctxMenuGrid.Opening, AddressOf ctxGridMenu_Popup
            With Me
                ' The grid uses this menu only when the build above completed; if an exception
                ' occurs earlier, this assignment is skipped.
                .ContextMenuStrip = ctxMenuGrid
            End With
        Catch ex As Exception
            ' Errors are shown in a dialog and swallowed, leaving the grid without this menu when
            ' the build fails before the assignment.
            GarreFenDlg.ShowError("An error occurred in DraderexGrid.ctxInitalize", ex)
        End Try
    End Sub

End Class

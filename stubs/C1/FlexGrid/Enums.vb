' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid): the enumerations the
' client code uses, with the members it names (plus the defaults the grid starts with).
Namespace C1.Win.C1FlexGrid

    ''' <summary>What Subtotal does: Clear removes the subtotal rows, Sum adds rows holding sums.</summary>
    Public Enum AggregateEnum
        None = 0
        Clear = 1
        Sum = 2
    End Enum

    Public Enum AllowDraggingEnum
        None = 0
        Columns = 1
    End Enum

    Public Enum AllowFreezingEnum
        None = 0
        Both = 3
    End Enum

    ''' <summary>Spill lets long text run on over empty cells to its right; the others merge nothing here.</summary>
    Public Enum AllowMergingEnum
        None = 0
        Spill = 6
        Custom = 8
    End Enum

    Public Enum AllowSortingEnum
        None = 0
        SingleColumn = 1
        MultiColumn = 2
        Free = 3
    End Enum

    Public Enum AutoSearchEnum
        None = 0
        FromTop = 1
    End Enum

    <Flags()> Public Enum AutoSizeFlags
        None = 0
        IgnoreHidden = 1
    End Enum

    Public Enum BorderDirEnum
        Both = 0
        Horizontal = 1
        Vertical = 2
    End Enum

    ''' <summary>Line style of a cell border.</summary>
    Public Enum BorderStyleEnum
        None = 0
        Flat = 1
        [Double] = 2
    End Enum

    <Flags()> Public Enum ClearFlags
        Content = 1
        Style = 2
        UserData = 4
        All = 7
    End Enum

    Public Enum ClipboardCopyModeEnum
        None = 0
        DataOnly = 1
    End Enum

    Public Enum DrawModeEnum
        Normal = 0
        OwnerDraw = 1
    End Enum

    <Flags()> Public Enum EditFlags
        None = 0
        MultiCheck = 2
    End Enum

    <Flags()> Public Enum FileFlags
        None = 0
        IncludeFixedCells = 1
        VisibleOnly = 2
    End Enum

    Public Enum FileFormatEnum
        TextComma = 0
        TextTab = 1
        Excel = 2
        TextCustom = 4
    End Enum

    Public Enum FocusRectEnum
        None = 0
        Light = 1
    End Enum

    Public Enum HighLightEnum
        Never = 0
        Always = 1
        WithFocus = 2
    End Enum

    Public Enum HitTestTypeEnum
        None = 0
        Cell = 1
        ColumnHeader = 2
        RowHeader = 3
        ColumnResize = 4
        ColumnFreeze = 6
        RowFreeze = 7
    End Enum

    Public Enum KeyActionEnum
        None = 0
        MoveDown = 1
        MoveAcross = 2
    End Enum

    ''' <summary>Print layout and print-method choices (kept by the client's print dialog).</summary>
    Public Enum PrintGridFlags
        ActualSize = 0
        FitToPageWidth = 1
        FitToPage = 2
        ShowPreviewDialog = 4
        ShowPrintDialog = 8
        ShowPageSetupDialog = 16
    End Enum

    <Flags()> Public Enum ScrollFlags
        None = 0
    End Enum

    Public Enum SelectionModeEnum
        [Default] = 0
        Cell = 1
        CellRange = 2
        Row = 3
        ListBox = 7
    End Enum

    Public Enum ShowButtonsEnum
        WithFocus = 0
        Always = 2
    End Enum

    Public Enum ShowSortPositionEnum
        None = 0
        Flat = 1
    End Enum

    <Flags()> Public Enum SortFlags
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

    <Flags()> Public Enum StyleElementFlags
        None = 0
        Font = 1
        BackColor = 2
        ForeColor = 4
        TextAlign = 8
        Border = 16
        WordWrap = 128
        Trimming = 256
        All = 415
    End Enum

    ''' <summary>GeneralCenter (the default) puts numbers on the right and text on the left.</summary>
    Public Enum TextAlignEnum
        LeftTop = 0
        LeftCenter = 1
        LeftBottom = 2
        CenterTop = 3
        CenterCenter = 4
        CenterBottom = 5
        RightTop = 6
        RightCenter = 7
        RightBottom = 8
        GeneralCenter = 10
    End Enum

End Namespace

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    ''' <summary>Border drawn around the whole grid control.</summary>
    Public Enum BorderStyleEnum
        None = 0
        FixedSingle = 1
        Fixed3D = 2
    End Enum
End Namespace

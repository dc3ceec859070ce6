' Adds support members to the grid: nested exception types, enums, delegates, small data holders
' and public helpers for column lookup, export, print preview, update ownership and disposal.
' Column lookups scan Cols and match on the DraderexGridColumn stored in each column's UserData.
' ExportGrid reads its settings from mExportInfo, so that field must be assigned before the call
' or the method does nothing. SetBeginUpdate and SetEndUpdate share mCrntUpdater as a single
' ownership slot. Dispose tears down the timer, the context menu, row and column UserData and the
' image list once, guarded by mDisposed.
Option Strict On
Option Explicit On
Option Infer Off

Imports Draderex.Utils

Partial Public Class draderexGrid
    Inherits Global.C1.Win.C1FlexGrid.C1FlexGrid
    Implements SoltaVel.iDraderexBufferControl

    ''' <summary>
    ''' Groups the grid's exception types under one nested class so callers can catch a specific
    ''' grid failure by type.
    ''' </summary>
    Public Class GridException
        ''' <summary>
        ''' Each of the first three types returns fixed message text and takes no constructor
        ''' arguments.
        ''' </summary>
        Public Class NotDraderexGridColumnException
            Inherits ApplicationException
            Public Overrides ReadOnly Property Message() As String
                Get
                    Return "The column type is not an DraderexGridColumn."
                End Get
            End Property
        End Class
        Public Class ColumnSequenceException
            Inherits ApplicationException
            Public Overrides ReadOnly Property Message() As String
                Get
                    Return "The Column Sequence for the Grid Column is not defined!"
                End Get
            End Property
        End Class
        Public Class DataTableColsExceedGridDef
            Inherits ApplicationException
            Public Overrides ReadOnly Property Message() As String
                Get
                    Return "The Data Table has more columns than the Grid has defined!"
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Unlike its siblings, this type carries a message supplied by the caller, stored in
        ''' mErrMessage and returned unchanged by Message.
        ''' </summary>
        Public Class Exception
            Inherits ApplicationException
            Private mErrMessage As String
            Public Sub New(ByVal ErrorMessage As String)
                mErrMessage = ErrorMessage
            End Sub

            Public Overrides ReadOnly Property Message() As String
                Get
                    Return mErrMessage
                End Get
            End Property
        End Class
    End Class

#Region "Enums"
    Public Enum ScrollBarSize
        Normal
        Wide
    End Enum
    Public Enum draderexGridFontSizes
        DoNotUse
        eightPoint
    End Enum
    Public Enum draderexGridEditMode
        A
        C
        D
        N
        E
    End Enum
    Public Enum GridAlignmentHoriz
        Left
        Center
        Right
    End Enum
    Public Enum GridAlignmentVert
        Top
        Middle
        Bottom
    End Enum
    Public Enum GridRowSelectionOptions
        NoRowSelect
        SingleRowSelect
        MultiRowSelectViaCheckBox
    End Enum
    Private Enum ctxMI
        AdjustColWidthsToFixData
        AllowLongTextToBeTruncated
        AutoAdjustGrid
        SpaceBar1
        CopyGridToClipboard
        CopyCellToClipboard
        CopyRowsToClipboard
        SpaceBar3
        DeleteRows
        SpaceBar4
        FontLarger
        FontSmaller
        FontSize
        SpaceBar5
        Print
        Chart
        Export
        SpaceBar5a
        CheckSelected
        UnCheckSelected
        InvertSelection
        SelectAll
        SpaceBar6
        SaveGridLayout
        LoadGridLayout
        ResetToDefaultLayout
        SepBar7
        FreezeColumnsRows
        ResetFrozenColsRows
        SepBar8
        Cancel
    End Enum
    Private Enum SelectingState
        NotSelecting
        Selecting
        UnSelecting
    End Enum
    Public Enum UpdaterListEnum
        None
        DefineGrid
        AddServerDataToGrid
    End Enum
    Public Enum DeferedGridActionType
        None
        CopyGridToClipboard
        SelectAllRows
        PrintGrid
        ExportGrid
        MultiLineCheckStateChange
    End Enum
    Public Enum AutoAjustOptionEnum
        NotRecomended
        Recomended
        Required
    End Enum

    Public Enum MutiSelectModes
        NotInMultiSelectMode
        MutliSelectVisableCheck
        MultiSelectHidenCheck
    End Enum
#End Region

#Region "Delegates"
    Public Delegate Sub GetRowsEventHandler(ByVal sender As Object, ByVal startRow As Integer, ByVal endRow As Integer)
    Public Delegate Function IsKeyValidDelegate(ByVal Key As Keys) As Boolean
    Public Delegate Function MapPlusKeyToTabDelegate() As Boolean
    Public Delegate Sub OpenTextViewerEventHandler(ByVal FileName As String)
#End Region

#Region "Structures & Classes"
    ''' <summary>
    ''' Holds the sizing measurements gathered for one C1 column, kept together with a reference to
    ''' that column.
    ''' </summary>
    Private Class ColumnSizeInfo
        Public Sub New(ByVal C1Column As Global.C1.Win.C1FlexGrid.Column)
            C1Col = C1Column
        End Sub
        Public Property C1Col As Global.C1.Win.C1FlexGrid.Column
        ''' <summary>
        ''' Created empty with each instance, so callers can add widths without first checking for
        ''' Nothing.
        ''' </summary>
        Public Property HeadingWidthAtAHeightAtStdFont As New List(Of Integer)

        Public Property Fsi As FreeSpaceInfo
        Public Property TruncatablePix As Integer
        Public Property ProposedColWidth As Integer
    End Class

    ''' <summary>
    ''' Pixel and character measurements of a column's data, attached to a ColumnSizeInfo through
    ''' its Fsi property.
    ''' </summary>
    Private Class FreeSpaceInfo
        Public Property MinFreeSpace As Integer
        Public Property AverageDataLenghInPix As Integer
        Public Property LongestDataLengthInPix As Integer
        Public Property LongestDataInChars As Integer
    End Class
    ''' <summary>
    ''' Pairs a checkbox value with a flag that says whether it changed.
    ''' </summary>
    Public Class CheckBoxChanged
        ''' <summary>
        ''' Both properties are hidden from the designer's property grid and are not serialized into
        ''' designer code.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property CheckBoxValue() As Boolean
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property CheckBoxHasChanged() As Boolean
    End Class

    ''' <summary>
    ''' Plain settings holder read by ExportGrid: the target format, the file path, whether to open
    ''' the file afterwards and whether to write the fixed header cells.
    ''' </summary>
    Private Class ExportInfo
        Private mFileFormat As Global.C1.Win.C1FlexGrid.FileFormatEnum
        Private mExportFileName As String
        Private mOpenFile As Boolean
        Private mIncludeHeader As Boolean

        Public Property FileFormat As Global.C1.Win.C1FlexGrid.FileFormatEnum
            Get
                Return mFileFormat
            End Get
            Set(ByVal value As Global.C1.Win.C1FlexGrid.FileFormatEnum)
                mFileFormat = value
            End Set
        End Property
        Public Property ExportFileName As String
            Get
                Return mExportFileName
            End Get
            Set(ByVal value As String)
                mExportFileName = value
            End Set
        End Property
        Public Property OpenFile As Boolean
            Get
                Return mOpenFile
            End Get
            Set(ByVal value As Boolean)
                mOpenFile = value
            End Set
        End Property
        Public Property IncludeHeader As Boolean
            Get
                Return mIncludeHeader
            End Get
            Set(ByVal value As Boolean)
                mIncludeHeader = value
            End Set
        End Property
    End Class
#End Region

#Region "Variables"
    Private mDisposed As Boolean
    ''' <summary>
    ''' While this is Nothing, ExportGrid returns without writing anything.
    ''' </summary>
    Private mExportInfo As ExportInfo
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Scans every column in order and returns the first DraderexGridColumn whose ColServerSequence
    ''' equals ColSeqNo. It returns Nothing when no column matches, and also after an exception,
    ''' which is shown to the user rather than rethrown. The cost grows linearly with the column
    ''' count.
    ''' </summary>
    Public Function GetGridColumnByColServerSequence(ByVal ColSeqNo As Integer) As SoltaVel.DraderexGridColumn
        Try
            'Very Slow This Way
            Dim GridCol As SoltaVel.DraderexGridColumn
            For Indx As Integer = 0 To Cols.Count - 1
                If Cols(Indx).UserData IsNot Nothing AndAlso TypeOf (Cols(Indx).UserData) Is DraderexGridColumn Then
                    GridCol = CType(Cols(Indx).UserData, SoltaVel.DraderexGridColumn)
                    If GridCol.ColServerSequence = ColSeqNo Then Return GridCol
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:GetGridColumnbyColSequence", ex)
        Finally
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the C1 Column itself, not its DraderexGridColumn wrapper, for the first column whose
    ''' draderexNumber matches. A column with Nothing in UserData fails the TypeOf test and is
    ''' skipped. It returns Nothing when there is no match.
    ''' </summary>
    Public Function GetFieldByDraderexNumber(ByVal draderexFieldNum As Integer) As Global.C1.Win.C1FlexGrid.Column
        Try
            For Each C1Col As Global.C1.Win.C1FlexGrid.Column In Cols
                If TypeOf (C1Col.UserData) Is DraderexGridColumn Then
                    Dim draderexGridCol As DraderexGridColumn = CType(C1Col.UserData, DraderexGridColumn)
                    If draderexGridCol.draderexNumber = draderexFieldNum Then Return C1Col
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:GetFieldByDraderexNumber", ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes the grid to mExportInfo.ExportFileName in the chosen format. For Excel, comma and tab
    ''' formats, IncludeHeader decides whether the fixed rows and columns are added to the
    ''' VisibleOnly flag, so hidden rows and columns are never written. Any other format goes
    ''' through SaveGrid with its default flags and ignores IncludeHeader.
    ''' </summary>
    Public Sub ExportGrid()
        Try
            If mExportInfo Is Nothing Then Return
            With mExportInfo
                Select Case .FileFormat
                    'Use the SaveExcel Function.
                    Case Global.C1.Win.C1FlexGrid.FileFormatEnum.Excel
                        If .IncludeHeader Then
                            Me.SaveExcel(.ExportFileName, "", Global.C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells Or Global.C1.Win.C1FlexGrid.FileFlags.VisibleOnly)
                        Else
                            Me.SaveExcel(.ExportFileName, "", Global.C1.Win.C1FlexGrid.FileFlags.VisibleOnly)
                        End If
                        ' The Excel file is opened with the shell's default handler for its file
                        ' type rather than a named program.
                        If .OpenFile Then
                            ' open it in Excel
                            Dim prc As New System.Diagnostics.Process
                            prc.StartInfo.FileName = .ExportFileName
                            prc.StartInfo.UseShellExecute = True
                            Dim ErrCode As Integer
                            Try
                                prc.Start()
                                ' ErrCode is -1 on success and 0 on failure. Either way the
                                ' Process object is disposed, and only the failure branch shows a
                                ' message.
                                ErrCode = -1
                            Catch exErrOpening As Exception
                                ErrCode = 0
                            End Try
                            If ErrCode = 0 Then
                                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "There was a problem opening the file " & .ExportFileName & ".", "File was not opened", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                prc.Dispose()
                                Return
                            Else
                                prc.Dispose()
                            End If
                        End If

                    Case Global.C1.Win.C1FlexGrid.FileFormatEnum.TextComma
                        If .IncludeHeader Then
                            Me.SaveGrid(.ExportFileName, Global.C1.Win.C1FlexGrid.FileFormatEnum.TextComma, Global.C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells Or Global.C1.Win.C1FlexGrid.FileFlags.VisibleOnly)
                        Else
                            Me.SaveGrid(.ExportFileName, Global.C1.Win.C1FlexGrid.FileFormatEnum.TextComma, Global.C1.Win.C1FlexGrid.FileFlags.VisibleOnly)
                        End If
                        ' Text exports are not opened here. The OpenTextViewer event hands the
                        ' file name to whichever listener displays it.
                        If .OpenFile Then RaiseEvent OpenTextViewer(.ExportFileName)

                    Case Global.C1.Win.C1FlexGrid.FileFormatEnum.TextTab
                        If .IncludeHeader Then
                            Me.SaveGrid(.ExportFileName, Global.C1.Win.C1FlexGrid.FileFormatEnum.TextTab, Global.C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells Or Global.C1.Win.C1FlexGrid.FileFlags.VisibleOnly)
                        Else
                            Me.SaveGrid(.ExportFileName, Global.C1.Win.C1FlexGrid.FileFormatEnum.TextTab, Global.C1.Win.C1FlexGrid.FileFlags.VisibleOnly)
                        End If
                        If .OpenFile Then RaiseEvent OpenTextViewer(.ExportFileName)

                    Case Else
                        Me.SaveGrid(.ExportFileName, .FileFormat)
                        If .OpenFile Then RaiseEvent OpenTextViewer(.ExportFileName)
                End Select
            End With
        Catch ex As Exception
            ' The exception is logged in full before the user sees only its message. The early
            ' Return above guarantees mExportInfo is set at this point.
            GarreFenDlg.LogMessage("Exception is ExportGrid. Ex=" & ex.ToString)
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message & ControlChars.NewLine & "Make sure the file '" & mExportInfo.ExportFileName & "' is not opened by another process.", "Export Grid Save Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a C1 printable document for this grid and opens a landscape print preview. The
    ''' printer options dialog is shown, and the fixed rows repeat on every page.
    ''' </summary>
    Public Sub PrintTheGrid()
        Dim prtMgr As PrintGrid
        Try
            GarreFenDlg.LogMessage("PrintTheGrid")
            Dim CPrint As New C1.Win.C1FlexGrid.C1FlexGridPrintable(Me)
            ' The page header comes from the current form's caption, using the text after its
            ' first hyphen, trimmed. For example, "Orders - Open Items" gives "Open Items", and a
            ' caption with no hyphen is used whole. If there is no current form or its caption is
            ' empty, the header is "My Grid".
            If cUtils.CrntDraderexForm IsNot Nothing AndAlso cUtils.CrntDraderexForm.Text.Length > 0 Then
                Dim mPos As Integer = cUtils.CrntDraderexForm.Text.IndexOf("-")
                If mPos > -1 Then
                    CPrint.PrintInfo.PageHeader = cUtils.CrntDraderexForm.Text.Substring(mPos + 1).Trim
                Else
                    CPrint.PrintInfo.PageHeader = cUtils.CrntDraderexForm.Text
                End If
            Else
                CPrint.PrintInfo.PageHeader = "My Grid"
            End If

            CPrint.PrintInfo.PageHeaderCenter = ""
            ' The right side of the header holds the time of printing, taken from
            ' cUtils.GetDateTime, with a two-digit year and 12-hour clock.
            CPrint.PrintInfo.PageHeaderRight = Format(cUtils.GetDateTime, "MM-dd-yy hh:mm:ss")
            CPrint.PrintInfo.PageFooter = ""
            CPrint.PrintInfo.PageFooterCenter = ""
            ' \p and \P are replaced by the page number and the page count when rendered, giving
            ' text such as "2 of 5".
            CPrint.PrintInfo.PageFooterRight = "\p of \P"
            CPrint.PrintInfo.ProgressCaption = "Rendering Grid"
            CPrint.PrintInfo.PageSettings.Landscape = True
            CPrint.PrintInfo.PageSettings.Margins = New System.Drawing.Printing.Margins(DefaultNumberOfRowsToGetPerRequest, DefaultNumberOfRowsToGetPerRequest, DefaultNumberOfRowsToGetPerRequest, DefaultNumberOfRowsToGetPerRequest)
            CPrint.PrintInfo.RepeatFixedRows = True
            CPrint.PrintInfo.ShowOptionsDialog = True
            CPrint.PrintPreview()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in PrintTheGrid.", ex)
        Finally
            If prtMgr IsNot Nothing Then
                prtMgr.Close()
                prtMgr.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' mCrntUpdater acts as an ownership slot: only the first updater to begin while it is None
    ''' takes it, and later callers are ignored. For example, Begin(DefineGrid) sets it, a following
    ''' Begin(AddServerDataToGrid) changes nothing, End(AddServerDataToGrid) also changes nothing,
    ''' and End(DefineGrid) returns it to None.
    ''' </summary>
    Public Sub SetBeginUpdate(ByVal Updater As UpdaterListEnum)
        If mCrntUpdater = UpdaterListEnum.None Then mCrntUpdater = Updater
    End Sub
    ''' <summary>
    ''' Only the updater that currently owns the slot can release it. Passing None while the slot is
    ''' free leaves it None.
    ''' </summary>
    Public Sub SetEndUpdate(ByVal Updater As UpdaterListEnum)
        If mCrntUpdater = Updater Then mCrntUpdater = UpdaterListEnum.None
    End Sub
#End Region

#Region "ContextMenu Functions - ON Click"
    ''' <summary>
    ''' mDisposing is set before any other step, so it is already True during the teardown below.
    ''' The cleanup block runs once because of mDisposed, but MyBase.Dispose is called on every
    ''' invocation. Exceptions are shown to the user and are not rethrown.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            mDisposing = True
            If disposing Then GC.SuppressFinalize(Me)
            If Not mDisposed Then
                ' The timer is stopped before it is disposed, so no further ticks reach a grid
                ' that is being torn down.
                clickTimer.Stop() 'Stop the timer!
                clickTimer.Dispose()
                clickTimer = Nothing

                ' Dispose of the Popup Menu and its OnClick hookups.
                If ctxMenuGrid IsNot Nothing Then
                    For MenuItenIndx As Integer = 0 To ctxMenuGrid.Items.Count - 1
                        ' Click handlers are unhooked before the items are cleared, so the menu
                        ' items no longer hold delegates that point back to this grid.
                        RemoveHandler ctxMenuGrid.Items(MenuItenIndx).Click, AddressOf ctxGridMenu_OnClick
                    Next
                    ctxMenuGrid.Items.Clear()
                    RemoveHandler ctxMenuGrid.Opening, AddressOf ctxGridMenu_Popup
                    ctxMenuGrid = Nothing
                End If

                ' Dispose of all of the Rows UserData
                For RowIndx As Integer = 0 To Me.Rows.Count - 1
                    ' Row UserData is released before the row count drops to zero, which removes
                    ' every row.
                    Rows(RowIndx).UserData = Nothing
                Next
                ' Column UserData is handled next, in the same clear-then-remove order used for
                ' the rows.
                Rows.Count = 0
                ' Dispose of all of the Columns UserData ... (DraderexGridColumn)
                For ColIndx As Integer = 0 To Me.Cols.Count - 1
                    ' Only DraderexGridColumn user data is disposed and cleared. Any other
                    ' object in a column's UserData is left in place until the columns are
                    ' removed.
                    If Cols(ColIndx).UserData IsNot Nothing Then
                        If TypeOf (Cols(ColIndx).UserData) Is DraderexGridColumn Then
                            CType(Cols(ColIndx).UserData, DraderexGridColumn).Dispose()
                            Cols(ColIndx).UserData = Nothing
                        End If
                    End If
                Next
                ' Removing all columns also drops any UserData that was not a DraderexGridColumn.
                ' The base Clear with ClearFlags.All then resets what is left of the grid's
                ' contents and styles.
                Cols.Count = 0
                MyBase.Clear(Global.C1.Win.C1FlexGrid.ClearFlags.All)
                If ImageList1 IsNot Nothing Then
                    ImageList1.Dispose()
                    ImageList1 = Nothing
                End If
                oCommon = Nothing
                ' Set only after every step above has succeeded, so an exception partway through
                ' leaves it False and a later Dispose call runs the cleanup again.
                mDisposed = True
            End If
            MyBase.Dispose(disposing)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexGrid:Dispose", ex)
        End Try
    End Sub
#End Region

#Region "Private Functions"

#End Region

End Class

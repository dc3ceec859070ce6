' Stand-in for the PivotCubeX ActiveX control, the OLAP cube grid that the cube viewer shows through
' its Windows Forms wrapper AxPivotCubeXLib.AxPivotCubeX (016). There is no COM or ActiveX hosting
' here, so this managed control is what the wrapper holds. It does for the viewer what the control
' does: loads a cube (CubeLoad), lays it out by its map and shows it as a grid, lets the user move
' dimensions between the dimension, column and row toolbars and show or hide measures, saves and
' loads the map (MapSave, MapLoad), writes the grid to a spreadsheet file (ExportToXLS), hands that
' file to Excel (ExportToExcel), prints it (PrintGrid) and takes its interface texts from a language
' file (LoadLNGFile). It raises the control's OnMapChange to the sinks advised on it. The control's
' file formats belong to its maker: this stand-in reads and writes plain forms of its own
' (CubeData.vb) and a tab separated text as the spreadsheet. It has no chart; TopPanelVisible only
' keeps its value.
Imports System.Drawing.Printing
Imports PivotCubeXLib

''' <summary>The settings of one of the control's toolbars.</summary>
Public Class PivotToolBar
    Public ReadOnly Property Options As New ToolBarOptions
End Class

Public Class ToolBarOptions
    Public ReadOnly Property Settings As New CellDrawing(&HF0F0F0UI)
    Public ReadOnly Property ItemSettings As New CellDrawing(&HE0E0E0UI)
End Class

Public Class PivotCubeXControl
    Inherits UserControl

    Private ReadOnly mSinks As New List(Of IPivotCubeXEvents)
    Private mCube As CubeData
    Private mblnHideEmptyColumns As Boolean
    Private mblnHideEmptyRows As Boolean
    Private ReadOnly mView As GridView
    Private ReadOnly mStrips As New Dictionary(Of PivotToolBar, ToolStrip)
    Private mstrSerialUser As String = ""
    Private mstrSerial As String = ""

    Public Sub New()
        Grid = New PivotGrid(Me)
        mView = New GridView(Grid) With {.Dock = DockStyle.Fill}
        Controls.Add(mView)
        ' Added last so they dock above the grid, in this order from the top.
        For Each bar As PivotToolBar In New PivotToolBar() {RowToolBar, ColToolBar, DimToolBar, MeasureToolBar}
            Dim strip As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
            mStrips(bar) = strip
            Controls.Add(strip)
        Next
        mStrips(DimToolBar).Name = "DimToolBar"
        mStrips(ColToolBar).Name = "ColToolBar"
        mStrips(RowToolBar).Name = "RowToolBar"
        mStrips(MeasureToolBar).Name = "MeasureToolBar"
        BuildToolbars()
    End Sub

    Public ReadOnly Property Grid As PivotGrid
    Public ReadOnly Property MapIntf As New PivotMap
    Public ReadOnly Property DimToolBar As New PivotToolBar
    Public ReadOnly Property ColToolBar As New PivotToolBar
    Public ReadOnly Property RowToolBar As New PivotToolBar
    Public ReadOnly Property MeasureToolBar As New PivotToolBar
    Public Property TopPanelVisible As Boolean = True

    Public Property HideEmptyColumns() As Boolean
        Get
            Return mblnHideEmptyColumns
        End Get
        Set(ByVal value As Boolean)
            mblnHideEmptyColumns = value
            RebuildGrid()
        End Set
    End Property

    Public Property HideEmptyRows() As Boolean
        Get
            Return mblnHideEmptyRows
        End Get
        Set(ByVal value As Boolean)
            mblnHideEmptyRows = value
            RebuildGrid()
        End Set
    End Property

#Region "Events"
    Public Sub Advise(ByVal sink As IPivotCubeXEvents)
        mSinks.Add(sink)
    End Sub

    Public Sub Unadvise(ByVal sink As IPivotCubeXEvents)
        mSinks.Remove(sink)
    End Sub

    Private Sub RaiseMapChange()
        For Each sink As IPivotCubeXEvents In mSinks.ToArray()
            sink.OnMapChange()
        Next
    End Sub
#End Region

#Region "Files"
    Public Sub CubeLoad(ByVal FileName As String)
        Using reader As New StreamReader(FileName)
            mCube = CubeData.Read(reader)
        End Using
        MapIntf.SetDefault(mCube)
        MapChanged()
    End Sub

    Public Sub MapLoad(ByVal FileName As String)
        Using reader As New StreamReader(FileName)
            mCube = MapIntf.Read(reader)
        End Using
        MapChanged()
    End Sub

    Public Sub MapSave(ByVal FileName As String)
        If mCube Is Nothing Then Throw New InvalidOperationException(Language.Text("pvCubeErr7", "You must set FactTableDataSet property!"))
        Using writer As New StreamWriter(FileName, False)
            MapIntf.Write(writer)
            mCube.Write(writer)
        End Using
    End Sub

    Public Sub LoadLNGFile(ByVal FileName As String)
        Language.Load(FileName)
        BuildToolbars()
        RebuildGrid()
    End Sub

    ''' <summary>The registration the host passes; the stand-in keeps it.</summary>
    Public Sub set_Serial(ByVal UserName As String, ByVal p1 As String)
        mstrSerialUser = UserName
        mstrSerial = p1
    End Sub
#End Region

#Region "Map"
    Private Enum Area
        Dimensions
        Columns
        Rows
    End Enum

    Private Sub MoveDimension(ByVal strDimension As String, ByVal toArea As Area)
        MapIntf.RowDimensions.Remove(strDimension)
        MapIntf.ColumnDimensions.Remove(strDimension)
        If toArea = Area.Rows Then MapIntf.RowDimensions.Add(strDimension)
        If toArea = Area.Columns Then MapIntf.ColumnDimensions.Add(strDimension)
        MapChanged()
    End Sub

    Private Sub ToggleMeasure(ByVal strMeasure As String)
        If MapIntf.VisibleMeasures.Contains(strMeasure) Then
            If MapIntf.VisibleMeasures.Count = 1 Then
                MessageBox.Show(Language.Text("pvMapErr2", "One measure always must be visible!"), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                BuildToolbars()
                Exit Sub
            End If
            MapIntf.VisibleMeasures.Remove(strMeasure)
        Else
            ' Measures keep the cube's order.
            MapIntf.VisibleMeasures.Add(strMeasure)
            MapIntf.VisibleMeasures.Sort(Function(a, b) mCube.Measures.IndexOf(a).CompareTo(mCube.Measures.IndexOf(b)))
        End If
        MapChanged()
    End Sub

    Private Sub MapChanged()
        BuildToolbars()
        RebuildGrid()
        RaiseMapChange()
    End Sub

    Friend Sub RebuildGrid()
        If Grid Is Nothing OrElse mView Is Nothing Then Exit Sub
        Grid.Build(mCube, MapIntf, mblnHideEmptyRows, mblnHideEmptyColumns)
        mView.LayoutGrid()
    End Sub

    ''' <summary>Fills the toolbars: a button a dimension where the map has it, a check a measure.</summary>
    Private Sub BuildToolbars()
        Dim captions As New Dictionary(Of PivotToolBar, String) From {
            {DimToolBar, Language.Text("PanelDimsCaption", "Dimensions")}, {ColToolBar, Language.Text("PanelColumnsCaption", "Columns")},
            {RowToolBar, Language.Text("PanelRowsCaption", "Rows")}, {MeasureToolBar, "Measures"}}
        For Each bar As PivotToolBar In mStrips.Keys
            Dim strip As ToolStrip = mStrips(bar)
            strip.Items.Clear()
            strip.BackColor = bar.Options.Settings.BackColor
            strip.Items.Add(New ToolStripLabel(captions(bar) & ":"))
        Next
        If mCube Is Nothing Then Exit Sub
        For Each strDim As String In mCube.Dimensions
            Dim bar As PivotToolBar = If(MapIntf.RowDimensions.Contains(strDim), RowToolBar, If(MapIntf.ColumnDimensions.Contains(strDim), ColToolBar, DimToolBar))
            Dim button As New ToolStripDropDownButton(strDim) With {.Name = strDim, .BackColor = bar.Options.ItemSettings.BackColor}
            For Each target As KeyValuePair(Of Area, PivotToolBar) In New KeyValuePair(Of Area, PivotToolBar)() {
                    New KeyValuePair(Of Area, PivotToolBar)(Area.Rows, RowToolBar), New KeyValuePair(Of Area, PivotToolBar)(Area.Columns, ColToolBar),
                    New KeyValuePair(Of Area, PivotToolBar)(Area.Dimensions, DimToolBar)}
                Dim toArea As Area = target.Key
                Dim item As New ToolStripMenuItem(captions(target.Value)) With {.Name = toArea.ToString(), .Enabled = target.Value IsNot bar}
                AddHandler item.Click, Sub() MoveDimension(strDim, toArea)
                button.DropDownItems.Add(item)
            Next
            mStrips(bar).Items.Add(button)
        Next
        ' Row and column levels keep the map's order.
        SortItems(mStrips(RowToolBar), MapIntf.RowDimensions)
        SortItems(mStrips(ColToolBar), MapIntf.ColumnDimensions)
        For Each strMeasure As String In mCube.Measures
            Dim measure As String = strMeasure
            Dim button As New ToolStripButton(strMeasure) With {.Name = strMeasure, .CheckOnClick = True, .Checked = MapIntf.VisibleMeasures.Contains(strMeasure),
                                                               .BackColor = MeasureToolBar.Options.ItemSettings.BackColor}
            AddHandler button.Click, Sub() ToggleMeasure(measure)
            mStrips(MeasureToolBar).Items.Add(button)
        Next
    End Sub

    Private Shared Sub SortItems(ByVal strip As ToolStrip, ByVal order As List(Of String))
        For Each strDim As String In order
            Dim item As ToolStripItem = strip.Items(strDim)
            strip.Items.Remove(item)
            strip.Items.Add(item)
        Next
    End Sub
#End Region

#Region "Export and print"
    ''' <summary>Writes the grid as a tab separated text, one line a row.</summary>
    Public Sub ExportToXLS(ByVal FileName As String, ByVal ShowProgress As Boolean)
        If Grid.ColumnCount = 0 Then Throw New InvalidOperationException(Language.Text("pvGridExcel2", "Number of columns must be more than 0!"))
        If Grid.RowCount = 0 Then Throw New InvalidOperationException(Language.Text("pvGridExcel3", "Number of rows must be more than 0!"))
        Using writer As New StreamWriter(FileName, False, System.Text.Encoding.UTF8)
            For r As Integer = 0 To Grid.RowCount - 1
                Dim fields(Grid.ColumnCount - 1) As String
                For c As Integer = 0 To Grid.ColumnCount - 1
                    fields(c) = Grid.Cells(c, r)
                Next
                writer.WriteLine(String.Join(vbTab, fields))
            Next
        End Using
    End Sub

    ''' <summary>Writes the grid to a spreadsheet file and opens it in Excel.</summary>
    Public Sub ExportToExcel(ByVal ShowProgress As Boolean)
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "PivotCubeX" & Guid.NewGuid().ToString("N") & ".xls")
        ExportToXLS(strFile, ShowProgress)
        Dim objExcel As Object
        Try
            objExcel = CreateObject("Excel.Application")
        Catch ex As Exception
            MessageBox.Show(Language.Text("pvGridExcel4", "Could not export data to Excel! Check your MS Excel installation"),
                            Language.Text("pvGridExcel0", "Export note"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        objExcel.Workbooks.Open(strFile)
        objExcel.Visible = True
    End Sub

    Public Sub PrintGrid(ByVal LeftMarginMM As Integer, ByVal TopMarginMM As Integer, ByVal RightMarginMM As Integer, ByVal BottomMarginMM As Integer,
                         ByVal Preview As Boolean, ByVal ClearTempFiles As Boolean, ByVal Quality As TxGridPrintQuality, Optional ByVal ShowPrinterSetupDialog As Boolean = False)
        Using doc As New PrintDocument
            doc.DocumentName = "PivotCubeX"
            Dim margins As Margins = doc.DefaultPageSettings.Margins
            ' Millimetres to hundredths of an inch; 0 keeps the printer's margin.
            If LeftMarginMM > 0 Then margins.Left = CInt(LeftMarginMM / 0.254)
            If TopMarginMM > 0 Then margins.Top = CInt(TopMarginMM / 0.254)
            If RightMarginMM > 0 Then margins.Right = CInt(RightMarginMM / 0.254)
            If BottomMarginMM > 0 Then margins.Bottom = CInt(BottomMarginMM / 0.254)
            Dim intNextRow As Integer
            AddHandler doc.BeginPrint, Sub() intNextRow = 0
            AddHandler doc.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                          intNextRow = PrintPage(e, intNextRow, Quality <> TxGridPrintQuality.gpqBlackWite)
                                      End Sub
            If ShowPrinterSetupDialog Then
                Using dlg As New PrintDialog With {.Document = doc}
                    If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                End Using
            End If
            If Preview Then
                Using dlg As New PrintPreviewDialog With {.Document = doc}
                    dlg.ShowDialog(Me)
                End Using
            Else
                doc.Print()
            End If
        End Using
    End Sub

    ''' <summary>Prints the heading rows and as many rows as fit from intRow on; returns the next row.</summary>
    Private Function PrintPage(ByVal e As PrintPageEventArgs, ByVal intRow As Integer, ByVal blnColour As Boolean) As Integer
        Dim intHeadings As Integer = Math.Min(MapIntf.ColumnLevelCount + 2, Grid.RowCount)
        If intRow < intHeadings Then intRow = intHeadings
        Dim widths() As Integer = mView.MeasureColumns(e.Graphics, Font)
        Dim intRowHeight As Integer = CInt(Math.Ceiling(Font.GetHeight(e.Graphics))) + 4
        Dim intFit As Integer = Math.Max(1, e.MarginBounds.Height \ intRowHeight - intHeadings)
        Dim intLast As Integer = Math.Min(Grid.RowCount - 1, intRow + intFit - 1)
        e.Graphics.TranslateTransform(e.MarginBounds.Left, e.MarginBounds.Top)
        Dim y As Integer = mView.DrawRows(e.Graphics, Font, widths, intRowHeight, 0, intHeadings - 1, 0, blnColour)
        mView.DrawRows(e.Graphics, Font, widths, intRowHeight, intRow, intLast, y, blnColour)
        e.HasMorePages = intLast < Grid.RowCount - 1
        Return intLast + 1
    End Function
#End Region
End Class

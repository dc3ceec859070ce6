' Extends a chart control so a host screen can drive it entirely through tab-delimited strings
' written to four write-only properties. ChartDef goes to SetChartDef, which applies display and
' axis settings and records how many series and values the chart holds. SeriesDef then depends on
' those two counts to size the data and fill series titles, colors and points, so a chart
' definition has to be applied before its series definition. XAxisLabels and YAxisLabels fill axis
' labels, and the X-axis label count is checked against the same value count. Parse errors are
' caught inside each parser and passed to GarreFenDlg.ShowError rather than raised to the caller.
' The rest of the class keeps the iDraderexBufferControl properties and adds a two-item print
' menu.
Imports System.ComponentModel
Imports Draderex.Utils

<ToolboxBitmap(GetType(SoltaVel.DRADEREXChart), "Chart.bmp")> _
<LicenseProvider(GetType(ChartFX.WinForms.Chart))> _
Partial Public Class DRADEREXChart
    Implements iDraderexBufferControl

    ''' <summary>
    ''' The designer components are built first, and only then is the custom context menu created
    ''' and attached.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Control Designer.
        InitializeComponent()

        'Initialize chart custom context menu
        mChartCTXMenu = New ContextMenu
        ' CreateContextMenu fills mChartCTXMenu through a With block, so the menu object must
        ' already exist; if this ran before the line above, the call would reach Nothing and the
        ' error would be caught and reported instead.
        CreateContextMenu()

    End Sub

#Region " DRADEREX Custom Members "

    ''' <summary>
    ''' Returned by VersionNumber; SetChartDef never writes to it.
    ''' </summary>
    Private mintInternalVersionNumber As Integer = 1
    ''' <summary>
    ''' Overwritten from field 0 of a chart definition when that field is non-empty; the text is
    ''' converted implicitly, so a non-numeric version raises an error that ends SetChartDef's loop.
    ''' </summary>
    Private mintExternalVersionNumber As Integer = 1
    ''' <summary>
    ''' Series count taken from field 28 of the chart definition, reset to 0 at the start of every
    ''' SetChartDef, and used by SetSeriesDef as the upper bound for series indices.
    ''' </summary>
    Private mintNoOfSeries As Integer = 0
    ''' <summary>
    ''' Points per series from field 29; it fixes the size of each value block in a series
    ''' definition and the largest label count SetAxisLabels accepts for the X axis.
    ''' </summary>
    Private mintNoOfValues As Integer = 0
    ''' <summary>
    ''' Reports the internal number, not the one read from field 0 of a chart definition.
    ''' </summary>
    Public ReadOnly Property VersionNumber() As String
        Get
            Return mintInternalVersionNumber.ToString
        End Get
    End Property

#End Region

#Region " Custom Constants and Enumerations "

    ''' <summary>
    ''' Number of fields in an axis-label string that come before the first label: six reserved
    ''' fields, then color and angle. Field 8 becomes label 0, field 9 becomes label 1, and so on.
    ''' </summary>
    Private Const NoOfNonLabelItems As Integer = 8
    ''' <summary>
    ''' Each member is the zero-based position of a field in the tab-split chart definition, and
    ''' SetChartDef compares its loop index against these values, so renumbering a member changes
    ''' which field drives that setting.
    ''' </summary>
    Private Enum ChartDefIndex
        VersionNumber = 0
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        MenuBarVisibleIndex = 1
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        ToolBarVisibleIndex = 2
        ''' <summary>
        ''' Stored as an Integer - read Gallery enumeration in ChartFX documentation
        ''' </summary>
        ChartTypeIndex = 3
        ''' <summary>
        ''' Anything (read into Titles(0).Text
        ''' </summary>
        ChartTitleIndex = 4
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        ChartBorderVisibleIndex = 5
        ''' <summary>
        ''' Anything (read into XAxis.Title.Text
        ''' </summary>
        XAxisTitleIndex = 6
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        XAxisVisibleIndex = 7
        ''' <summary>
        ''' Stored as an Integer - read AxisFormat enumeration into XAxis.LabelsFormat.Format in ChartFX documentation
        ''' </summary>
        XAxisLabelFormatIndex = 8
        ''' <summary>
        ''' Anything (read into XAxis.LabelsFormat.Decimals
        ''' </summary>
        XAxisLabelDecimalsIndex = 9
        ''' <summary>
        ''' Stored as an Integer - read AxisFormat enumeration into XAxis.DataFormat.Format in ChartFX documentation
        ''' </summary>
        XAxisDataFormatIndex = 10
        ''' <summary>
        ''' Anything (read into XAxis.DataFormat.Decimals
        ''' </summary>
        XAxisDataDecimalsIndex = 11
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        XAxisAutoScaleIndex = 12
        ''' <summary>
        ''' Anything (read into XAxis.ScaleUnit
        ''' </summary>
        XAxisScaleUnitIndex = 13
        ''' <summary>
        ''' Anything (read into XAxis.Min
        ''' </summary>
        XAxisMinimumIndex = 14
        ''' <summary>
        ''' Anything (read into XAxis.Max
        ''' </summary>
        XAxisMaximumIndex = 15
        ''' <summary>
        ''' Anything (read into XAxis.Step
        ''' </summary>
        XAxisStepIndex = 16
        ''' <summary>
        ''' Anything (read into YAxis.Title.Text
        ''' </summary>
        YAxisTitleIndex = 17
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        YAxisVisibleIndex = 18
        ''' <summary>
        ''' Stored as an Integer - read AxisFormat enumeration into YAxis.LabelsFormat.Format in ChartFX documentation
        ''' </summary>
        YAxisLabelFormatIndex = 19
        ''' <summary>
        ''' Anything (read into YAxis.LabelsFormat.Decimals
        ''' </summary>
        YAxisLabelDecimalsIndex = 20
        ''' <summary>
        ''' Stored as an Integer - read AxisFormat enumeration into YAxis.DataFormat.Format in ChartFX documentation
        ''' </summary>
        YAxisDataFormatIndex = 21
        ''' <summary>
        ''' Anything (read into YAxis.DataFormat.Decimals
        ''' </summary>
        YAxisDataDecimalsIndex = 22
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        YAxisAutoScaleIndex = 23
        ''' <summary>
        ''' Anything (read into YAxis.ScaleUnit
        ''' </summary>
        YAxisScaleUnitIndex = 24
        ''' <summary>
        ''' Anything (read into YAxis.Min
        ''' </summary>
        YAxisMinimumIndex = 25
        ''' <summary>
        ''' Anything (read into YAxis.Max
        ''' </summary>
        YAxisMaximumIndex = 26
        ''' <summary>
        ''' Anything (read into YAxis.Step
        ''' </summary>
        YAxisStepIndex = 27
        ''' <summary>
        ''' Any integer value greater than 1; 0 and 1 values are legal but pointless
        ''' </summary>
        NumberOfSeriesIndex = 28
        ''' <summary>
        ''' Any integer value greater than 1; 0 and 1 values are legal but pointless
        ''' </summary>
        NumberOfValuesIndex = 29
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        SeriesLegendBoxVisibleIndex = 30
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        ValuesLegendBoxVisibleIndex = 31
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        DataEditorVisibleIndex = 32
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        PointLabelsVisibleIndex = 33
        ''' <summary>
        ''' Visible (Yes/No)
        ''' </summary>
        Chart3DIndex = 34
        ''' <summary>
        ''' Left/Right/Top/Bottom
        ''' </summary>
        SeriesLegendBoxDockIndex = 35
        ''' <summary>
        ''' Left/Right/Top/Bottom
        ''' </summary>
        ValuesLegendBoxDockIndex = 36
    End Enum
    ''' <summary>
    ''' States of the series parser. Each of the six reserved states takes exactly one field, and
    ''' only once, at the start of the string. After that the parser cycles through SeriesIndex,
    ''' SeriesTitle and SeriesColor, then stays in SeriesValues for as many fields as there are
    ''' values per series.
    ''' </summary>
    Private Enum SeriesDefParseState
        Reserved001 = 0
        Reserved002 = 1
        Reserved003 = 2
        Reserved004 = 3
        Reserved005 = 4
        Reserved006 = 5
        SeriesIndex = 6
        SeriesTitle = 7
        SeriesColor = 8
        SeriesValues = 9
    End Enum
    ''' <summary>
    ''' States of the axis-label parser: six skipped fields, one color, one angle, then Label for
    ''' every remaining field. Once Label is reached the state never changes again.
    ''' </summary>
    Private Enum AxisLabelsParseState
        Reserved001 = 0
        Reserved002 = 1
        Reserved003 = 2
        Reserved004 = 3
        Reserved005 = 4
        Reserved006 = 5
        Color = 6
        Angle = 7
        Label = 8
    End Enum
    ''' <summary>
    ''' Values match the positions of the two items CreateContextMenu adds: 0 for preview and 1 for
    ''' print. ChartCTXClick picks the action by MenuItem.Index.
    ''' </summary>
    Public Enum ChartCTX
        PrintPreview
        PrintDialog
    End Enum
#End Region

#Region " Custom Members "

    ''' <summary>
    ''' Applies the chart settings from a tab-delimited definition.
    ''' </summary>
    Private Sub SetChartDef(ByVal strDef As String)
        'Format:
        '   Version #<Tab>menu bar visible<Tab>row 2 visible<Tab>gallery #<Tab>chart title<Tab>bottom lines visible<Tab>x-axis title<Tab>x-axis visible<Tab>x-axis label format<Tab>
        '   x-axis label decimal digits<Tab>()<Tab>x-axis data decimal digits<Tab>x-axis autoscale<Tab>x-axis scale unit<Tab>
        '   x-axis min<Tab>x-axis max<Tab>x-axis step<Tab>y-axis title<Tab>y-axis visible<Tab>y-axis label format<Tab>
        '   y-axis label decimal digits<Tab>()<Tab>y-axis data format<Tab>y-axis data decimal digits<Tab>y-axis autoscale<Tab>y-axis scale unit<Tab>
        '   y-axis min<Tab>y-axis max<Tab>y-axis step<Tab># of series<Tab># of values<Tab>legend visible<Tab>data editor visible

        Dim strColors() As String
        ' Loop counter that also serves as the field position compared against ChartDefIndex.
        Dim intIndex As Integer
        ' Scratch result shared by the title and border cases.
        Dim blnResult As Boolean

        Dim objNewTitle As ChartFX.WinForms.TitleDockable

        ' One Try covers the whole loop. The first field that fails to convert stops every field
        ' after it, while settings from earlier fields stay applied.
        Try
            'Clear prior series definition info
            Me.Data.Clear()
            ' Counts are zeroed before parsing. A definition that leaves fields 28 or 29 out or
            ' empty therefore leaves SeriesDef with no series, and any series index it then reads
            ' is out of range.
            mintNoOfSeries = 0
            mintNoOfValues = 0

            ' ForceZero is turned off on both axes on every call, before any field is read; no
            ' field of the definition turns it back on.
            Me.AxisX.ForceZero = False
            Me.AxisY.ForceZero = False
            ' An empty definition stops here, after the data and counts have already been cleared.
            If Not strDef.Equals(String.Empty) Then
                ' Split keeps empty fields, so two adjacent tabs still take up a position. For
                ' most settings an empty field is how the caller leaves the current value
                ' unchanged.
                strColors = strDef.Split(ControlChars.Tab)
                If strColors.Length > 0 Then
                    'Clear out border setting #5 if it is set so the chart spreads to the border.
                    'Later entries in the array of settings will re-apply the favored settings.
                    Me.Border.Color = Nothing
                    ' Fields are handled in ascending order, and the axis limits depend on it: the
                    ' AutoScale flag at 12 or 23 is applied before the limits at 14-15 or 25-26
                    ' are checked against it. A position with no matching Case passes through the
                    ' Select without effect.
                    For intIndex = 0 To strColors.Length - 1
                        ' Each field is trimmed in place, so " y " counts as Y and a field of only
                        ' spaces counts as empty.
                        strColors(intIndex) = strColors(intIndex).Trim()
                        Select Case intIndex
                            Case ChartDefIndex.VersionNumber
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Implicit string-to-Integer conversion, allowed only because
                                    ' strict typing is off for this file.
                                    mintExternalVersionNumber = strColors(intIndex)
                                End If
                            Case ChartDefIndex.MenuBarVisibleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' The comparison ignores case: "Y" or "y" shows the bar, any
                                    ' other non-empty text such as "N" hides it, and an empty
                                    ' field leaves it as it was. Every visibility flag below
                                    ' follows the same rule.
                                    Me.MenuBar.Visible = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.ToolBarVisibleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.ToolBar.Visible = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.ChartTypeIndex
                                ' The field has to hold the numeric Gallery value, as the
                                ' ChartTypeIndex note says; text that cannot convert ends the loop
                                ' through the Catch.
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Line, Curve, Bar, HorizontalBar, StackedBar, StackedHorizontalBar, 
                                    ' Pie, Scatter, Bubble, HiLoOpenClose, Area, OverlappedArea, StackedArea, 
                                    ' StockBar, StockCandleStick, StockHLC, Stock
                                    Me.Gallery = CType(strColors(intIndex), ChartFX.WinForms.Gallery)
                                End If
                            Case ChartDefIndex.ChartTitleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Only the first title is managed. With no titles a new one is
                                    ' added; otherwise Titles(0) gets the new text and any further
                                    ' titles are left untouched.
                                    blnResult = (Me.Titles.Count = 0)
                                    If blnResult Then
                                        objNewTitle = New ChartFX.WinForms.TitleDockable(strColors(intIndex))
                                        Me.Titles.Add(objNewTitle)
                                    Else
                                        Me.Titles(0).Text = strColors(intIndex)
                                    End If
                                End If
                            Case ChartDefIndex.ChartBorderVisibleIndex
                                blnResult = (strColors(intIndex).ToUpper = "Y")
                                If blnResult Then
                                End If
                            Case ChartDefIndex.XAxisTitleIndex
                                ' Unlike most fields, the axis title has no empty check, so an
                                ' empty field 6 clears the X-axis title.
                                Me.AxisX.Title.Text = strColors(intIndex)
                            Case ChartDefIndex.XAxisVisibleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisX.Visible = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.XAxisLabelFormatIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    'To assign the format, you need an AxisFormat value from the integer you read in.
                                    Me.AxisX.LabelsFormat.Format = CType(strColors(intIndex), ChartFX.WinForms.AxisFormat)
                                End If
                            Case ChartDefIndex.XAxisLabelDecimalsIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Converted to Integer; "2", for example, gives labels two
                                    ' decimal places.
                                    Me.AxisX.LabelsFormat.Decimals = CType(strColors(intIndex), Integer)
                                End If
                            Case ChartDefIndex.XAxisDataFormatIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    'To assign the format, you need an AxisFormat value from the integer you read in.
                                    Me.AxisX.DataFormat.Format = CType(strColors(intIndex), ChartFX.WinForms.AxisFormat)
                                End If
                            Case ChartDefIndex.XAxisDataDecimalsIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisX.DataFormat.Decimals = CType(strColors(intIndex), Integer)
                                End If
                            Case ChartDefIndex.XAxisAutoScaleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' The AutoScale value set here decides whether fields 14 and
                                    ' 15 are applied later in the same pass.
                                    Me.AxisX.AutoScale = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.XAxisScaleUnitIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Single conversion from text follows the current culture, so
                                    ' the decimal separator depends on the machine's settings.
                                    Me.AxisX.ScaleUnit = CType(strColors(intIndex), Single)
                                End If
                            Case ChartDefIndex.XAxisMinimumIndex
                                'When autoscale = "Y", the min will be set on calculation in the control.
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Example: "N" at field 12 and "10" at field 14 sets Min to
                                    ' 10. With "Y" at 12, or with 12 empty while AutoScale was
                                    ' already on, the 10 is ignored.
                                    If Not Me.AxisX.AutoScale Then
                                        Me.AxisX.Min = CType(strColors(intIndex), Double)
                                    End If
                                End If
                            Case ChartDefIndex.XAxisMaximumIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    If Not Me.AxisX.AutoScale Then
                                        Me.AxisX.Max = CType(strColors(intIndex), Double)
                                    End If
                                End If
                            Case ChartDefIndex.XAxisStepIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Step is applied whatever the AutoScale state, unlike Min and
                                    ' Max.
                                    Me.AxisX.Step = CType(strColors(intIndex), Double)
                                End If
                            Case ChartDefIndex.YAxisTitleIndex
                                ' As on the X axis, an empty field 17 clears the Y-axis title.
                                Me.AxisY.Title.Text = strColors(intIndex)
                            Case ChartDefIndex.YAxisVisibleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisY.Visible = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.YAxisLabelFormatIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisY.LabelsFormat.Format = CType(strColors(intIndex), ChartFX.WinForms.AxisFormat)
                                End If
                            Case ChartDefIndex.YAxisLabelDecimalsIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisY.LabelsFormat.Decimals = CType(strColors(intIndex), Integer)
                                End If
                            Case ChartDefIndex.YAxisDataFormatIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisY.DataFormat.Format = CType(strColors(intIndex), ChartFX.WinForms.AxisFormat)
                                End If
                            Case ChartDefIndex.YAxisDataDecimalsIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisY.DataFormat.Decimals = CType(strColors(intIndex), Integer)
                                End If
                            Case ChartDefIndex.YAxisAutoScaleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisY.AutoScale = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.YAxisScaleUnitIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisY.ScaleUnit = CType(strColors(intIndex), Single)
                                End If
                            Case ChartDefIndex.YAxisMinimumIndex
                                'When autoscale = "Y", the min will be set on calculation in the control.
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Same rule as the X axis, keyed to the AutoScale value from
                                    ' field 23.
                                    If Not Me.AxisY.AutoScale Then
                                        Me.AxisY.Min = CType(strColors(intIndex), Double)
                                    End If
                                End If
                            Case ChartDefIndex.YAxisMaximumIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    If Not Me.AxisY.AutoScale Then
                                        Me.AxisY.Max = CType(strColors(intIndex), Double)
                                    End If
                                End If
                            Case ChartDefIndex.YAxisStepIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AxisY.Step = CType(strColors(intIndex), Double)
                                End If
                            Case ChartDefIndex.NumberOfSeriesIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' A field of "3" lets SeriesDef accept series indices 1 to 3.
                                    mintNoOfSeries = CType(strColors(intIndex), Integer)
                                End If
                            Case ChartDefIndex.NumberOfValuesIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Sets both how many value fields SeriesDef reads per series
                                    ' and the maximum number of X-axis labels.
                                    mintNoOfValues = CType(strColors(intIndex), Integer)
                                End If
                            Case ChartDefIndex.SeriesLegendBoxVisibleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Field 30 controls Me.LegendBox under the Y/N rule.
                                    Me.LegendBox.Visible = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.DataEditorVisibleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' The data grid follows the same Y/N rule.
                                    Me.DataGrid.Visible = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.PointLabelsVisibleIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    Me.AllSeries.PointLabels.Visible = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            Case ChartDefIndex.Chart3DIndex
                                If Not strColors(intIndex).Equals(String.Empty) Then
                                    ' Field 34 turns the 3D view on or off under the Y/N rule.
                                    Me.View3D.Enabled = IIf(strColors(intIndex).ToUpper = "Y", True, False)
                                End If
                            ' The raw text is passed on even when it is empty; SetLegendBoxDocked
                            ' itself ignores empty and unrecognized values.
                            Case ChartDefIndex.SeriesLegendBoxDockIndex
                                'Dock area of Series LegendBox
                                SetLegendBoxDocked(Me.LegendBox, strColors(intIndex))
                        End Select
                    Next intIndex
                End If
            End If
        Catch objException As Exception
            ' Errors are reported here rather than raised, so the ChartDef setter returns normally
            ' even after a partial apply.
            GarreFenDlg.ShowError("An error occurred in DRADEREXChart.SetChartDef", objException)
        End Try

    End Sub

    ''' <summary>
    ''' Sets series titles, colors and values.
    ''' </summary>
    Private Sub SetSeriesDef(ByVal strDef As String)
        ' Position within the current series' value block. -1 means no value has been read yet,
        ' and it goes back to -1 after the last value of each series.
        Dim intSeriesValueIndex As Integer = -1
        ' intSeriesIndex holds the one-based number of the series being read; intMultiPlier is the
        ' field position in the split string.
        Dim intSeriesIndex As Integer = 0, intMultiPlier As Integer
        ' Starting at Reserved001 means the first six fields are skipped.
        Dim intSeriesDefStep As SeriesDefParseState = SeriesDefParseState.Reserved001
        Dim strSeries() As String, strCoords() As String
        ' Declared here rather than in the Catch, because Catch objException below reuses this
        ' variable and the Finally block checks it to tell whether an error was already caught.
        Dim objException As Exception
        Try
            If Not strDef.Equals(String.Empty) Then
                strSeries = strDef.Split(ControlChars.Tab)
                If strSeries.Length > 0 Then
                    For intMultiPlier = 0 To strSeries.Length - 1
                        strSeries(intMultiPlier) = strSeries(intMultiPlier).Trim()
                        ' Worked layout with 2 series and 3 values: fields 0-5 are reserved, 6 is
                        ' "1", 7 a title, 8 "255;0;0", 9-11 values, then 12 is "2", 13 a title, 14
                        ' a color and 15-17 values, 18 fields in all. Any further fields start
                        ' another block at SeriesIndex.
                        Select Case intSeriesDefStep

                            Case SeriesDefParseState.Reserved001
                                intSeriesDefStep = SeriesDefParseState.Reserved002

                            Case SeriesDefParseState.Reserved002
                                intSeriesDefStep = SeriesDefParseState.Reserved003

                            Case SeriesDefParseState.Reserved003
                                intSeriesDefStep = SeriesDefParseState.Reserved004

                            Case SeriesDefParseState.Reserved004
                                intSeriesDefStep = SeriesDefParseState.Reserved005

                            Case SeriesDefParseState.Reserved005
                                intSeriesDefStep = SeriesDefParseState.Reserved006

                            Case SeriesDefParseState.Reserved006
                                intSeriesDefStep = SeriesDefParseState.SeriesIndex

                            Case SeriesDefParseState.SeriesIndex                        'Series Index
                                ' CInt throws on non-numeric text; the Catch then reports it and
                                ' parsing stops.
                                intSeriesIndex = CInt(strSeries(intMultiPlier))
                                'Error checking
                                If intSeriesIndex < 1 Or intSeriesIndex > mintNoOfSeries Then
                                    ' Valid indices run from 1 to the mintNoOfSeries set by the
                                    ' last ChartDef. With that count at 0 every index is rejected,
                                    ' which is why ChartDef must come first.
                                    Throw New Exception("DRADEREX internal error: ""SeriesDef"" property -- series index out of range.")
                                ElseIf intSeriesIndex = 1 Then                                      'If series 1, then make sure you initialize the series/value collection
                                    ' Series and point counts are set only when index 1 is read,
                                    ' so the block for series 1 is expected to come before the
                                    ' others in the string.
                                    If Me.Gallery = ChartFX.WinForms.Gallery.Lines Then
                                        Me.Data.Series = mintNoOfSeries
                                        Me.Data.Points = mintNoOfValues
                                    End If
                                    Me.Data.Series = mintNoOfSeries                                 'otherwise when you set the series/value collection, CFX2 resets the X,Y values...
                                    Me.Data.Points = mintNoOfValues                                 '... to 0 everytime a new series is created, which is not good
                                    ' Records that the data was sized in this call; together with
                                    ' mblnCloseDataRequired it gates the rescale in the Finally
                                    ' block.
                                    mblnOpenData = True
                                End If

                                ' Reaching the last series after sizing requests the Finally step.
                                ' Example with 3 series: reading index 3 after index 1 sets the
                                ' flag. Reading only index 3 does not, unless mblnOpenData was
                                ' left True by an earlier call that never reached its last series.
                                If intSeriesIndex = mintNoOfSeries Then
                                    If mblnOpenData Then
                                        mblnCloseDataRequired = True
                                    End If
                                End If
                                intSeriesDefStep = SeriesDefParseState.SeriesTitle

                            Case SeriesDefParseState.SeriesTitle                        'Series Title
                                ' Chart series are zero-based, hence the minus one.
                                Me.Series(intSeriesIndex - 1).Text = strSeries(intMultiPlier)
                                intSeriesDefStep = SeriesDefParseState.SeriesColor

                            Case SeriesDefParseState.SeriesColor                        'Series Color
                                ' The color is passed ByRef, so the parsed value is written back
                                ' to the series' Color property. A field without exactly three
                                ' parts leaves the color unchanged.
                                Me.SetColorByRGBDelimitedString(strSeries(intMultiPlier), Me.Series(intSeriesIndex - 1).Color)
                                intSeriesDefStep = SeriesDefParseState.SeriesValues

                            Case SeriesDefParseState.SeriesValues                       'Series X and Y Values
                                ' The counter advances for every value field, empty ones included.
                                ' An empty field keeps that point's current value but still uses
                                ' up a slot.
                                intSeriesValueIndex += 1
                                If Not strSeries(intMultiPlier).Equals(String.Empty) Then
                                    ' This guards only the writes; the block still ends when the
                                    ' counter reaches mintNoOfValues - 1.
                                    If intSeriesValueIndex < mintNoOfValues Then
                                        If Me.Gallery = ChartFX.WinForms.Gallery.Lines Then
                                            ' Line charts take "x;y" pairs: "2.5;7" sets X to 2.5
                                            ' and Y to 7 for this point. Other galleries take a
                                            ' single Y per field, so "2.5;7" there fails the
                                            ' Single conversion and is reported.
                                            strCoords = strSeries(intMultiPlier).Split(";")
                                            If strCoords.Length <> 2 Then
                                                Throw New Exception("DRADEREX internal error: ""SeriesDef"" property -- X and Y values were expected but not received.")
                                            End If
                                            Me.Data.X(intSeriesIndex - 1, intSeriesValueIndex) = CType(strCoords(0), Single)
                                            Me.Data.Y(intSeriesIndex - 1, intSeriesValueIndex) = CType(strCoords(1), Single)
                                        Else
                                            Me.Data.Y(intSeriesIndex - 1, intSeriesValueIndex) = CType(strSeries(intMultiPlier), Single)
                                        End If
                                    End If
                                End If
                                ' After the last value of a block, the next field is read as a
                                ' series index. Example with 3 values: counters 0, 1 and 2 are
                                ' read, and at 2 the state returns to SeriesIndex.
                                If intSeriesValueIndex = mintNoOfValues - 1 Then
                                    intSeriesDefStep = SeriesDefParseState.SeriesIndex
                                    intSeriesValueIndex = -1
                                End If

                        End Select
                    Next intMultiPlier
                End If
            End If
        Catch objException
            ' A caught error lands in the local declared above, which the Finally block then
            ' checks.
            GarreFenDlg.ShowError("An error occurred in DRADEREXChart.SetSeriesDef", objException)
        Finally
            Try
                ' Runs whether or not parsing failed, so data already written is still rescaled
                ' once the last series has been reached.
                If mblnCloseDataRequired Then
                    mblnOpenData = False
                    mblnCloseDataRequired = False
                    If Me.Gallery = ChartFX.WinForms.Gallery.Lines Then
                    End If
                    ' Both axes go back to LogBase 0 before RecalculateScale recomputes them from
                    ' the new data.
                    Me.AxisX.LogBase = 0
                    Me.AxisY.LogBase = 0
                    Me.RecalculateScale()
                End If
            Catch ex As Exception
                ' A failure in this step is reported only when parsing itself succeeded, so one
                ' call shows at most one error.
                If IsNothing(objException) Then
                    GarreFenDlg.ShowError("An error occurred in DRADEREXChart.SetSeriesDef", ex)
                End If
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Fills the labels of the given axis from a tab-delimited string: six reserved fields, a color
    ''' as "r;g;b", an angle, then one label per field. An empty string blanks every existing label
    ''' instead.
    ''' </summary>
    Private Sub SetAxisLabels(ByVal axis As ChartFX.WinForms.Axis, ByVal strDef As String)
        Dim intMultiPlier As Integer
        Dim intLabelsParseStep As AxisLabelsParseState = AxisLabelsParseState.Reserved001
        Dim strLabels() As String
        Dim objException As Exception
        Try
            ' Empty input means reset: each label slot is set to an empty string rather than
            ' removed, so Labels.Count stays the same.
            If strDef.Equals(String.Empty) Then
                'Clear out all custom X axis labels
                For intMultiPlier = 0 To axis.Labels.Count - 1
                    axis.Labels.Item(intMultiPlier) = String.Empty
                Next intMultiPlier
            Else
                strLabels = strDef.Split(ControlChars.Tab)
                If strLabels.Length > 0 Then
                    ' The count check applies only to the X axis, found by reference comparison
                    ' with Me.AxisX. Example with 5 values: 13 fields give 5 labels and pass, 14
                    ' fields give 6 and throw, and fewer labels than values also pass.
                    If axis Is Me.AxisX Then
                        If strLabels.Length - NoOfNonLabelItems > mintNoOfValues Then
                            Throw New Exception("DRADEREX internal error: ""SetAxisLabels"" property -- the # of labels must be equal to the # of values.")
                        End If
                    End If
                    For intMultiPlier = 0 To strLabels.Length - 1
                        strLabels(intMultiPlier) = strLabels(intMultiPlier).Trim()
                        Select Case intLabelsParseStep

                            Case AxisLabelsParseState.Reserved001
                                intLabelsParseStep = AxisLabelsParseState.Reserved002

                            Case AxisLabelsParseState.Reserved002
                                intLabelsParseStep = AxisLabelsParseState.Reserved003

                            Case AxisLabelsParseState.Reserved003
                                intLabelsParseStep = AxisLabelsParseState.Reserved004

                            Case AxisLabelsParseState.Reserved004
                                intLabelsParseStep = AxisLabelsParseState.Reserved005

                            Case AxisLabelsParseState.Reserved005
                                intLabelsParseStep = AxisLabelsParseState.Reserved006

                            Case AxisLabelsParseState.Reserved006
                                intLabelsParseStep = AxisLabelsParseState.Color

                            Case AxisLabelsParseState.Color                      'Color
                                ' One color covers the whole axis text, not single labels. It is
                                ' passed ByRef, so the parsed value is written back to TextColor.
                                Me.SetColorByRGBDelimitedString(strLabels(intMultiPlier), axis.TextColor)
                                intLabelsParseStep = AxisLabelsParseState.Angle

                            Case AxisLabelsParseState.Angle                      'Angle
                                If Not strLabels(intMultiPlier).Equals(String.Empty) Then
                                    ' The angle converts to Short; an empty field keeps the
                                    ' current angle.
                                    axis.LabelAngle = CType(strLabels(intMultiPlier), Short)
                                End If
                                intLabelsParseStep = AxisLabelsParseState.Label

                            Case AxisLabelsParseState.Label                      'Labels
                                If Not strLabels(intMultiPlier).Equals(String.Empty) Then
                                    ' The label index is the field position minus 8, so field 8
                                    ' fills label 0. An empty field leaves that label's existing
                                    ' text in place instead of clearing it.
                                    axis.Labels.Item(intMultiPlier - NoOfNonLabelItems) = strLabels(intMultiPlier)
                                End If

                        End Select
                    Next intMultiPlier
                End If
            End If
        Catch objException
            GarreFenDlg.ShowError("An error occurred in DRADEREXChart.SetAxisLabels", objException)
        End Try

    End Sub

    ''' <summary>
    ''' Parses "r;g;b" into an opaque color and writes it through the ByRef parameter: "255;128;0"
    ''' gives red 255, green 128, blue 0. Fewer or more than three parts leave the color unchanged.
    ''' A non-numeric part, or a component outside 0-255, throws inside this method and is reported
    ''' here, so the caller's parse goes on with its next field.
    ''' </summary>
    Private Sub SetColorByRGBDelimitedString(ByVal strColorRGB As String, ByRef c As System.Drawing.Color)
        'Parses RGB values delimited by semicolons
        Dim strValues() As String
        Try
            strValues = strColorRGB.Split(";")
            If strValues.Length = 3 Then
                c = System.Drawing.Color.FromArgb(CInt(strValues(0)), CInt(strValues(1)), CInt(strValues(2)))
            End If
        Catch objException As Exception
            GarreFenDlg.ShowError("An error occurred in DRADEREXChart.SetColorByRGBDelimitedString", objException)
        End Try

    End Sub

    ''' <summary>
    ''' Maps a side name, in any case, to the legend box's dock area. Empty text, or text such as
    ''' "center" that matches no Case, leaves the current dock unchanged.
    ''' </summary>
    Private Sub SetLegendBoxDocked(ByVal lb As ChartFX.WinForms.LegendBox, ByVal strDocked As String)
        Try
            If Not strDocked.Equals(String.Empty) Then
                Select Case strDocked.ToUpper
                    Case "TOP"
                        lb.Dock = ChartFX.WinForms.DockArea.Top
                    Case "BOTTOM"
                        lb.Dock = ChartFX.WinForms.DockArea.Bottom
                    Case "LEFT"
                        lb.Dock = ChartFX.WinForms.DockArea.Left
                    Case "RIGHT"
                        lb.Dock = ChartFX.WinForms.DockArea.Right
                End Select
                '0 = Left
                '1 = Top
                '2 = Right
                '3 = Bottom
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DRADEREXChart.SetLegendBoxDocked", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set when SeriesDef has sized the data and then reached the last series; cleared together
    ''' with mblnOpenData in SetSeriesDef's Finally block.
    ''' </summary>
    Private mblnCloseDataRequired As Boolean = False
    ''' <summary>
    ''' True from the moment series 1 sizes the data until the Finally step after the last series
    ''' runs.
    ''' </summary>
    Private mblnOpenData As Boolean = False
    ''' <summary>
    ''' Backing field for draderexInBuffer; starts as True.
    ''' </summary>
    Private mInBuffer As Boolean = True
    ''' <summary>
    ''' Created in the constructor and attached as this control's ContextMenu by CreateContextMenu.
    ''' </summary>
    Private mChartCTXMenu As ContextMenu

    'Context Menu
    Private Sub CreateContextMenu()
        Try
            With mChartCTXMenu
                ' The chart's own ContextMenus setting is turned off before the custom menu is
                ' attached.
                Me.ContextMenus = False
                ' Both items share one handler, which tells them apart by position, so the order
                ' they are added in fixes which action each one runs.
                .MenuItems.Add(New MenuItem("Print Preview", AddressOf Me.ChartCTXClick))
                ' MergeType and MergeOrder matter only when this menu is merged into another, as
                ' MergeToMainMenuViewMenu does; order 2 puts preview ahead of print at 3.
                .MenuItems.Item(0).MergeType = MenuMerge.Add
                .MenuItems.Item(0).MergeOrder = 2

                .MenuItems.Add(New MenuItem("Print Chart", AddressOf Me.ChartCTXClick))
                .MenuItems.Item(1).MergeType = MenuMerge.Add
                .MenuItems.Item(1).MergeOrder = 3
            End With
            Me.ContextMenu = mChartCTXMenu

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CreateContextMenu.", ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Merges the given items into the first top-level item of cUtils.MdiMainForm's menu whose text
    ''' contains "View", case-sensitive. If no item matches, nothing is merged; a missing form or
    ''' menu raises an error that the Catch reports.
    ''' </summary>
    Private Sub MergeToMainMenuViewMenu(ByVal MenuItemsToMerge As System.Windows.Forms.Menu)
        Dim MenuToMergeTo As MenuItem
        Try
            For Each MenuToMergeTo In cUtils.MdiMainForm.Menu.MenuItems
                If MenuToMergeTo.Text.IndexOf("View") > -1 Then
                    MenuToMergeTo.MergeMenu(MenuItemsToMerge)
                    Exit For
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in MergeToMainMenuViewMenu.", ex)
        Finally

        End Try

    End Sub

    'Context Menu Event Handler
    Private Sub ChartCTXClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Chart Printing Code
            Me.Printer.Orientation = ChartFX.WinForms.PageOrientation.Landscape

            ' Landscape is set before either action runs. The sender is cast to MenuItem, so this
            ' handler serves only menu items: Index 0 is the first item added, Print Preview, and
            ' 1 is Print Chart.
            Select Case CType(sender, MenuItem).Index

                Case 0
                    Me.Printer.PrintPreview()
                Case 1
                    ' The chart prints only when the print dialog returns OK.
                    If Me.Printer.PrintDialog = Windows.Forms.DialogResult.OK Then
                        Me.Printer.Print()
                    End If
            End Select

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ChartCTXClick.", ex)
        Finally

        End Try
    End Sub

#End Region

#Region " DRADEREX Standard Properties "

    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property ChartDef() As String
        Set(ByVal Value As String)
            Dim strCheckForNull As String
            ' Nothing becomes empty, which still clears the data and series counts in SetChartDef;
            ' any other text is trimmed before parsing.
            If IsNothing(Value) Then
                strCheckForNull = String.Empty
            Else
                strCheckForNull = Value.Trim
            End If
            SetChartDef(strCheckForNull)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property SeriesDef() As String
        Set(ByVal Value As String)
            ' Nothing or empty is ignored entirely, so existing series data stays. Unlike
            ' ChartDef, an empty value here clears nothing.
            If Not IsNothing(Value) Then
                If Not Value.Equals(String.Empty) Then
                    SetSeriesDef(Value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property XAxisLabels() As String
        Set(ByVal Value As String)
            ' Nothing is ignored, but an empty string still reaches SetAxisLabels and blanks every
            ' X-axis label.
            If Not IsNothing(Value) Then
                SetAxisLabels(Me.AxisX, Value)
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property YAxisLabels() As String
        Set(ByVal Value As String)
            ' Same rule as XAxisLabels, applied to the Y axis, except that SetAxisLabels makes no
            ' count check for this axis.
            If Not IsNothing(Value) Then
                SetAxisLabels(Me.AxisY, Value)
            End If
        End Set
    End Property

#End Region

#Region " BufferControl Interface "

    Private mblnProgrammaticChange As Boolean = False

    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property
    Private mColumn As Integer

    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    Private mName As String

    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property
    Private mNumber As Integer

    ''' <summary>
    ''' Browsable(False) hides the property from the property grid, while
    ''' DesignerSerializationVisibility.Visible still has the designer write it into form code. That
    ''' is how the bounds recorded at design time below carry over to run time.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property draderexOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property
    Private mOriginalDimensions As System.Drawing.Rectangle

    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property
    Private mRow As Integer

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
    End Sub

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)

        ' Bounds are copied only in design mode, on every move, so the stored rectangle follows
        ' the last layout in the designer and run-time movement leaves it alone.
        If Me.DesignMode Then
            mOriginalDimensions.X = Me.Left
            mOriginalDimensions.Y = Me.Top
            mOriginalDimensions.Width = Me.Width
            mOriginalDimensions.Height = Me.Height
        End If

    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        ' Same capture as OnLocationChanged, so a move or a resize each refresh all four values.
        If Me.DesignMode Then
            mOriginalDimensions.X = Me.Left
            mOriginalDimensions.Y = Me.Top
            mOriginalDimensions.Width = Me.Width
            mOriginalDimensions.Height = Me.Height
        End If

    End Sub

    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnterField = Value
        End Set
    End Property
    Protected mAutoEnterField As Boolean

    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            mEnhancement = Value
            ' At design time the value is also copied to draderexOriginalEnhancement; at run time
            ' only the current value changes.
            If Me.DesignMode Then
                draderexOriginalEnhancement = Value
            End If
        End Set
    End Property
    Private mEnhancement As String

    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property
    Private mFieldPosition As Integer

    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal Value As String)
            mTextBuffer = Value
            mblnProgrammaticChange = True

            mblnProgrammaticChange = False
        End Set
    End Property
    Protected mTextBuffer As String

    Public Overridable Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
            If Me.DesignMode Then
            End If
        End Set
    End Property
    Protected mLength As Integer

    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property

    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property
    Protected mFieldChanged As Boolean

    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property
    Private mHasError As Boolean

    Private mKeyableScreens As String
    <System.ComponentModel.Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property


    Public Property draderexReadonly() As Boolean
        Get
            Return mReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mReadOnly = Value
            ' Same design-time copying as draderexEnhancement, into draderexOriginalReadOnlyState.
            If Me.DesignMode Then
                draderexOriginalReadOnlyState = Value
            End If
        End Set
    End Property
    Private mReadOnly As Boolean

    <System.ComponentModel.Browsable(False)> Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property
    Private mOriginalEnhancement As String

    <System.ComponentModel.Browsable(False)> Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property
    Private mOriginalReadOnlyState As Boolean

    ''' <summary>
    ''' The designer omits this property from the form's code when it equals N.
    ''' </summary>
    <System.ComponentModel.Browsable(True), System.ComponentModel.DefaultValue(iDraderexBufferControl.buffCtlState.N)> Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mDraderexControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mDraderexControlState = Value
        End Set
    End Property
    Private mDraderexControlState As iDraderexBufferControl.buffCtlState

    ' Process Control Event
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    Public Property draderexDataSource() As String
        Get
            Return mDraderexDataSource
        End Get
        Set(ByVal Value As String)
            mDraderexDataSource = Value
        End Set
    End Property
    Private mDraderexDataSource As String

    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property
    Private mErrorString As String

    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property
    Private mFieldType As Main.draderexFieldTypes

    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal Value As Integer)
            mMaxLength = Value
        End Set
    End Property
    Private mMaxLength As Integer

    ''' <summary>
    ''' Always returns True, so this control never fails validation.
    ''' </summary>
    Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        Return True
    End Function

#End Region


End Class

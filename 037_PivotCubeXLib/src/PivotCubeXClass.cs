/*
 * Declares managed views of a COM pivot-cube control so that .NET code can drive it through the
 * runtime's interop layer. IxDimensionItem exposes the settings of one dimension as dispatch
 * properties, and PivotCubeXClass exposes the control's methods and event accessors. Every member
 * is an InternalCall extern, so no state is kept on the managed side: each read, write or call
 * passes straight to the COM object. Arguments are converted as their MarshalAs attributes say,
 * for example strings to BSTR and enum values to 32-bit integers. The declarations themselves
 * impose no call order.
 */
namespace PivotCubeXLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// Each member carries a DispId, and that number, not its place in the interface, is what the
    /// COM object uses to find the member. Renumbering or reusing an id here would silently bind to
    /// a different property. The Guid must match the interface identity the control registers, or
    /// the cast to this interface fails at run time.
    /// </summary>
    [TypeLibType(((short) 4160))]
    [Guid("2281B4AD-D518-4D75-8D68-AE039AD3FD4D")]
    [ComImport]
    public interface IxDimensionItem
    {
        /// <summary>
        /// Strings cross as BSTR in both directions. A getter's returned string is built from the
        /// control's BSTR, and a setter's argument is converted to a BSTR for the call.
        /// </summary>
        [DispId(0xc9)] string AliasName { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// VariantBool marks the setter's argument as a COM VARIANT_BOOL, a 16-bit value where true
        /// is -1, rather than a 4-byte Win32 BOOL. Using the wrong bool form would pass a value the
        /// control may misread.
        /// </summary>
        [DispId(0xca)] bool Enabled { [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.VariantBool)] [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Only a getter is declared here, so managed code cannot assign FieldName through this
        /// interface, unlike the neighbouring name properties that declare both accessors.
        /// </summary>
        [DispId(0xcb)] string FieldName { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0xcc)] string NullName { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)] set; }
        [DispId(0xcd)] string UnknownName { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xcd), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)] set; }
        /// <summary>
        /// The enum setter is marshaled as I4, so the numeric value of each TxSortType member is
        /// what reaches the control. Reordering or renumbering the enum's members would change what
        /// the control receives.
        /// </summary>
        [DispId(0xce)] TxSortType Sorting { [DispId(0xce), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.I4)] [DispId(0xce), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0xcf)] TxWrapType WrapTo { [DispId(0xcf), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.I4)] [DispId(0xcf), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0xd0)] string DisplayName { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd0)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd0)] set; }
        [DispId(0xd1)] string ParentField { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// The id is written in decimal, 210, which is 0xd2. That places it between ParentField at
        /// 0xd1 and DimensionToolBar at 0xd3, so the ids stay contiguous even though the written
        /// form changes.
        /// </summary>
        [DispId(210)] TxDimensionType DimensionType { [DispId(210), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.I4)] [DispId(210), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0xd3)] TxDimensionToolBar DimensionToolBar { [DispId(0xd3), MethodImpl(MethodImplOptions.InternalCall)] get; [param: MarshalAs(UnmanagedType.I4), In] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd3)] set; }
        [DispId(0xd4)] string SQLText { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0xd5)] string KeyField { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd5)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [DispId(0xd5), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0xd6)] string LookupField { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0xd7)] string DescriptionField { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xd7), MethodImpl(MethodImplOptions.InternalCall)] get; [param: MarshalAs(UnmanagedType.BStr), In] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd7)] set; }
        [DispId(0xd8)] bool ForecastingEnabled { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd8)] get; [param: In, MarshalAs(UnmanagedType.VariantBool)] [DispId(0xd8), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0xd9)] TxForecastingType ForecastingMethod { [DispId(0xd9), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.I4)] [DispId(0xd9), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0xda)] string PrecedingName { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0xda), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xda)] set; }
        [DispId(0xdb)] string ConsequentName { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xdb)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0xdb)] set; }
        /// <summary>
        /// The recordset crosses as a COM interface pointer in both directions. Assigning one hands
        /// the control a reference to the same ADODB object rather than a converted value.
        /// </summary>
        [DispId(220)] ADODB.Recordset RecordSet { [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall), DispId(220)] get; [param: In, MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall), DispId(220)] set; }
    }

    /// <summary>
    /// ComSourceInterfaces ties the class's events to IPivotCubeXEvents. ClassInterface None means
    /// no automatic class interface is generated, so callers reach the members through the
    /// implemented interfaces IPivotCubeX, PivotCubeX and IPivotCubeXEvents_Event. Because of
    /// ComImport, creating an instance creates the registered COM object with this Guid.
    /// </summary>
    [ComSourceInterfaces(typeof(IPivotCubeXEvents))]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("CF91C4C8-C352-471E-92B4-3FC20D2AD1D1")]
    [TypeLibType(((short) 34))]
    [ComImport]
    public class PivotCubeXClass : IPivotCubeX, PivotCubeX, IPivotCubeXEvents_Event
    {
        /// <summary>
        /// The three Font accessors share one dispatch id, so they address the same property. The
        /// getter returns the font as an IFontDisp interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-512)]
        [return: MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")]
        public virtual extern stdole.IFontDisp get_Font();
        /// <summary>
        /// let_Font is the by-value assignment form: the font interface is passed directly.
        /// </summary>
        [DispId(-512), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void let_Font([In, MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")] stdole.IFontDisp Value);
        /// <summary>
        /// set_Font is the by-reference assignment form: the interface is passed by ref under the
        /// same dispatch id as let_Font. Both remain available because callers choose between value
        /// and reference assignment.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-512)]
        public virtual extern void set_Font([In, MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")] ref stdole.IFontDisp Value);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-552)]
        public virtual extern void AboutBox();
        [DispId(0xe3), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void CubeBuild();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe4)]
        public virtual extern void CubeLoad([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        [DispId(0xe5), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void CubeSave([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xec)]
        public virtual extern void MapLoad([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xed)]
        public virtual extern void MapSave([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xee)]
        public virtual extern void MapRebuild();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xef)]
        public virtual extern void MapRefreshData();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(240)]
        public virtual extern void MapSwap();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xf4)]
        public virtual extern void MapRemoveDimension([In, MarshalAs(UnmanagedType.BStr)] string DimName);
        [DispId(0xfd), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ExportToExcel([In] bool ShowProgress);
        /// <summary>
        /// The four margin arguments are plain ints, with names that end in MM. The last parameter
        /// records a default of false in metadata, but it is still declared as a normal positional
        /// parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xfe)]
        public virtual extern void PrintGrid([In] int LeftMarginMM, [In] int TopMarginMM, [In] int RightMarginMM, [In] int BottomMarginMM, [In] bool Preview, [In] bool ClearTempFiles, [In] TxGridPrintQuality Quality, [In, DefaultParameterValue(false)] bool ShowPrinterSetupDialog);
        [DispId(0xff), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void LoadLNGFile([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x101)]
        public virtual extern void SaveLNGFile([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x102)]
        public virtual extern void ExportToHTML([In, MarshalAs(UnmanagedType.BStr)] string FileName, [In] bool ShowIndicator, [In] bool ShowBrowser);
        /// <summary>
        /// Both arguments are marshaled as BSTR in the order UserName then p1. The method is named
        /// and declared as a setter, so it returns nothing.
        /// </summary>
        [DispId(0x103), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_Serial([In, MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr), In] string p1);
        /// <summary>
        /// Marking the stream as Struct marshals the object as a COM VARIANT. Whatever stream
        /// object is passed is wrapped in that variant for the control to read, and CubeSaveStream
        /// below passes its argument the same way.
        /// </summary>
        [DispId(0x10a), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void CubeLoadStream([In, MarshalAs(UnmanagedType.Struct)] object Stream);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10b)]
        public virtual extern void CubeSaveStream([In, MarshalAs(UnmanagedType.Struct)] object Stream);
        /// <summary>
        /// This mixes marshaled BSTR strings with a zCube.TDimensionCaptionFormat value that has no
        /// MarshalAs. The format value therefore crosses by the runtime's default rule for its
        /// type.
        /// </summary>
        [DispId(0x10c), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetDimensionCaptionFormat([In, MarshalAs(UnmanagedType.BStr)] string DimensionName, [In] zCube.TDimensionCaptionFormat Format, [In, MarshalAs(UnmanagedType.BStr)] string FormatString);
        /// <summary>
        /// The column comes before the row in the argument list, so a call such as get_GridCells(2,
        /// 5) asks for column 2, row 5. The cell is returned as a BSTR converted to a managed
        /// string.
        /// </summary>
        [DispId(0x10d), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_GridCells([In] int Col, [In] int Row);
        /// <summary>
        /// This takes an Index and returns the int the control reports for it. Nothing on the
        /// managed side checks the range.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(270)]
        public virtual extern int get_MapMeasureRealIndex([In] int Index);
        /// <summary>
        /// The measure is returned as an IMMeasure interface pointer, so changes made through it
        /// act on the control's own measure object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x110)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IMMeasure get_MapMeasures([In] int Index);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x111)]
        public virtual extern void ExportToXLS([In, MarshalAs(UnmanagedType.BStr)] string FileName, [In] bool ShowProgress);
        [DispId(0x112), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void MapAddCalculatedMeasure([In, MarshalAs(UnmanagedType.BStr)] string Name, [In, MarshalAs(UnmanagedType.BStr)] string Formula);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x113)]
        public virtual extern void MapDeleteCalculatedMeasure([In, MarshalAs(UnmanagedType.BStr)] string Name);
        /// <summary>
        /// The chart is passed as IDispatch, so any automation object can be handed over at the
        /// interop level. The int result comes from the control.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x114)]
        public virtual extern int AddChartLink([In, MarshalAs(UnmanagedType.IDispatch)] object Chart);
        [DispId(0x117), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DeleteChartLink([In] int Index);
        /// <summary>
        /// This takes a VisualIndex, while get_MapMeasures takes an Index. Both return IMMeasure,
        /// so the two methods use different index parameters for the same kind of result.
        /// </summary>
        [DispId(0x11a), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IMMeasure MapFindMeasureByIndex([In] int VisualIndex);
        [DispId(0x11c), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void RefreshPivotCharts();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11d)]
        public virtual extern void RefreshCharts();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11e)]
        public virtual extern void ShowGrid();
        [DispId(0x11f), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ShowCharts();
        /// <summary>
        /// GridSearch's id, 0x104, is lower than the ids declared around it, such as 0x11f and
        /// 0x123. Dispatch goes by id, so its position in the list does not matter.
        /// </summary>
        [DispId(0x104), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void GridSearch();
        /// <summary>
        /// The XML element is passed as an MSXML2 interface pointer. LoadFromXML and SaveToXML
        /// below both work on a caller-supplied root element rather than a file name.
        /// </summary>
        [DispId(0x123), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void LoadFromXML([In, MarshalAs(UnmanagedType.Interface)] MSXML2.IXMLDOMElement root);
        [DispId(0x124), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveToXML([In, MarshalAs(UnmanagedType.Interface)] MSXML2.IXMLDOMElement root);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x125)]
        public virtual extern void LoadFromWeb([In, MarshalAs(UnmanagedType.BStr)] string HttpAddress);
        /// <summary>
        /// The X and Y coordinates are passed as plain ints; the control interprets them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x126)]
        public virtual extern void ExecuteMapManager([In] int X, [In] int Y);
        [DispId(0x127), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ExecuteMeasureManager([In] int X, [In] int Y);
        /// <summary>
        /// Event accessors of IPivotCubeXEvents_Event; the runtime routes them to the event provider.
        /// </summary>
        public virtual extern void add_OnNextRecord(IPivotCubeXEvents_OnNextRecordEventHandler handler);
        /// <summary>
        /// Each remove accessor detaches a handler that the matching add accessor attached. Passing
        /// the same delegate instance is the dependable way to detach it.
        /// </summary>
        public virtual extern void remove_OnNextRecord(IPivotCubeXEvents_OnNextRecordEventHandler handler);
        public virtual extern void add_MapCalcMeasureSetVar(IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler handler);
        public virtual extern void remove_MapCalcMeasureSetVar(IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler handler);
        public virtual extern void add_MapCalcMeasureGetFunction(IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler handler);
        public virtual extern void remove_MapCalcMeasureGetFunction(IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler handler);
        public virtual extern void add_OnToolbarDropDown(IPivotCubeXEvents_OnToolbarDropDownEventHandler handler);
        public virtual extern void remove_OnToolbarDropDown(IPivotCubeXEvents_OnToolbarDropDownEventHandler handler);
        /// <summary>
        /// Handlers for events such as OnSeriesClick are called by the COM object, so the delegate
        /// stays attached until its remove accessor runs.
        /// </summary>
        public virtual extern void add_OnSeriesClick(IPivotCubeXEvents_OnSeriesClickEventHandler handler);
        public virtual extern void remove_OnSeriesClick(IPivotCubeXEvents_OnSeriesClickEventHandler handler);
        public virtual extern void add_OnFocusedCell(IPivotCubeXEvents_OnFocusedCellEventHandler handler);
        public virtual extern void remove_OnFocusedCell(IPivotCubeXEvents_OnFocusedCellEventHandler handler);
        public virtual extern void add_OnMapFilter(IPivotCubeXEvents_OnMapFilterEventHandler handler);
        public virtual extern void remove_OnMapFilter(IPivotCubeXEvents_OnMapFilterEventHandler handler);
        public virtual extern void add_OnMapChange(IPivotCubeXEvents_OnMapChangeEventHandler handler);
        public virtual extern void remove_OnMapChange(IPivotCubeXEvents_OnMapChangeEventHandler handler);
        public virtual extern void add_OnDropDownChart(IPivotCubeXEvents_OnDropDownChartEventHandler handler);
        public virtual extern void remove_OnDropDownChart(IPivotCubeXEvents_OnDropDownChartEventHandler handler);
        /// <summary>
        /// OnGetCellValue is attached through its own event-handler delegate type, like every event
        /// in this class. A handler of another delegate type does not match the accessor's
        /// signature.
        /// </summary>
        public virtual extern void add_OnGetCellValue(IPivotCubeXEvents_OnGetCellValueEventHandler handler);
        public virtual extern void remove_OnGetCellValue(IPivotCubeXEvents_OnGetCellValueEventHandler handler);
        public virtual extern void add_OnCustomWrapData(IPivotCubeXEvents_OnCustomWrapDataEventHandler handler);
        public virtual extern void remove_OnCustomWrapData(IPivotCubeXEvents_OnCustomWrapDataEventHandler handler);
        public virtual extern void add_OnPaint(IPivotCubeXEvents_OnPaintEventHandler handler);
        public virtual extern void remove_OnPaint(IPivotCubeXEvents_OnPaintEventHandler handler);
        public virtual extern void add_OnKeyPress(IPivotCubeXEvents_OnKeyPressEventHandler handler);
        public virtual extern void remove_OnKeyPress(IPivotCubeXEvents_OnKeyPressEventHandler handler);
        public virtual extern void add_OnDeactivate(IPivotCubeXEvents_OnDeactivateEventHandler handler);
        public virtual extern void remove_OnDeactivate(IPivotCubeXEvents_OnDeactivateEventHandler handler);
        public virtual extern void add_OnDestroy(IPivotCubeXEvents_OnDestroyEventHandler handler);
        public virtual extern void remove_OnDestroy(IPivotCubeXEvents_OnDestroyEventHandler handler);
        public virtual extern void add_OnDblClick(IPivotCubeXEvents_OnDblClickEventHandler handler);
        public virtual extern void remove_OnDblClick(IPivotCubeXEvents_OnDblClickEventHandler handler);
        public virtual extern void add_OnCreate(IPivotCubeXEvents_OnCreateEventHandler handler);
        public virtual extern void remove_OnCreate(IPivotCubeXEvents_OnCreateEventHandler handler);
        /// <summary>
        /// Add and remove are declared as separate extern pairs for each event, so attaching a
        /// handler to OnClick does not attach it to OnDblClick.
        /// </summary>
        public virtual extern void add_OnClick(IPivotCubeXEvents_OnClickEventHandler handler);
        public virtual extern void remove_OnClick(IPivotCubeXEvents_OnClickEventHandler handler);
        public virtual extern void add_OnActivate(IPivotCubeXEvents_OnActivateEventHandler handler);
        public virtual extern void remove_OnActivate(IPivotCubeXEvents_OnActivateEventHandler handler);
    }
}

/*
 * Declares the managed COM interop view of a pivot-cube control. IPivotCubeX is a dual interface
 * whose bodiless methods the runtime forwards to the COM object. IPivotCubeXEvents is a
 * dispatch-only outgoing interface that the control calls into. Strings cross the boundary as
 * BSTRs and object parameters as VARIANTs. Event parameters marked in/out return whatever the
 * handler leaves in them. The delegates at the end repeat the parameter lists and marshaling
 * attributes of the matching event methods, so managed handlers see the same signatures.
 */
namespace PivotCubeXLib
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// With ComImport and no InterfaceType attribute, the runtime treats this interface as dual and
    /// binds early-bound calls by vtable slot. Members must therefore stay in their declared order.
    /// The DispId values matter only for late-bound IDispatch calls.
    /// </summary>
    [ComImport()]
    [Guid("5EB110DE-1E6E-4A13-ACC0-99418CD1D1D1")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IPivotCubeX
    {
        /// <summary>
        /// InternalCall with MethodCodeType.Runtime means there is no managed body: the runtime
        /// generates the call into the COM object. The font travels as an IFontDisp interface
        /// pointer rather than a managed font object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [return: ComAliasName("stdole.IFontDisp")]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(-512)]
        stdole.IFontDisp get_Font();
        
        /// <summary>
        /// This shares DispId -512 with get_Font, so it is the by-value put form of the same
        /// property. set_Font below is the by-reference put form, taking a ref argument.
        /// SpecialName marks all three as property accessors rather than ordinary methods.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(-512)]
        void let_Font([In()] [ComAliasName("stdole.IFontDisp")] [MarshalAs(UnmanagedType.Interface)] stdole.IFontDisp Value);
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(-512)]
        void set_Font([In()] [ComAliasName("stdole.IFontDisp")] [MarshalAs(UnmanagedType.Interface)] ref stdole.IFontDisp Value);
        
        /// <summary>
        /// DispId -552 is in the reserved negative range used for OLE stock members. The method
        /// takes no arguments and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(-552)]
        void AboutBox();
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(227)]
        void CubeBuild();

        /// <summary>
        /// FileName is marshaled as a BSTR, so a managed null string arrives as a null BSTR rather
        /// than an empty one. CubeSave, MapLoad and MapSave marshal their file names the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(228)]
        void CubeLoad([In()] [MarshalAs(UnmanagedType.BStr)] string FileName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(229)]
        void CubeSave([In()] [MarshalAs(UnmanagedType.BStr)] string FileName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(236)]
        void MapLoad([In()] [MarshalAs(UnmanagedType.BStr)] string FileName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(237)]
        void MapSave([In()] [MarshalAs(UnmanagedType.BStr)] string FileName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(238)]
        void MapRebuild();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(239)]
        void MapRefreshData();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(240)]
        void MapSwap();

        /// <summary>
        /// The dimension is chosen by its name string, not by a numeric index as the measure
        /// accessors below use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(244)]
        void MapRemoveDimension([In()] [MarshalAs(UnmanagedType.BStr)] string DimName);
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(253)]
        void ExportToExcel([In()] bool ShowProgress);
        
        /// <summary>
        /// The four margins are plain ints, and the names say they are in millimetres.
        /// DefaultParameterValue(false) records false as the metadata default for
        /// ShowPrinterSetupDialog only. The other seven arguments have no recorded default.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(254)]
        void PrintGrid(
                        [In()] int LeftMarginMM,
                        [In()] int TopMarginMM,
                        [In()] int RightMarginMM,
                        [In()] int BottomMarginMM,
                        [In()] bool Preview,
                        [In()] bool ClearTempFiles,
                        [In()] TxGridPrintQuality Quality,
                        [In()] [DefaultParameterValue(false)] bool ShowPrinterSetupDialog);
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(255)]
        void LoadLNGFile([In()] [MarshalAs(UnmanagedType.BStr)] string FileName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(257)]
        void SaveLNGFile([In()] [MarshalAs(UnmanagedType.BStr)] string FileName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(258)]
        void ExportToHTML(
                        [In()] [MarshalAs(UnmanagedType.BStr)] string FileName,
                        [In()] bool ShowIndicator,
                        [In()] bool ShowBrowser);

        /// <summary>
        /// This is a put accessor with two BSTR arguments. By the COM propput convention, the last
        /// argument is the value being assigned and the earlier one acts as the property's index.
        /// So UserName is the index and p1 is the value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(259)]
        void set_Serial(
                        [In()] [MarshalAs(UnmanagedType.BStr)] string UserName,
                        [In()] [MarshalAs(UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// UnmanagedType.Struct marshals the object as a VARIANT. Whatever managed value is passed
        /// is wrapped in a VARIANT, and the control interprets its content. CubeSaveStream below is
        /// declared the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(266)]
        void CubeLoadStream([In()] [MarshalAs(UnmanagedType.Struct)] object Stream);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(267)]
        void CubeSaveStream([In()] [MarshalAs(UnmanagedType.Struct)] object Stream);

        /// <summary>
        /// The caption format mixes a BSTR dimension name, a zCube.TDimensionCaptionFormat value
        /// and a BSTR format string in a single call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(268)]
        void SetDimensionCaptionFormat(
                        [In()] [MarshalAs(UnmanagedType.BStr)] string DimensionName,
                        [In()] zCube.TDimensionCaptionFormat Format,
                        [In()] [MarshalAs(UnmanagedType.BStr)] string FormatString);

        /// <summary>
        /// Only a getter is declared for this indexed property, so through this interface grid
        /// cells can be read but not assigned. Col comes before Row, and the returned BSTR is
        /// converted to a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(269)]
        string get_GridCells(
                        [In()] int Col,
                        [In()] int Row);
                        
        /// <summary>
        /// This takes one int position and returns another int, mapping an index onto a second
        /// index.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(270)]
        int get_MapMeasureRealIndex([In()] int Index);
        
        /// <summary>
        /// The measure is returned as an IMMeasure interface pointer, looked up by the int position
        /// passed in.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(272)]
        IMMeasure get_MapMeasures([In()] int Index);
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(273)]
        void ExportToXLS(
                        [In()] [MarshalAs(UnmanagedType.BStr)] string FileName,
                        [In()] bool ShowProgress);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(274)]
        void MapAddCalculatedMeasure(
                        [In()] [MarshalAs(UnmanagedType.BStr)] string Name,
                        [In()] [MarshalAs(UnmanagedType.BStr)] string Formula);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(275)]
        void MapDeleteCalculatedMeasure([In()] [MarshalAs(UnmanagedType.BStr)] string Name);

        /// <summary>
        /// Chart is marshaled as an IDispatch pointer, so any automation object can be passed. The
        /// call returns an int, and DeleteChartLink below also takes an int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(276)]
        int AddChartLink([In()] [MarshalAs(UnmanagedType.IDispatch)] object Chart);
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(279)]
        void DeleteChartLink([In()] int Index);

        /// <summary>
        /// This takes a parameter named VisualIndex, unlike the plain Index of get_MapMeasures
        /// above. Both return IMMeasure.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(282)]
        IMMeasure MapFindMeasureByIndex([In()] int VisualIndex);
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(284)]
        void RefreshPivotCharts();
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(285)]
        void RefreshCharts();
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(286)]
        void ShowGrid();
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(287)]
        void ShowCharts();

        /// <summary>
        /// GridSearch has DispId 260 but is declared after ShowCharts at 287. Its vtable slot
        /// follows this declared order, so sorting the members by DispId would shift every later
        /// slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(260)]
        void GridSearch();
        
        /// <summary>
        /// The root element is passed as an MSXML2 IXMLDOMElement interface pointer. SaveToXML
        /// below takes the same kind of element.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(291)]
        void LoadFromXML([In()] [MarshalAs(UnmanagedType.Interface)] MSXML2.IXMLDOMElement root);
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(292)]
        void SaveToXML([In()] [MarshalAs(UnmanagedType.Interface)] MSXML2.IXMLDOMElement root);

        /// <summary>
        /// The address is passed to the control as a plain BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(293)]
        void LoadFromWeb([In()] [MarshalAs(UnmanagedType.BStr)] string HttpAddress);

        /// <summary>
        /// X and Y are plain int coordinates. ExecuteMeasureManager below takes the same pair of
        /// arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(294)]
        void ExecuteMapManager(
            [In()] int X,
            [In()] int Y);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(295)]
        void ExecuteMeasureManager([In()] int X, [In()] int Y);
    }

    /// <summary>
    /// InterfaceIsIDispatch means the control raises these events through IDispatch::Invoke by
    /// DispId. Unlike IPivotCubeX, declaration order does not matter here, but each DispId must
    /// match the one the control fires.
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("95DB5CA2-85B4-4A82-AA2B-5D5B0F593EC2")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IPivotCubeXEvents
    {
        [PreserveSig()]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(201)]
        void OnActivate();

        [PreserveSig()]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(202)]
        void OnClick();

        [PreserveSig()]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(203)]
        void OnCreate();

        [PreserveSig()]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(204)]
        void OnDblClick();

        [PreserveSig()]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(205)]
        void OnDestroy();

        [PreserveSig()]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(206)]
        void OnDeactivate();

        /// <summary>
        /// Key is a 16-bit in/out value. Whatever value the handler leaves in it is marshaled back
        /// to the caller after the call returns.
        /// </summary>
        [PreserveSig()]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(207)]
        void OnKeyPress([In] [Out] ref short Key);

        [PreserveSig()]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(208)]
        void OnPaint();

        /// <summary>
        /// AliasName and Value come in only, with Value as a VARIANT. ID and Name are in/out, so
        /// the handler can replace both, and the new values are returned to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(209)]
        void OnCustomWrapData(
            [In()] [MarshalAs(UnmanagedType.BStr)] string AliasName,
            [In()] [MarshalAs(UnmanagedType.Struct)] object Value,
            [In] [Out] ref int ID,
            [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string Name);

        /// <summary>
        /// Value and CellString are the only in/out parameters, so they are the two results a
        /// handler can hand back. The row, column, measure and view indexes and the three flags are
        /// input only. Cell arrives as an ICellDrawing interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(210)]
        void OnGetCellValue(
            [In()] int RowIndex,
            [In()] int ColumnIndex,
            [In()] int MeasureIndex,
            [In()] int ViewIndex,
            [In()] bool Focused,
            [In()] bool Selected,
            [In()] bool Sorted,
            [In] [Out] ref double Value,
            [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string CellString,
            [In()] [MarshalAs(UnmanagedType.Interface)] ICellDrawing Cell);

        /// <summary>
        /// Column and Row are passed as zCube.ICell interface pointers, not as int indexes. Allow
        /// is an in/out bool whose final value goes back to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(212)]
        void OnDropDownChart(
            [In()] [MarshalAs(UnmanagedType.Interface)] zCube.ICell Column, 
            [In()] [MarshalAs(UnmanagedType.Interface)] zCube.ICell Row, 
            [In()] int Measure, 
            [In()] int View, 
            [In] [Out] ref bool Allow);
            
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(213)]
        void OnMapChange();
        
        /// <summary>
        /// Dimension is an int, and Data is a VARIANT whose content is not typed by this
        /// declaration.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(214)]
        void OnMapFilter(
                        [In()] int Dimension,
                        [In()] [MarshalAs(UnmanagedType.Struct)] object Data);
                        
        /// <summary>
        /// This is declared after DispId 214 but carries 211. That causes no problem in a dispatch
        /// interface, because dispatch is by ID, not by position.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(211)]
        void OnFocusedCell(
                        [In()] int Col,
                        [In()] int Row,
                        [In()] int Measure,
                        [In()] int View);

        /// <summary>
        /// Color is the only in/out parameter; the click position, series values, mark text and
        /// IChart pointer are input only.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(215)]
        void OnSeriesClick(
            [In()] int X,
            [In()] int Y,
            [In()] double XValue,
            [In()] double YValue,
            [In()] [MarshalAs(UnmanagedType.BStr)] string Mark,
            [In] [Out] ref int Color,
            [In()] [MarshalAs(UnmanagedType.Interface)] IChart Chart);
            
        /// <summary>
        /// Apply is an in/out bool whose final value is returned to the caller. Data is an untyped
        /// VARIANT, and ToolbarType is a TxToolBarType value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(216)]
        void OnToolbarDropDown(
            [In()] TxToolBarType ToolbarType,
            [In()] int Left,
            [In()] int Top,
            [In()] [MarshalAs(UnmanagedType.Struct)] object Data,
            [In] [Out] ref bool Apply);
            
        /// <summary>
        /// Params arrives as a single VARIANT, with ParamCount given alongside it. Value is in/out,
        /// so the number the handler stores is what is marshaled back for the named function.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(217)]
        void MapCalcMeasureGetFunction(
            [In()] int MeasureIndex,
            [In()] int Col,
            [In()] int Row,
            [In()] [MarshalAs(UnmanagedType.BStr)] string FunctionName,
            [In()] int ParamCount,
            [In()] [MarshalAs(UnmanagedType.Struct)] object Params,
            [In] [Out] ref double Value);
        
        /// <summary>
        /// This mirrors MapCalcMeasureGetFunction without function parameters. The variable name
        /// comes in, and Value is in/out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(218)]
        void MapCalcMeasureSetVar(
            [In()] int MeasureIndex,
            [In()] int Col,
            [In()] int Row,
            [In()] [MarshalAs(UnmanagedType.BStr)] string VarName,
            [In] [Out] ref double Value);
            
        /// <summary>
        /// This event takes no arguments and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(219)]
        void OnNextRecord();
    }

    /// <summary>
    /// ComVisible(false) keeps this delegate out of any type library exported from the assembly.
    /// Its parameters, including the in/out ref double Value, copy the MapCalcMeasureGetFunction
    /// event method, so a handler receives and returns the same values.
    /// </summary>
    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler([In()] int MeasureIndex, [In()] int Col, [In()] int Row, [In()] [MarshalAs(UnmanagedType.BStr)] string FunctionName, [In()] int ParamCount, [In()] [MarshalAs(UnmanagedType.Struct)] object Params, [In] [Out] ref double Value);

    /// <summary>
    /// This copies the parameter list of the MapCalcMeasureSetVar event method, including its
    /// in/out Value.
    /// </summary>
    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler([In()] int MeasureIndex, [In()] int Col, [In()] int Row, [In()] [MarshalAs(UnmanagedType.BStr)] string VarName, [In] [Out] ref double Value);

    /// <summary>
    /// This has no parameters, like the OnActivate event method it mirrors. The OnClick and
    /// OnCreate delegates below follow the same pattern.
    /// </summary>
    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnActivateEventHandler();

    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnClickEventHandler();

    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnCreateEventHandler();

    /// <summary>
    /// Here ID and Name stay ref with In and Out, as on the event method, so changes made by a
    /// handler reach the caller.
    /// </summary>
    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnCustomWrapDataEventHandler([In()] [MarshalAs(UnmanagedType.BStr)] string AliasName, [In()] [MarshalAs(UnmanagedType.Struct)] object Value, [In] [Out] ref int ID, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string Name);

    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnDblClickEventHandler();

    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnDeactivateEventHandler();

    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnDestroyEventHandler();

    /// <summary>
    /// The Column and Row cells are passed as zCube.ICell interface pointers, and the in/out Allow
    /// flag is kept as in the event method.
    /// </summary>
    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnDropDownChartEventHandler([In()] [MarshalAs(UnmanagedType.Interface)] zCube.ICell Column, [In()] [MarshalAs(UnmanagedType.Interface)] zCube.ICell Row, [In()] int Measure, [In()] int View, [In] [Out] ref bool Allow);

    /// <summary>
    /// This is input only, with four int arguments in the same Col, Row, Measure, View order as the
    /// OnFocusedCell event method.
    /// </summary>
    [ComVisible(false)]
    public delegate void IPivotCubeXEvents_OnFocusedCellEventHandler([In()] int Col, [In()] int Row, [In()] int Measure, [In()] int View);
}

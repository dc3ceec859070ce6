/*
 * Declares the managed side of a COM pivot-grid component: the event delegates the component calls
 * into, and the imported interfaces through which managed code reads and sets grid layout, cell
 * text, selection and drawing settings. No member has a body; each call goes through the runtime's
 * COM interop to the component, matched by interface GUID, member position and dispatch ID. The
 * TypeLibType value 4160 combines the dual and dispatchable flags, so a member can be reached
 * through the vtable or through IDispatch with its DispId. IPivotGrid.Settings returns
 * IPivotGridProperties, whose getters return further drawing interfaces, so configuration is
 * reached by walking that chain of interfaces.
 */
namespace PivotCubeXLib
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    /// <summary>
    /// ComVisible(false) keeps this delegate out of COM. The grid
    /// raises it for each cell it asks about. Value and CellString are passed by reference, so
    /// whatever the handler leaves in them goes back to the component. The four ints are indexes
    /// the component supplies, and Cell is an interface the component owns for the length of the
    /// call.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IPivotCubeXEvents_OnGetCellValueEventHandler([System.Runtime.InteropServices.In] int RowIndex, [System.Runtime.InteropServices.In] int ColumnIndex, [System.Runtime.InteropServices.In] int MeasureIndex, [System.Runtime.InteropServices.In] int ViewIndex, [System.Runtime.InteropServices.In] bool Focused, [System.Runtime.InteropServices.In] bool Selected, [System.Runtime.InteropServices.In] bool Sorted, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] ref double Value, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string CellString, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ICellDrawing Cell);
    
    /// <summary>
    /// The key travels as a 16-bit value in both directions, so whatever the handler leaves in Key
    /// is what the component gets back.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IPivotCubeXEvents_OnKeyPressEventHandler([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] ref short Key);
    
    /// <summary>
    /// Takes no arguments and returns nothing, so a handler learns from the call only that the
    /// event fired and must ask the component for any details.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IPivotCubeXEvents_OnMapChangeEventHandler();
    
    /// <summary>
    /// UnmanagedType.Struct on an object parameter marshals it as a VARIANT, so Data arrives as
    /// whatever boxed value or array the variant held; check its runtime type before casting.
    /// Dimension is passed in only.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IPivotCubeXEvents_OnMapFilterEventHandler([System.Runtime.InteropServices.In] int Dimension, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Data);
    
    /// <summary>
    /// Has no parameters and no by-reference argument, so nothing flows back to the component
    /// through this call.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IPivotCubeXEvents_OnNextRecordEventHandler();
    
    /// <summary>
    /// Delegates run synchronously when raised, so slow work in a handler holds up the component
    /// until the handler returns.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IPivotCubeXEvents_OnPaintEventHandler();
    
    /// <summary>
    /// X and Y arrive as ints and XValue and YValue as doubles. Color is the only by-reference
    /// argument, so it is the one value a handler can hand back. Mark is marshaled in as a BSTR
    /// with no return path, and Chart is an interface pointer passed for the call.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IPivotCubeXEvents_OnSeriesClickEventHandler([System.Runtime.InteropServices.In] int X, [System.Runtime.InteropServices.In] int Y, [System.Runtime.InteropServices.In] double XValue, [System.Runtime.InteropServices.In] double YValue, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Mark, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] ref int Color, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IChart Chart);
    
    /// <summary>
    /// Data is a VARIANT, as in OnMapFilter. Apply is by reference, so the value Apply holds when
    /// the handler returns is what the component reads back. Left and Top are inputs only.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IPivotCubeXEvents_OnToolbarDropDownEventHandler([System.Runtime.InteropServices.In] TxToolBarType ToolbarType, [System.Runtime.InteropServices.In] int Left, [System.Runtime.InteropServices.In] int Top, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Data, [System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] ref bool Apply);
    
    /// <summary>
    /// IPivotGrid 
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("0FFA1A92-F079-41BE-9BE3-B60BDFCCDCFC")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface IPivotGrid
    {
        
        /// <summary>
        /// Align 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(201)]
        TxAlignType Align
        {
            // The getter and setter share DispId 201; IDispatch tells them apart by the
            // property-get or property-put invoke flag, not by the ID.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(201)]
            get;
            // InternalCall with no body means the runtime forwards this assignment to the COM
            // object. [param: In] marks the new value as input only, so nothing is copied back.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(201)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// BorderStyle 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(202)]
        TxActiveFormBorderStyle BorderStyle
        {
            // Get then set inside each property, together with the order of properties in the
            // interface, fixes the vtable slots of a dual interface. Moving or inserting a member
            // shifts every later slot.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(202)]
            get;
            // The enum travels as its underlying integer. C# lets a cast integer that matches no
            // named member of TxActiveFormBorderStyle reach this setter unchanged.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(202)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// ExtraViewInExport 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(203)]
        bool ExtraViewInExport
        {
            // With no MarshalAs, bool uses the COM-interface default, VARIANT_BOOL, where true is
            // -1 on the native side; managed callers see only true or false.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(203)]
            get;
            // The marshaler converts the managed bool to VARIANT_BOOL here, so callers never deal
            // with the -1 encoding themselves.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(203)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// FixedColWidth 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(204)]
        int FixedColWidth
        {
            // Every read is a fresh call into the component, not a cached field, so reading inside
            // a loop costs a COM round trip each time.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(204)]
            get;
            // No range is checked on the managed side, so zero or negative widths reach the
            // component as given.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(204)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// Height 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(205)]
        int Height
        {
            // Height, Width, Left and Top are separate properties with their own DispIds, so
            // moving and resizing together takes four separate calls.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(205)]
            get;
            // Setting Height changes nothing else on the managed side; any constraint against
            // MinRowHeight or MaxRowHeight is up to the component.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(205)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// Left 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(206)]
        int Left
        {
            // Returned as a plain int, with no conversion by the marshaler.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(206)]
            get;
            // Each position setter is its own call, so setting Left then Top moves the grid in two
            // steps rather than one.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(206)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// MaxColWidth 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(207)]
        int MaxColWidth
        {
            // Nothing in the interface ties MaxColWidth to MinColWidth, and a caller can set the
            // minimum above the maximum. Set them in an order that keeps min ≤ max at each step,
            // for example raise Max before Min.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(207)]
            get;
            // The value goes in only; the setter returns nothing, so read MaxColWidth back to see
            // what the component kept.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(207)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// MaxRowHeight 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(208)]
        int MaxRowHeight
        {
            // Read through DispId 208, the same ID its setter uses.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(208)]
            get;
            // As with the column bounds, order this against MinRowHeight so the pair stays
            // consistent while both change.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(208)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// RowTotalsHeight 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(209)]
        int RowTotalsHeight
        {
            // A plain int property, read on each access through the COM call.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(209)]
            get;
            // The value is passed in unchanged; no clamping happens on the managed side.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(209)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// Width 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(210)]
        int Width
        {
            // Width carries DispId 210 and sits before Top, which carries 211.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(210)]
            get;
            // Passed as a 32-bit int in, with nothing returned.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(210)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// Top 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(211)]
        int Top
        {
            // Dispatch IDs need not follow declaration order, but vtable slots do, so this member
            // must stay where it is even if the DispIds are renumbered.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(211)]
            get;
            // Top is set on its own call, separate from Left, Width and Height.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(211)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// Settings 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(212)]
        IPivotGridProperties Settings
        {
            // Read-only, with no setter, so the returned IPivotGridProperties is changed through
            // its own members rather than replaced. MarshalAs Interface makes the marshaler wrap
            // the returned pointer in a runtime callable wrapper of that interface type.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(212)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// MinColWidth 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(213)]
        int MinColWidth
        {
            // MinColWidth has DispId 213, after Settings at 212, though it pairs with MaxColWidth
            // at 207; its slot comes from this position.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(213)]
            get;
            // Input only; keep it at or below MaxColWidth.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(213)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// MinRowHeight 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(214)]
        int MinRowHeight
        {
            // Read through DispId 214.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(214)]
            get;
            // Input only; keep it at or below MaxRowHeight.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(214)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// Cells 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(215)]
        [System.Runtime.CompilerServices.IndexerNameAttribute("Cells")]
        string this[[System.Runtime.InteropServices.In()] int Col, [System.Runtime.InteropServices.In()] int Row]
        {
            // IndexerName makes this indexer show as Cells to other .NET languages and to
            // reflection. The column comes first: grid[2, 0] asks for column 2 of row 0. The BSTR
            // result becomes a managed string, and there is no setter.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(215)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Selection 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(216)]
        IGridRect Selection
        {
            // Read-only; the selection comes back as an IGridRect interface wrapper rather than as
            // plain coordinates.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(216)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Repaint 
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(217)]
        void Repaint();

        /// <summary>
        /// RowCount 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(218)]
        int RowCount
        {
            // Read-only and live: read it again after anything that may change the grid's shape
            // rather than keeping an old value.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(218)]
            get;
        }
        
        /// <summary>
        /// ColumnCount 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(219)]
        int ColumnCount
        {
            // Pair with RowCount to bound the Col and Row arguments of Cells, reading both after
            // the grid changes.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(219)]
            get;
        }
    }
    
    /// <summary>
    /// PivotGridProperties 
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("A0BF5E31-35FB-49FB-9F42-4DA208D69C92")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface IPivotGridProperties
    {
        
        /// <summary>
        /// Cells 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(201)]
        IGridCells Cells
        {
            // Shares DispId 201 with IPivotGrid.Align; dispatch IDs only need to be unique within
            // one interface.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(201)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// ColumnHeader 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(202)]
        IHeaderCellDrawing ColumnHeader
        {
            // ColumnHeader and RowHeader return the same interface type, so the same members
            // configure either header.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(202)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// RowHeader 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(203)]
        IHeaderCellDrawing RowHeader
        {
            // Read-only; change row-header drawing through the returned IHeaderCellDrawing's
            // members.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(203)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Specific 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(204)]
        IGridSettings Specific
        {
            // Returns an IGridSettings wrapper; like its siblings, there is no setter to swap in
            // another object.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(204)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Totals 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(205)]
        ICellDrawing Totals
        {
            // Totals is typed ICellDrawing, the same interface OnGetCellValue hands its handler as
            // Cell.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(205)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Subtotals 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(206)]
        IGridSubtotalSettings Subtotals
        {
            // The last getter of the interface, with DispId 206; adding members after it leaves
            // earlier slots unchanged.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(206)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
    }
    
    /// <summary>
    /// Settings 
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("A6FEFA63-D936-4400-8CB4-4FA12DE01FC5")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface ISettings
    {
        
        /// <summary>
        /// Color 
        /// </summary>
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        [System.Runtime.InteropServices.DispIdAttribute(201)]
        uint Color
        {
            // The uint carries an OLE_COLOR. ComAliasName only records the type-library alias and
            // does not change marshaling, so callers encode colors themselves as 0x00BBGGRR, for
            // example pure red is 0x000000FF, or 255.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(201)]
            [return: System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
            get;
            // Takes the same OLE_COLOR encoding as the getter. A value with the high bit set names
            // a system color by index rather than an RGB value.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(201)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
            set;
        }
        
        /// <summary>
        /// Direction 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(202)]
        TxDirectionType Direction
        {
            // An enum read back as its underlying integer.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(202)]
            get;
            // Input only, with no range check on the managed side.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(202)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// Font 
        /// </summary>
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")]
        [System.Runtime.InteropServices.DispIdAttribute(203)]
        stdole.IFontDisp Font
        {
            // Returns a stdole.IFontDisp interface wrapper, not a System.Drawing.Font.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(203)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [return: System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")]
            get;
            // Passes an interface pointer, not font values. A System.Drawing.Font does not
            // implement stdole.IFontDisp and must be converted before it can be assigned here.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(203)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [param: System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")]
            set;
        }
        
        /// <summary>
        /// Intensity 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(204)]
        TxIntensityType Intensity
        {
            // Another enum travelling as its integer value.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(204)]
            get;
            // Input only; a cast integer outside TxIntensityType's named members still reaches the
            // component.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(204)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// Style 
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(205)]
        TxStyleType Style
        {
            // Read through DispId 205.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(205)]
            get;
            // Input only, like the other enum setters of this interface.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(205)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        
        /// <summary>
        /// FontColor 
        /// </summary>
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        [System.Runtime.InteropServices.DispIdAttribute(206)]
        uint FontColor
        {
            // Uses the same OLE_COLOR encoding as Color, under its own DispId 206.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(206)]
            [return: System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
            get;
            // Encode the text color as 0x00BBGGRR before assigning it, exactly as for Color.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(206)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
            set;
        }
    }
}

/*
 * Declares managed views of COM interfaces so .NET code can drive a native component's chart,
 * cell-drawing, dimension, toolbar and grid-geometry objects through calls the runtime supplies.
 * Every interface is marked ComImport with a fixed GUID, so casting a COM object to one of these
 * types makes the runtime query the object for that interface identifier; there is no managed
 * implementation. Objects are reached by navigation: collections hand out items, and get-only
 * properties hand out child objects that have their own setters, as IGridCells does with its
 * ICellDrawing entries. No state is kept on the managed side, and each member call is forwarded to
 * the native object.
 */
namespace PivotCubeXLib {
    using System;
    using System.Runtime.InteropServices;
    
    /// <summary>
    /// The GUID is the interface identifier the runtime asks the COM object for, so it must match
    /// the native type library exactly. The 4160 flag value combines the dual and dispatchable
    /// type-library flags, so callers can bind through the vtable or through IDispatch using the
    /// DispIds below.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("FC55AE36-4F39-4EAE-B4A7-2645A896D3B8")]
    [TypeLibTypeAttribute(((short)(4160)))]
    public interface ICellDrawing {
        
        /// <summary>
        /// Both accessors carry DispId 201 because COM models a property as one dispatch member
        /// with separate get and put invocations. Changing the id on only one accessor would split
        /// the property for late-bound callers.
        /// </summary>
        [DispIdAttribute(201)]
        [ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint Color {
            // InternalCall means there is no managed body. The runtime supplies the stub that
            // calls into the COM object.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            [return: ComAliasNameAttribute("stdole.OLE_COLOR")]
            get;
            // InAttribute marks the new value as marshaled into the call only. Nothing is copied
            // back to the caller.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            [param: InAttribute()]
            [param: ComAliasNameAttribute("stdole.OLE_COLOR")]
            set;
        }
        
        [DispIdAttribute(202)]
        PivotCubeXLib.TxDirectionType Direction {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(203)]
        [ComAliasNameAttribute("stdole.IFontDisp")]
        stdole.IFontDisp Font {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(203)]
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [return: ComAliasNameAttribute("stdole.IFontDisp")]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(203)]
            [param: InAttribute()]
            [param: MarshalAsAttribute(UnmanagedType.Interface)]
            [param: ComAliasNameAttribute("stdole.IFontDisp")]
            set;
        }
        
        [DispIdAttribute(204)]
        PivotCubeXLib.TxIntensityType Intensity {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(204)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(204)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(205)]
        PivotCubeXLib.TxStyleType Style {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(205)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(205)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(206)]
        [ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint FontColor {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(206)]
            [return: ComAliasNameAttribute("stdole.OLE_COLOR")]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(206)]
            [param: InAttribute()]
            [param: ComAliasNameAttribute("stdole.OLE_COLOR")]
            set;
        }
    }
    
    /// <summary>
    /// Exposes chart settings as flat get/set properties with DispIds 201 to 215 in declaration
    /// order. For a dual interface the declaration order also fixes the vtable slots, so members
    /// must not be reordered, inserted or removed.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("D0C787C2-A476-491E-8244-67A2ECD8551D")]
    [TypeLibTypeAttribute(((short)(4160)))]
    public interface IChart {
        
        [DispIdAttribute(201)]
        int MaxZSeries {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(202)]
        int Measure {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(203)]
        PivotCubeXLib.TxChartAxis XAxis {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(203)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(203)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(204)]
        PivotCubeXLib.TxChartAxis ZAxis {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(204)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(204)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(205)]
        bool ChartEnabled {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(205)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(205)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(206)]
        bool TitleEnabled {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(206)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(206)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(207)]
        string Title {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(207)]
            [return: MarshalAsAttribute(UnmanagedType.BStr)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(207)]
            [param: InAttribute()]
            [param: MarshalAsAttribute(UnmanagedType.BStr)]
            set;
        }
        
        [DispIdAttribute(208)]
        bool LegendEnabled {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(208)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(208)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(209)]
        bool Enable3D {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(209)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(209)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(210)]
        PivotCubeXLib.TxChartSeriesType SeriesType {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(210)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(210)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(211)]
        bool MarksEnabled {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(211)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(211)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(212)]
        bool CancelMouse {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(212)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(212)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(213)]
        bool ScaleLastPage {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(213)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(213)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(214)]
        int MaxPointsPerPage {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(214)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(214)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(215)]
        zCube.TMeasureViewType MeasureView {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(215)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(215)]
            [param: InAttribute()]
            set;
        }
    }
    
    /// <summary>
    /// Members are declared in a different order from their DispIds: Add 201, Count 203, Delete
    /// 202. Early-bound calls follow declaration order, so sorting by DispId would send Count and
    /// Delete calls to each other's vtable slots.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("4BF7CA6F-9AD9-46E1-AAF9-B0AE1681AE4D")]
    [TypeLibTypeAttribute(((short)(4160)))]
    public interface ICharts {
        
        /// <summary>
        /// Takes no arguments and returns an IChart interface pointer. The caller then configures
        /// the chart through that object's setters.
        /// </summary>
        [return: MarshalAsAttribute(UnmanagedType.Interface)]
        [DispIdAttribute(201)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        PivotCubeXLib.IChart Add();
        
        [DispIdAttribute(203)]
        int Count {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(203)]
            get;
        }
        
        /// <summary>
        /// Declared after Count even though its DispId 202 is lower; keep this position so the
        /// vtable slot stays correct.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(202)]
        void Delete([InAttribute()] int Index);
        
        /// <summary>
        /// C# exposes this as the default indexer named Item, but late-bound COM calls reach it
        /// through DispId 204, not the default dispatch member.
        /// </summary>
        [DispIdAttribute(204)]
        PivotCubeXLib.IChart this[[InAttribute()] int Index] {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(204)]
            get;
        }
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(205)]
        void Clear();
    }
    
    /// <summary>
    /// Holds only two members: a Boolean switch, and an Options property with no setter, so the
    /// IOptions object it returns cannot be replaced from this interface.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("1B18B99B-8EC0-4238-8925-F20EBFB21211")]
    [TypeLibTypeAttribute(((short)(4160)))]
    public interface IDRCToolBar {
        
        [DispIdAttribute(201)]
        bool ViewFilter {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(202)]
        PivotCubeXLib.IOptions Options {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            get;
        }
    }
    
    /// <summary>
    /// Count, the indexer, Delete, Clear and the Add accessor appear in DispId order 201 to 205.
    /// This is also their vtable order and must be preserved.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("C928F784-D53F-4A33-A064-09B52D725702")]
    [TypeLibTypeAttribute(((short)(4160)))]
    public interface IDimensions {
        
        [DispIdAttribute(201)]
        int Count {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            get;
        }
        
        [DispIdAttribute(202)]
        PivotCubeXLib.IxDimensionItem this[[InAttribute()] int Index] {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            get;
        }
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(203)]
        void Delete([InAttribute()] int Index);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(204)]
        void Clear();
        
        /// <summary>
        /// C# cannot declare a named property that takes an argument, so the COM property Add with
        /// a FieldName parameter appears as its raw getter. SpecialName marks it as an accessor,
        /// and callers invoke it as dims.get_Add(name) to receive an IxDimensionItem pointer.
        /// </summary>
        [return: MarshalAsAttribute(UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [DispIdAttribute(205)]
        PivotCubeXLib.IxDimensionItem get_Add([InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string FieldName);
    }
    
    /// <summary>
    /// Six get-only properties each return an ICellDrawing. With no setters here, a caller changes
    /// one of these drawings by setting Color, Font and the other properties on the returned
    /// object.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("70776890-483A-4F17-B5F5-A946A9BC5E05")]
    [TypeLibTypeAttribute(((short)(4160)))]
    public interface IGridCells {
        
        [DispIdAttribute(201)]
        PivotCubeXLib.ICellDrawing Focused {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            get;
        }
        
        [DispIdAttribute(202)]
        PivotCubeXLib.ICellDrawing Negative {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            get;
        }
        
        [DispIdAttribute(203)]
        PivotCubeXLib.ICellDrawing Positive {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(203)]
            get;
        }
        
        [DispIdAttribute(204)]
        PivotCubeXLib.ICellDrawing Selected {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(204)]
            get;
        }
        
        [DispIdAttribute(205)]
        PivotCubeXLib.ICellDrawing Sort {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(205)]
            get;
        }
        
        [DispIdAttribute(206)]
        PivotCubeXLib.ICellDrawing Zero {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(206)]
            get;
        }
    }
    
    /// <summary>
    /// Holds two settable int members, X at DispId 201 and Y at 202, using the same dual get/put
    /// pattern as the other interfaces.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("44696770-AF75-4AB6-97C8-898F480E6B53")]
    [TypeLibTypeAttribute(((short)(4160)))]
    public interface IGridCoord {
        
        [DispIdAttribute(201)]
        int X {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(202)]
        int Y {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            [param: InAttribute()]
            set;
        }
    }
    
    /// <summary>
    /// Has four settable int edges and two get-only IGridCoord properties. DispIds run
    /// alphabetically by name, from Bottom at 201 to TopLeft at 206, and the written declaration
    /// order fixes the vtable.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("8F8148E5-E112-451F-9CB5-1870C0A4A7E3")]
    [TypeLibTypeAttribute(((short)(4160)))]
    public interface IGridRect {
        
        /// <summary>
        /// No managed code ties Bottom to Top or Right to Left. Any ordering between the edges is
        /// enforced, if at all, inside the COM object.
        /// </summary>
        [DispIdAttribute(201)]
        int Bottom {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(201)]
            [param: InAttribute()]
            set;
        }
        
        /// <summary>
        /// With no setter, the corner cannot be replaced as a whole. The returned IGridCoord has
        /// its own X and Y setters.
        /// </summary>
        [DispIdAttribute(202)]
        PivotCubeXLib.IGridCoord BottomRight {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(202)]
            get;
        }
        
        [DispIdAttribute(203)]
        int Left {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(203)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(203)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(204)]
        int Right {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(204)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(204)]
            [param: InAttribute()]
            set;
        }
        
        [DispIdAttribute(205)]
        int Top {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(205)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(205)]
            [param: InAttribute()]
            set;
        }
        
        /// <summary>
        /// Read-only like BottomRight; it returns an IGridCoord interface pointer marshaled the
        /// same way.
        /// </summary>
        [DispIdAttribute(206)]
        PivotCubeXLib.IGridCoord TopLeft {
            [return: MarshalAsAttribute(UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [DispIdAttribute(206)]
            get;
        }
    }
}

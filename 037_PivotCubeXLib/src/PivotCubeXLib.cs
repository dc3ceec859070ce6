/*
 * Declares COM interfaces through which managed code reads and writes a pivot component's display
 * options and header cells. Each accessor has no managed body: the runtime forwards the call to
 * the underlying COM object, early-bound through the interface table or late-bound through
 * IDispatch by dispatch ID. IOptions hands out further settings objects through its ItemSettings
 * and Settings properties, and IPHeaderCell describes a single header cell. The declaration order
 * of members defines the vtable slots, so reordering, inserting or removing members breaks
 * early-bound calls against the COM object.
 */
namespace PivotCubeXLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID must match the interface ID that the COM object answers to in QueryInterface; a
    /// cast from a COM object to this interface fails if they differ. The dual flags mean members
    /// can be called either through the vtable or by dispatch ID.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("D930C40F-3D1B-48DA-87EC-203AFBF5D216")]
    public interface IOptions
    {
        /// <summary>
        /// Getter and setter share one dispatch ID, as COM property get and put do; the IDs run
        /// upward from 0xc9, one per property.
        /// </summary>
        [DispId(0xc9)]
        TxAlignType Align { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)] [param: In] set; }

        /// <summary>
        /// Strings cross the boundary as BSTRs in both directions.
        /// </summary>
        [DispId(0xca)]
        string Caption { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xca)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xca)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

        [DispId(0xcb)]
        bool CheckOrder { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcb)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcb)] [param: In] set; }

        [DispId(0xcc)]
        bool Collapsed { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)] [param: In] set; }

        /// <summary>
        /// OLE_COLOR values travel as a raw 32-bit unsigned integer, so the caller must pack and
        /// unpack them; no managed color conversion happens here.
        /// </summary>
        [ComAliasName("stdole.OLE_COLOR"), DispId(0xcd)]
        uint DropDownColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)] [return: ComAliasName("stdole.OLE_COLOR")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)] [param: In, ComAliasName("stdole.OLE_COLOR")] set; }

        [DispId(0xce)]
        bool Floating { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xce)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xce)] [param: In] set; }

        [DispId(0xcf)]
        int ItemHeight { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcf)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcf)] [param: In] set; }

        [DispId(0xd0)]
        int ItemWidth { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd0)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd0)] [param: In] set; }

        /// <summary>
        /// This property is get-only and returns a COM interface pointer, so callers change item
        /// settings through the returned object rather than replacing it.
        /// </summary>
        [DispId(0xd1)]
        IItemSettings ItemSettings { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd1)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// 210 is 0xd2, the next ID in the sequence, written in decimal.
        /// </summary>
        [DispId(210)]
        ISettings Settings { [MethodImpl(MethodImplOptions.InternalCall), DispId(210)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0xd3)]
        int Height { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd3)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd3)] [param: In] set; }

        [DispId(0xd4)]
        int Width { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd4)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd4)] [param: In] set; }

        [DispId(0xd5)]
        int Top { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd5)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd5)] [param: In] set; }

        [DispId(0xd6)]
        int Left { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd6)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd6)] [param: In] set; }

        /// <summary>
        /// Fonts are exchanged as IFontDisp interface pointers from stdole rather than as managed
        /// Font objects.
        /// </summary>
        [ComAliasName("stdole.IFontDisp"), DispId(0xd7)]
        stdole.IFontDisp DropDownFont { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd7)] [return: MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd7)] [param: In, MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")] set; }

        [DispId(0xd8), ComAliasName("stdole.OLE_COLOR")]
        uint DropDownFontColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd8)] [return: ComAliasName("stdole.OLE_COLOR")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd8)] [param: In, ComAliasName("stdole.OLE_COLOR")] set; }
    }

    /// <summary>
    /// This interface reuses dispatch IDs from 0xc9, the same values IOptions uses; that does no
    /// harm because dispatch IDs are scoped to each interface.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("8C0D33B3-42EF-49FA-BCEB-D91B4977F777")]
    public interface IPHeaderCell
    {
        [DispId(0xc9)]
        int Index { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)] [param: In] set; }

        [DispId(0xca)]
        string Text { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xca)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xca)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>
        /// IndexerName exposes this indexer as a parameterized property named Range that takes an
        /// integer Index, so late-bound callers reach it by that name.
        /// </summary>
        [IndexerName("Range"), DispId(0xcb)]
        int this[[In] int Index] { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcb)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcb)] [param: In] set; }

        /// <summary>
        /// Declared as sbyte, so values outside -128 to 127 cannot be passed.
        /// </summary>
        [DispId(0xcc)]
        sbyte DimIndex { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)] [param: In] set; }

        [DispId(0xcd)]
        bool Expandable { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)] [param: In] set; }

        [DispId(0xce)]
        bool Collapsed { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xce)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xce)] [param: In] set; }

        [DispId(0xcf)]
        bool Node { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcf)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcf)] [param: In] set; }

        [DispId(0xd0)]
        bool NodeExpanded { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd0)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd0)] [param: In] set; }

        [DispId(0xd1)]
        sbyte NodeLevel { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd1)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd1)] [param: In] set; }

        /// <summary>
        /// The key is marshaled as a VARIANT, so any value that fits in one, such as a number or a
        /// string, may be stored or returned.
        /// </summary>
        [DispId(210)]
        object Key { [MethodImpl(MethodImplOptions.InternalCall), DispId(210)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(210)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }

        [DispId(0xd3)]
        TxHeaderCellType CellType { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd3)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd3)] [param: In] set; }
    }
}

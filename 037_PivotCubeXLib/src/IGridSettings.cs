/*
 * Declares a dual COM interface through which .NET code reads and writes grid options held by an
 * unmanaged COM object. Every get or set becomes a call into that object: early-bound callers go
 * through the interface's vtable slot, and late-bound callers go through IDispatch using the
 * DispId. Two read-only properties return further settings objects, and callers change those
 * objects through their own properties. The remaining properties are flags, colours, a width and
 * enum choices.
 */
namespace PivotCubeXLib
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID is the interface ID passed to QueryInterface, so it must match the unmanaged
    /// interface exactly. TypeLibType 0x1040 combines the dual flag (0x40) and the dispatchable
    /// flag (0x1000). For a ComImport interface, the declaration order is the vtable order, so
    /// moving, adding or removing any member shifts every later slot and sends calls to the wrong
    /// method.
    /// </summary>
    [ComImport, TypeLibType((short) 0x1040), Guid("B74D418E-C382-4422-B8EC-5E3A3C3A50F3")]
    public interface IGridSettings
    {
        /// <summary>
        /// This property has no setter, so the returned object cannot be replaced and can only be
        /// changed through its own properties. MarshalAs(Interface) makes the getter return an
        /// interface pointer, which the runtime wraps as a .NET object.
        /// </summary>
        [DispId(0xc9)]
        ICellDrawing Background
        {
            // InternalCall with MethodCodeType.Runtime means the accessor has no managed body and
            // the runtime supplies the stub that makes the COM call. The DispId on each accessor
            // repeats the property's DispId and must stay equal to it.
            [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(0xca)]
        IHeaderCellDrawing Dimension
        {
            [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// On COM interfaces, bool is marshalled as VARIANT_BOOL by default, so true crosses as -1
        /// and false as 0.
        /// </summary>
        [DispId(0xcb)]
        bool DisableCache
        {
            [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            // [param: In] marks the new value as passed to the object only, and nothing is
            // marshalled back after the call.
            [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xcc)]
        bool DoubleBuffering
        {
            [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        /// <summary>
        /// ComAliasName only records that the unmanaged type is OLE_COLOR, and the value is
        /// marshalled as a 32-bit unsigned integer. Its low three bytes hold red, green and blue,
        /// starting from the lowest byte, so 0x000000FF is pure red and 0x00FF0000 is pure blue.
        /// ColorTranslator.ToOle builds such a value from a System.Drawing.Color.
        /// </summary>
        [DispId(0xcd), ComAliasName("stdole.OLE_COLOR")]
        uint LineColor
        {
            [DispId(0xcd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xcd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
        [DispId(0xce)]
        bool Lines
        {
            [DispId(0xce), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xce)]
            [param: In]
            set;
        }
        /// <summary>
        /// The width is marshalled as a signed 32-bit integer, and this declaration places no range
        /// on it.
        /// </summary>
        [DispId(0xcf)]
        int LineWidth
        {
            [DispId(0xcf), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xcf)]
            [param: In]
            set;
        }
        [DispId(0xd0)]
        bool LoadAllCells
        {
            [DispId(0xd0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xd0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xd1)]
        bool MultilineHeaders
        {
            [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        /// <summary>
        /// 210 is written in decimal and equals 0xd2, which sits between 0xd1 above and 0xd3 below.
        /// The DispIds in this interface therefore run from 0xc9 to 0xd9 without a gap.
        /// </summary>
        [DispId(210)]
        bool ShowDimensionNames
        {
            [DispId(210), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(210)]
            [param: In]
            set;
        }
        /// <summary>
        /// The enum crosses as its integer value, so the enum's member values must match the
        /// numbers the COM object expects.
        /// </summary>
        [DispId(0xd3)]
        TxPivotGridTotalsType ColumnTotals
        {
            [DispId(0xd3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd3)]
            [param: In]
            set;
        }
        [DispId(0xd4)]
        TxPivotGridTotalsType RowTotals
        {
            [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xd5)]
        bool ShowZero
        {
            [DispId(0xd5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd5)]
            [param: In]
            set;
        }
        [DispId(0xd6)]
        bool AllowSelectionSubTotals
        {
            [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xd7)]
        bool ChartDropDownInColumn
        {
            [DispId(0xd7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xd7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xd8)]
        bool ChartDropDownInView
        {
            [DispId(0xd8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd8)]
            [param: In]
            set;
        }
        /// <summary>
        /// This colour uses the same OLE_COLOR byte layout as LineColor.
        /// </summary>
        [DispId(0xd9), ComAliasName("stdole.OLE_COLOR")]
        uint OddCellColor
        {
            [DispId(0xd9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xd9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
    }
}

/*
 * Declares a dual COM interface of drawing options: colours, a font, and several enum-based style
 * choices. IGridSettings.Dimension returns an object of this type, and it declares no setter, so
 * changes go through the properties below straight to that object. Each accessor is a
 * runtime-supplied COM call with its own vtable slot.
 */
namespace PivotCubeXLib
{
    using stdole;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID and the member order form the binding contract with the unmanaged object, so
    /// neither can change without breaking early-bound calls.
    /// </summary>
    [ComImport, TypeLibType((short) 0x1040), Guid("E56EA2FB-E263-4AF0-BC12-6BDFC335E91F")]
    public interface IHeaderCellDrawing
    {
        [DispId(0xc9)]
        TxCollapseStyleType CollapseStyle
        {
            [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        /// <summary>
        /// This colour is an OLE_COLOR, marshalled as a 32-bit unsigned integer; for example,
        /// 0x0000FF00 is pure green.
        /// </summary>
        [DispId(0xca), ComAliasName("stdole.OLE_COLOR")]
        uint Color
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xca)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
        /// <summary>
        /// Direction and XPExpandDirection share one enum type, so a value meant for one also
        /// compiles for the other.
        /// </summary>
        [DispId(0xcb)]
        TxDirectionType Direction
        {
            [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xcb)]
            [param: In]
            set;
        }
        /// <summary>
        /// Each enum property crosses as an integer, so the enum's numbers must match those the COM
        /// object uses.
        /// </summary>
        [DispId(0xcc)]
        TxIntensityType Intensity
        {
            [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xcc)]
            [param: In]
            set;
        }
        [DispId(0xcd)]
        TxStyleType Style
        {
            [DispId(0xcd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xcd)]
            [param: In]
            set;
        }
        [DispId(0xce), ComAliasName("stdole.OLE_COLOR")]
        uint XPButtonColor
        {
            [DispId(0xce), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xce), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
        [DispId(0xcf)]
        TxDirectionType XPExpandDirection
        {
            [DispId(0xcf), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xcf), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        /// <summary>
        /// Font crosses as an IFontDisp interface pointer in both directions. A System.Drawing.Font
        /// is not an IFontDisp, so it must be turned into an OLE font object before it is assigned
        /// here.
        /// </summary>
        [DispId(0xd0), ComAliasName("stdole.IFontDisp")]
        IFontDisp Font
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd0)]
            [return: MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")]
            get;
            [DispId(0xd0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")]
            set;
        }
        /// <summary>
        /// The text colour is kept as a separate OLE_COLOR, because IFontDisp carries no colour.
        /// </summary>
        [DispId(0xd1), ComAliasName("stdole.OLE_COLOR")]
        uint FontColor
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd1)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
    }
}

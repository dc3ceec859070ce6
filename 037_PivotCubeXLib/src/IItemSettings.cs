/*
 * Declares a dual COM interface of item drawing options, with colours for several states, a font,
 * and enum-based style choices. Each get or set is a runtime-made call into the unmanaged object
 * through this interface's vtable or DispIds.
 */
namespace PivotCubeXLib
{
    using stdole;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Here Guid precedes TypeLibType. Attribute order does not matter; only the GUID value and the
    /// member order bind this interface to the COM object.
    /// </summary>
    [ComImport, Guid("BE404813-7784-45A3-B97B-8DA397A26985"), TypeLibType((short) 0x1040)]
    public interface IItemSettings
    {
        /// <summary>
        /// The eight properties use DispIds 0xc9 to 0xd0. Many names match those in
        /// IHeaderCellDrawing, but the numbers differ: Font is 0xcf here and 0xd0 there. Late-bound
        /// code must therefore not reuse one interface's IDs for the other.
        /// </summary>
        [DispId(0xc9), ComAliasName("stdole.OLE_COLOR")]
        uint Color
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xc9)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
        [DispId(0xca)]
        TxDirectionType Direction
        {
            [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        /// <summary>
        /// Like Color and InvisibleColor, this is an OLE_COLOR carried as a 32-bit unsigned value,
        /// with red in the lowest byte.
        /// </summary>
        [DispId(0xcb), ComAliasName("stdole.OLE_COLOR")]
        uint FilteredColor
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xcb)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
        /// <summary>
        /// The enum is passed as its integer value.
        /// </summary>
        [DispId(0xcc)]
        TxIntensityType Intensity
        {
            [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xcd), ComAliasName("stdole.OLE_COLOR")]
        uint InvisibleColor
        {
            [DispId(0xcd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xcd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
        [DispId(0xce)]
        TxStyleType Style
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xce)]
            get;
            [DispId(0xce), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        /// <summary>
        /// The font is exchanged as an IFontDisp interface pointer, so the value assigned must
        /// already be an OLE font object.
        /// </summary>
        [DispId(0xcf), ComAliasName("stdole.IFontDisp")]
        IFontDisp Font
        {
            [DispId(0xcf), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xcf)]
            [param: In, MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")]
            set;
        }
        /// <summary>
        /// The text colour is set separately from Font, because IFontDisp has no colour.
        /// </summary>
        [DispId(0xd0), ComAliasName("stdole.OLE_COLOR")]
        uint FontColor
        {
            [DispId(0xd0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: ComAliasName("stdole.OLE_COLOR")]
            get;
            [DispId(0xd0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In, ComAliasName("stdole.OLE_COLOR")]
            set;
        }
    }
}

/*
 * Declares a dual COM interface of five boolean switches on an unmanaged object. Each get or set
 * is a separate COM call that the runtime makes, with no managed code in between.
 */
namespace PivotCubeXLib
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID must equal the unmanaged interface ID, and the members must keep this order,
    /// because each accessor's position fixes its vtable slot.
    /// </summary>
    [ComImport, TypeLibType((short) 0x1040), Guid("2FE20326-0988-4BBC-BB9D-55738146B69E")]
    public interface IGridSubtotalSettings
    {
        /// <summary>
        /// The DispIds restart at 0xc9 here, because they only need to be unique within one
        /// interface. The same numbers in other interfaces therefore do not clash.
        /// </summary>
        [DispId(0xc9)]
        bool Enabled
        {
            [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xca)]
        bool ExpandDown
        {
            // The getter and setter take separate slots, with the getter first. The order of
            // attributes inside the brackets has no effect.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xca)]
            get;
            [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xcb)]
        bool IncludeName
        {
            [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xcb)]
            [param: In]
            set;
        }
        [DispId(0xcc)]
        bool SubTotalCell
        {
            [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In]
            set;
        }
        [DispId(0xcd)]
        bool DisableIfOnlyOne
        {
            [DispId(0xcd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xcd)]
            [param: In]
            set;
        }
    }
}
